namespace Ixnetra.Remoter
{
using System.Runtime.Remoting.Messaging;

	public delegate void BytesReceived ( int Received , int Total );

	public class ActiveNotification
	{
		static private BytesReceived _callback  = null;
		static public void Set ( BytesReceived callback )
		{
			_callback = callback;
		}

		static public void Clear ()
		{
			_callback = null;
		}

		static internal BytesReceived Get ()
		{
			return _callback;
		}
	}
}
