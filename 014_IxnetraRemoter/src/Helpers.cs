namespace Ixnetra.Remoter
{
using System.Runtime.Remoting.Messaging;

#if false // built from 021's copy (RemoterDelegates.cs): callers need bool
	public delegate void BytesReceived ( int Received , int Total );
#endif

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
