/*
 * Keeps the server errors behind an AdomdException. AdomdError is a read-only record of code,
 * source, message and help link that only this assembly can create. AdomdErrorCollection keeps the
 * errors in an ArrayList, in the order Add is called, and exposes typed indexing and enumeration.
 */
#region Using...

using System;
using System.Collections;

#endregion

namespace Ixnetra.News.Olap
{
	/// <summary>
	/// One server error as AdomdException reports it.
	/// </summary>
	[Serializable]
	public class AdomdError
	{
		private int errorCode;
		private string source;
		private string message;
		private string helpLink;

		internal AdomdError(int errorCode, string source, string message, string helpLink)
		{
			this.errorCode = errorCode;
			this.source = source;
			this.message = message;
			this.helpLink = helpLink;
		}

		public int ErrorCode { get { return errorCode; } }
		public string Source { get { return source; } }
		public string Message { get { return message; } }
		public string HelpLink { get { return helpLink; } }

		/// <summary>
		/// Returns the message alone, so formatting an error as a string shows its text without the
		/// code or source.
		/// </summary>
		public override string ToString()
		{ return message; }
	}

	/// <summary>
	/// The errors of an AdomdException, in the order the server returned them.
	/// </summary>
	public class AdomdErrorCollection : AdomdArrayCollectionUtil
	{
		internal AdomdErrorCollection()
		{
			InternalCollection = new ArrayList();
		}

		/// <summary>
		/// An index outside the list throws from the ArrayList before the cast runs.
		/// </summary>
		public AdomdError this[int index]
		{
			get { return (AdomdError)InternalCollection[index]; }
		}

		internal void Add(AdomdError error)
		{
			InternalCollection.Add(error);
		}

		public override IEnumerator GetEnumerator()
		{
			return InternalCollection.GetEnumerator();
		}
	}
}
