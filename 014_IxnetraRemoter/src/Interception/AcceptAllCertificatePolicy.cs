/*
 * Certificate policy for the remoting requests: a server certificate is accepted only when the
 * reported problem code is zero.
 */
namespace Ixnetra.Remoter.Interception
{
	using System.Net;
	using System.Security.Cryptography.X509Certificates;

	public class AcceptAllCertificatePolicy : ICertificatePolicy 
	{
		public AcceptAllCertificatePolicy()
		{
		}

		public bool CheckValidationResult(ServicePoint sPoint,
			X509Certificate cert, WebRequest wRequest, int certProb) 
		{
			return certProb == 0;
		}
	}
}
