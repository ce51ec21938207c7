/*
 * Turns XMLA server errors into a list of AdomdError entries and reports the first entry as the
 * exception's code, source, message and help link. It is built either from a
 * ServerResponseException, taking every error that exception holds, or from a single XmlaError.
 * For serialization, the errors are written as an array under "Errors" and read back into a fresh
 * collection, so they travel with the exception.
 */
#region Using...

using System;
using Ixnetra.News.Resources;

#endregion

namespace Ixnetra.News.Olap
{
	#region AdomdException...
	/// <summary>
	/// Summary description for AdomdException.
	/// </summary>
	[Serializable()]
	public class AdomdException : System.SystemException
	{
        private AdomdErrorCollection errors;

		public AdomdErrorCollection Errors 
		{
			get 
			{
				// Created on first access, so callers and the deserializing constructor never see
				// null.
				if (errors == null) errors = new AdomdErrorCollection();
				return errors;
			}
		}

		public int ErrorCode 
		{
			// This and the next three overrides read only the first error; any later errors are
			// reachable only through Errors.
			get { return Errors[0].ErrorCode; }
		}

		public override string Source 
		{
			get { return Errors[0].Source; }
		}

		/// <summary>
		/// Because Message is overridden, the base exception's own message text is never returned.
		/// </summary>
		public override string Message 
		{
			get { return Errors[0].Message; }
		}

		public override string HelpLink 
		{
			get { return Errors[0].HelpLink; }
		}


        #region Constructors...
        /// <param name="innerException">ServerResponseException</param>
		internal AdomdException(ServerResponseException innerException) 
		{ TranslateException(innerException); }

        /// <param name="innerError">XmlaError</param>
		internal AdomdException(XmlaError innerError) 
		{ TranslateException(innerError); }

		/// <summary>The errors travel with the exception when the server sends it to the client.</summary>
		protected AdomdException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			foreach (AdomdError error in (AdomdError[])info.GetValue("Errors", typeof(AdomdError[])))
				Errors.Add(error);
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Copied into a plain array so the value stored under "Errors" has the array type that
			// the constructor reads back.
			AdomdError[] list = new AdomdError[Errors.Count];
			for (int i = 0; i < list.Length; i++)
				list[i] = Errors[i];
			info.AddValue("Errors", list);
		}
		#endregion

        private void TranslateException(ServerResponseException innerException) 
		{
			foreach (XmlaError innerError in innerException.Errors) 
			{
				// Convert.ToInt32 turns the XMLA error code into the int that AdomdError takes; a
				// value it cannot convert throws at this point.
				AdomdError adomdError = new AdomdError(Convert.ToInt32(innerError.ErrorCode),
                                                      innerError.Source, innerError.Description, innerError.HelpFile);
				if (errors == null)
					errors = new AdomdErrorCollection();
				errors.Add(adomdError);
			}
		}

        /// <summary>
        /// Does the same conversion for a single error. The field is created directly here because
        /// this runs inside the constructor.
        /// </summary>
        private void TranslateException(XmlaError innerError) 
		{
			AdomdError adomdError = new AdomdError(Convert.ToInt32(innerError.ErrorCode),
                                                  innerError.Source, innerError.Description, innerError.HelpFile);
			if (errors == null)
				errors = new AdomdErrorCollection();
			errors.Add(adomdError);
		}
	}
	#endregion
}
