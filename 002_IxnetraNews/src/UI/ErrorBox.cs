/*
 * Shows an exception to the user at most once among overlapping calls. Only the caller that raises
 * the shared counter to 1 does any work, while later callers queue on the lock and return the
 * result recorded in currentResult. Credential failures for a cube can open a credentials dialog,
 * which asks for a retry. Other errors are logged and written to the scripting console if there is
 * one, and shown in a message box unless that console is quiet.
 */
using System;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.ExceptionsManager;
using System.Windows.Forms;

namespace Ixnetra.News.UI
{
	public class ErrorBox
	{
		/// <summary>
		/// Number of Show calls in progress, changed only through Interlocked.
		/// </summary>
		private static int _threadCount=0;
		private static DialogResult currentResult = DialogResult.None;
		
		

		/// <summary>
		/// Never prompts for credentials.
		/// </summary>
		public static void Show(Exception c) 
		{
			Show(c, false);
		}
		public static void Show(string TAG_ERROR) 
		{
			Show(TAG_ERROR, null);
		}
		
		/// <summary>
		/// Builds the message from a text key with one parameter.
		/// </summary>
		public static void Show(string TAG_ERROR, string TAG_PARAMETER1) 
		{
			Show(new Exception(Resources.Tx.Get(TAG_ERROR, TAG_PARAMETER1)), false);
		}

		


		public static DialogResult Show(Exception c, bool PromptCredentials)
		{
			// This caller's position among overlapping calls; a value above 1 means the dialog
			// work is skipped.
			int local = System.Threading.Interlocked.Increment(ref _threadCount);
			DialogResult returnResult = DialogResult.None;
			try
			{
			lock(typeof(ErrorBox))
			{
				if(local ==1)
				{
					

					// A thread abort is reported as OK without showing anything.
					if(c is System.Threading.ThreadAbortException)
					{
						returnResult = DialogResult.OK;
					}
					else
					{
						Cursor cur = Cursor.Current;
						Cursor.Current = Cursors.Default;

						// The credentials dialog is used only when the caller asks for it and the
						// exception is a CredentialException with a cube. Other cases take the
						// general path below.
						bool IsCM = PromptCredentials && (c is Entities.CredentialException);
						bool quiet = false;
						
						if(Scripting.Console.Current != null && Scripting.Console.Current.Quiet)
							quiet = true;

						if(IsCM && ((Entities.CredentialException) c).Cube != null) 
						{
							Entities.CredentialException cse = (Entities.CredentialException) c;

							if(cse.Cube != null) 
							{
								if (quiet == false)
								{
									frmCredentials f = new frmCredentials(cse.Cube);
									f.errMessage.Text=c.Message;

									// OK means new credentials were entered and maps to Retry,
									// with the saved cursor restored. Cancel maps to Cancel, and
									// any other result leaves None.
									DialogResult dr = f.ShowDialog();

									if (dr == DialogResult.OK) 
									{
										Cursor.Current = cur;				
										returnResult = DialogResult.Retry;
									}
									else if (dr == DialogResult.Cancel) 
									{
										returnResult = DialogResult.Cancel;
									}
								}
								else
								{
									Scripting.Console.Current.Error(Resources.Tx.Get("LBL_ERROR") + ": " + c.Message);
								}
							}
						}
						else 
						{
							// The exception is logged before the user is told, and the parsed
							// message below is used for both the console and the message box.
							string log = ExceptionsManager.Manager.LogException(c);
							int index = log.LastIndexOf("/", log.Length -1);

							if(index == -1) 
							{
								index = log.LastIndexOf("\\", log.Length -1);
							}

							log = log.Substring(index + 1, log.Length - index - 1);
							
							string e = Parser.ParseException(c);

							if(Scripting.Console.Current != null)
								Scripting.Console.Current.Error(Resources.Tx.Get("LBL_ERROR") + ": " + e);

							if(quiet == false)
								Windows.Forms.nMessageBox.Show(e, Constants.APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning);

							returnResult = DialogResult.OK;
						}
					}

				
				}
			}
			}
			finally
			{
			int remaining = System.Threading.Interlocked.Decrement(ref _threadCount);
			// The first caller publishes its result; the others return the published one instead
			// of their own None.
			if(local ==1)
				currentResult = returnResult;
			else returnResult = currentResult;
			// Once no call remains in progress, the shared result is reset so it does not carry
			// over to the next error.
			if(remaining ==0)
				currentResult = DialogResult.None;
			}

			return returnResult;
	
		}
	}
}
