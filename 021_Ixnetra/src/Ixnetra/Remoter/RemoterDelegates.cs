/*
 * Callback signature for reporting received bytes against a total.
 */
namespace Ixnetra.Remoter
{
	public delegate bool BytesReceived(int Received, int Total);
}
