namespace Ixnetra.Remoter
{
	/// <summary>
	/// A client that shows the progress of a call (see ActiveNotification); Total -1 ends it.
	/// </summary>
	public interface IRetrieveNotification
	{
		bool BytesReceived ( int Received , int Total );
	}
}
