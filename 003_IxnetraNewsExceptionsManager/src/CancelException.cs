/*
 * Exception type that carries only a message and can be serialized.
 */
namespace Ixnetra.News.ExceptionsManager
{
	using System;

	[Serializable]
	public class CancelException : Exception
	{
		public CancelException(string Message) : base(Message)
		{
		}
	}
}
