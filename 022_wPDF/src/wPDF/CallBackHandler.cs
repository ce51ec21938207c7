using System;
using System.Runtime.InteropServices;

namespace wPDF
{
	internal class CallBackHandler
	{
		// Maintain a list of all PDFControls, so we can decide from the event
		// pdf env which object should get the call.
	    private static System.Collections.ArrayList allctr;

		~CallBackHandler()
		{
		}

	    /// <summary>
	    /// Runs once before first use; it creates the list and all six callbacks, so the public
	    /// fields are set before any control can register.
	    /// </summary>
	    static CallBackHandler()
	    {
		    allctr = new System.Collections.ArrayList();

		    OnStreamOpen = new wPDF.CallBack(wPDF.CallBackHandler.DoStreamOpen);
		    // Finalization is turned off for each callback object, so its finalizer never runs
		    // while the static field still references it.
		    GC.SuppressFinalize(OnStreamOpen);

		    OnStreamWrite = new wPDF.CallBack(wPDF.CallBackHandler.DoStreamWrite);
		    GC.SuppressFinalize(OnStreamWrite);

		    OnStreamClose = new wPDF.CallBack(wPDF.CallBackHandler.DoStreamClose);
		    GC.SuppressFinalize(OnStreamClose);

		    OnError = new wPDF.CallBack(wPDF.CallBackHandler.DoError);
		    GC.SuppressFinalize(OnError);

		    OnMessage = new wPDF.CallBack(wPDF.CallBackHandler.DoMessage);
		    GC.SuppressFinalize(OnMessage);

		    OnGetText = new wPDF.CallBack(wPDF.CallBackHandler.DoGetText);
		    GC.SuppressFinalize(OnGetText);
	    }

		/// <summary>
		/// The static fields keep the callbacks reachable for the life of the process.
		/// </summary>
		public static wPDF.CallBack OnStreamOpen;
		public static wPDF.CallBack OnStreamWrite;
		public static wPDF.CallBack OnStreamClose;
		public static wPDF.CallBack OnError;
		public static wPDF.CallBack OnMessage;
		public static wPDF.CallBack OnGetText;

        private static System.Runtime.InteropServices.HandleRef handleDoStreamOpen;
        private static System.Runtime.InteropServices.HandleRef handleDoStreamWrite;
        private static System.Runtime.InteropServices.HandleRef handleDoStreamClose;
        private static System.Runtime.InteropServices.HandleRef handleDoError;
        private static System.Runtime.InteropServices.HandleRef handleDoMessage;
        private static System.Runtime.InteropServices.HandleRef handleDoGetText;


		// Add a PDF Control to our list of all controls (so we can determine
		// the object we which to call from the PdfEnv in the call)
		internal static void AddPDFControl(PDFControl Sender)
		{
			lock(allctr.SyncRoot) {
				// Removing first means a control that registers twice is still listed only once.
				allctr.Remove(Sender);
				allctr.Add(Sender);
			}
		}

		// Remove a PDF Control from our list.
		internal static void RemovePDFControl(PDFControl Sender)
		{
			lock(allctr.SyncRoot) {
				// Removing a control that is not listed does nothing.
				allctr.Remove(Sender);
			}
		}

		// Locate the matching PDFControl by it's pdfenv.
		internal static PDFControl PDFControlByEnv(int env)
		{
			int a;
			// Locking on SyncRoot keeps the lookup from racing with AddPDFControl or
			// RemovePDFControl.
			lock(allctr.SyncRoot) {
				for (a=0; a<allctr.Count; a++) {
					// The first control whose pdf_env equals env wins.
					if (((PDFControl)allctr[a]).pdf_env==env) {
						return (PDFControl)allctr[a];
					}
				}
			}

			// Null means no registered control owns this env; every handler below then drops the
			// call.
			return null;
		}

		//
		// Call-Back handler routines. These are all of the unmanaged call-back routines,
		// and these need to call the correct class's method. And we do this by getting
		// the class associated with the passed pdfenv.
		//
		private static void DoStreamOpen(int pdfenv, int number, IntPtr buffer, int bufsize)
		{
			PDFControl obj = PDFControlByEnv(pdfenv);

			if (obj!=null) {
				obj.DoStreamOpen(Marshal.PtrToStringAnsi(buffer));
			}
		}
		private static void DoStreamClose(int pdfenv, int number, IntPtr buffer, int bufsize)
		{
			PDFControl obj = PDFControlByEnv(pdfenv);

			if (obj!=null) {
				obj.DoStreamClose(Marshal.PtrToStringAnsi(buffer));
			}
		}
		private static void DoStreamWrite(int pdfenv, int number, IntPtr buffer, int bufsize)
		{
			PDFControl obj = PDFControlByEnv(pdfenv);

			if (obj!=null) {
				// The native bytes are copied into a managed array before being handed on, so the
				// control never holds the unmanaged pointer. A bufsize of 0 gives an empty array.
				byte[] abyte = new byte[bufsize];
				Marshal.Copy(buffer, abyte, 0, bufsize);

				obj.DoStreamWrite(abyte);
			}
		}

		private static void DoError(int pdfenv, int number, IntPtr buffer, int bufsize)
		{
			PDFControl obj = PDFControlByEnv(pdfenv);

			if (obj!=null) {
				obj.DoError(number, Marshal.PtrToStringAnsi(buffer));
			}
		}

		private static void DoMessage(int pdfenv, int number, IntPtr buffer, int bufsize)
		{
			PDFControl obj = PDFControlByEnv(pdfenv);

			if (obj!=null) {
				// Codes 1, 2, 24, 25, 26 and 27 are lifecycle messages turned into named events;
				// any other number reaches the control's DoMessage.
				switch (number) {
					// Internal messages - handle these ourselves.
					case 1:		// WM_BEFOREBEGIN
						obj.CallEvent("BeforeBeginDoc");
						break;

					case 2:		// WM_AFTEREND
						obj.CallEvent("AfterEndDoc");
						break;

					case 24:	// WM_AFTERBEGIN
						obj.CallEvent("AfterBeginDoc");
						break;

					case 25:	// WM_BEFOREEND
						obj.CallEvent("BeforeEndDoc");
						break;

					case 26:	// WM_AFTERPAGE
						obj.CallEvent("AfterStartPage");
						break;

					case 27:	// WM_BEFOREPAGE
						// Ignored.
						break;

					// User-Messages: pass them on to our event.
					default:
						// Reads bytes up to the first zero byte and ignores bufsize; a zero
						// pointer yields null.
						string strBuf = Marshal.PtrToStringAnsi(buffer );
						obj.DoMessage(number, strBuf);
						break;
				}
			}
		}

		private static void DoGetText(int pdfenv, int number, IntPtr buffer, int bufsize)
		{
			PDFControl obj = PDFControlByEnv(pdfenv);

			if (obj!=null) {
				obj.DoGetText(Marshal.PtrToStringAnsi(buffer));
			}
		}

	}
}
