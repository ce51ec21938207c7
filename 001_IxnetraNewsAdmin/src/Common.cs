using System.Web;
using System.Security.Principal;
using System.EnterpriseServices;
using Ixnetra.Compression.Zip.Compression.Streams;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for Common.
	/// </summary>
	public class Common
	{
		/// <summary>
		/// The class declares no members besides this empty constructor.
		/// </summary>
		public Common()
		{
		}
	}
}
