/*
 * Drives a native PDF engine, reached through wPDFWrap and the handle pdf_env, to build PDF
 * documents from .NET drawing calls. NeedEngine creates the engine on first use and installs the
 * static CallBackHandler methods as callbacks, so stream writes, errors, messages and merge-field
 * requests come back through the Do* methods. BeginDoc pushes every cached setting with
 * SetAllProps and opens the document; StartPage opens a page and a metafile-backed Canvas. Drawing
 * on Canvas is recorded into that metafile, which CloseCanvas hands to the engine when EndPage
 * runs. EndDoc closes the document once its nesting counter returns to zero. Links, bookmarks and
 * outlines travel as metafile comments built by WPWriteComment.
 */
namespace wPDF
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.IO;
	using System.Runtime.InteropServices;
	using System.Text;

	[Serializable]
	[Description("Component to be used as interface to the DLL wPDFControl.DLL")]
	public class PDFControl : Component
	{
		/// <summary>
		/// Wrapper for the native calls, created in Init; a subclass can override Init to supply
		/// another wrapper before any engine exists.
		/// </summary>
		internal CustomwPDFWrap wPDFWrap;
		/// <summary>
		/// Native engine handle; 0 means no engine yet. NeedEngine sets it and Dispose releases it.
		/// </summary>
		internal int pdf_env;
		/// <summary>
		/// Nesting counter rather than a flag. Each successful BeginDoc adds one, each EndDoc
		/// removes one, and the document is only really closed when it drops back to 0.
		/// </summary>
		protected int pdf_is_open;
		/// <summary>
		/// True from StartPage or StartWatermark until EndPage; CheckForPage and the drawing
		/// methods test it.
		/// </summary>
		private bool page_is_open;
		private int pdf_page_count;
		/// <summary>
		/// Size of the current page in points. It also serves as the metafile frame, and StartPage
		/// reuses its width and height when passed a value of 0 or less.
		/// </summary>
		private Rectangle PageRect;
		private bool PageIsLandscape;
		/// <summary>
		/// Holds every event's delegate under its name string; CallEvent and the Do* methods look
		/// handlers up by those same keys.
		/// </summary>
		private Hashtable eventTable;
		/// <summary>
		/// HDC given through SetReferenceHDC; while it is zero, Reference falls back to
		/// RefCanvasHDC.
		/// </summary>
		private IntPtr aReference;
		/// <summary>
		/// Graphics and metafile for the open page. NeedGraphic creates them, and EndGraphic or
		/// CloseCanvas disposes them.
		/// </summary>
		private Graphics aCanvas;
		private Metafile aMetafile;
		private Bitmap RefBitmap;
		private Graphics RefCanvas;
		private IntPtr RefCanvasHDC;
		/// <summary>
		/// Set whenever Canvas is read. CloseCanvas only sends the metafile to the engine when this
		/// is set, so pages drawn purely through native calls get no blank overlay.
		/// </summary>
		private bool aCanvasUsed;
		/// <summary>
		/// Target file of the open document, kept for AutoLaunch in EndDoc.
		/// </summary>
		private string FCurrentFile;
		private string aFileName;
		/// <summary>
		/// Output stream of the open document. DoStreamWrite writes into it, and it is null when
		/// the engine writes to a file.
		/// </summary>
		private Stream FCurrentStream;
		private string aInputFileName;
		private ePage aSize;
		private bool aLandscape;
		private string aInfoAuthor;
		private string aInfoDate;
		private string aInfoModDate;
		private string aInfoCreator;
		private string aInfoProducer;
		private string aInfoTitle;
		private string aInfoSubject;
		private string aInfoKeywords;
		private string aUserPassword;
		private string aOwnerPassword;
		private bool aAutoLaunch;
		private eEncoding aEncoding;
		private eTextCompression aTextCompression;
		private eThumbnails aThumbnails;
		private eFontMode aFontMode;
		private ePageMode aPageMode;
		private eInputFileMode aInputFileMode;
		private eJPEGCompressMode aJPEGCompressMode;
		private eDevMode aDevMode;
		private string aMergeFieldStart;
		private ePDFOptions aPDFOptions;
		private ePDFEncryption aPDFEncryption;
		private ePDFSecurity aPDFSecurity;
		private Stream aStream;
		/// <summary>
		/// Text cursor for TextOut(string). curr_x and curr_y are the next draw position, reset_x
		/// and reset_y the start of the line, and curr_h the height of the last drawn text.
		/// </summary>
		private float curr_x;
		private float reset_y;
		private float reset_x;
		private float curr_y;
		private Rectangle aTextRect;
		private FontManager aFontMan;
		private TextFrameManager aTextFrame;
		private float curr_h;

		/// <summary>
		/// Shared by all instances, so engine creation and release never run on two controls at
		/// once.
		/// </summary>
		private static object SyncRoot = new object();

		[DllImport("gdi32.dll")]
		private static extern bool DeleteEnhMetaFile(IntPtr hemf);

		[DllImport("gdi32.dll")]
		private static extern bool DeleteObject(IntPtr hObject);

		[Category("No active page")]
		[Description("Triggered before a pdf document is opened")]
		public event PDFEventHandler BeforeBeginDoc
		{
			add
			{
				// Every event uses this pattern. Delegate.Combine with a null entry yields just
				// the new handler, and removing the last handler stores null, which the raising
				// code treats as "no handler".
				eventTable["BeforeBeginDoc"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["BeforeBeginDoc"], value);
			}
			remove
			{
				eventTable["BeforeBeginDoc"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["BeforeBeginDoc"], value);
			}
		}

		[Description("Triggered after a pdf document was opened")]
		[Category("No active page")]
		public event PDFEventHandler AfterBeginDoc
		{
			add
			{
				eventTable["AfterBeginDoc"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["AfterBeginDoc"], value);
			}
			remove
			{
				eventTable["AfterBeginDoc"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["AfterBeginDoc"], value);
			}
		}

		[Category("No active page")]
		[Description("Triggered before the pdf document is closed")]
		public event PDFEventHandler BeforeEndDoc
		{
			add
			{
				eventTable["BeforeEndDoc"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["BeforeEndDoc"], value);
			}
			remove
			{
				eventTable["BeforeEndDoc"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["BeforeEndDoc"], value);
			}
		}

		[Category("No active page")]
		[Description("Triggered after the pdf document was closed")]
		public event PDFEventHandler AfterEndDoc
		{
			add
			{
				eventTable["AfterEndDoc"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["AfterEndDoc"], value);
			}
			remove
			{
				eventTable["AfterEndDoc"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["AfterEndDoc"], value);
			}
		}

		[Category("No active page")]
		[Description("Triggered before a pdf page is started")]
		public event PDFEventHandler BeforeStartPage
		{
			add
			{
				eventTable["BeforeStartPage"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["BeforeStartPage"], value);
			}
			remove
			{
				eventTable["BeforeStartPage"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["BeforeStartPage"], value);
			}
		}

		[Description("Triggered after a pdf page has been opened")]
		[Category("PDF page is open")]
		public event PDFEventHandler AfterStartPage
		{
			add
			{
				eventTable["AfterStartPage"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["AfterStartPage"], value);
			}
			remove
			{
				eventTable["AfterStartPage"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["AfterStartPage"], value);
			}
		}

		[Description("Triggered before the pdf is finalized")]
		[Category("PDF page is open")]
		public event PDFEventHandler BeforeEndPage
		{
			add
			{
				eventTable["BeforeEndPage"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["BeforeEndPage"], value);
			}
			remove
			{
				eventTable["BeforeEndPage"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["BeforeEndPage"], value);
			}
		}

		[Category("No active page")]
		[Description("Triggered after the pdf page has been closed")]
		public event PDFEventHandler AfterEndPage
		{
			add
			{
				eventTable["AfterEndPage"] = (PDFEventHandler)Delegate.Combine((PDFEventHandler)eventTable["AfterEndPage"], value);
			}
			remove
			{
				eventTable["AfterEndPage"] = (PDFEventHandler)Delegate.Remove((PDFEventHandler)eventTable["AfterEndPage"], value);
			}
		}

		[Description("OnMessage informs about added fonts.")]
		[Category("Information")]
		public event PDFMessageEventHandler OnMessage
		{
			add
			{
				eventTable["OnMessage"] = (PDFMessageEventHandler)Delegate.Combine((PDFMessageEventHandler)eventTable["OnMessage"], value);
			}
			remove
			{
				eventTable["OnMessage"] = (PDFMessageEventHandler)Delegate.Remove((PDFMessageEventHandler)eventTable["OnMessage"], value);
			}
		}

		[Category("Information")]
		[Description("OnError informs about not fatal errors")]
		public event PDFMessageEventHandler OnError
		{
			add
			{
				eventTable["OnError"] = (PDFMessageEventHandler)Delegate.Combine((PDFMessageEventHandler)eventTable["OnError"], value);
			}
			remove
			{
				eventTable["OnError"] = (PDFMessageEventHandler)Delegate.Remove((PDFMessageEventHandler)eventTable["OnError"], value);
			}
		}

		[Category("MailMerge")]
		[Description("Triggered after the text MergeFieldStart was found")]
		public event PDFGetTextEventHandler OnGetText
		{
			add
			{
				eventTable["OnGetText"] = (PDFGetTextEventHandler)Delegate.Combine((PDFGetTextEventHandler)eventTable["OnGetText"], value);
			}
			remove
			{
				eventTable["OnGetText"] = (PDFGetTextEventHandler)Delegate.Remove((PDFGetTextEventHandler)eventTable["OnGetText"], value);
			}
		}

		[Category("Generic")]
		[Description("Triggered for all 'No active page' and 'PDF page is open' events")]
		public event PDFNamedEventHandler OnNamedEvent
		{
			add
			{
				eventTable["NamedEvent"] = (PDFNamedEventHandler)Delegate.Combine((PDFNamedEventHandler)eventTable["NamedEvent"], value);
			}
			remove
			{
				eventTable["NamedEvent"] = (PDFNamedEventHandler)Delegate.Remove((PDFNamedEventHandler)eventTable["NamedEvent"], value);
			}
		}

		/// <summary>
		/// Raises a page or document event. OnNamedEvent subscribers hear every name first, then
		/// the typed handler stored under Name runs. Name must be the key of a PDFEventHandler
		/// event.
		/// </summary>
		internal void CallEvent(string Name)
		{
			if (eventTable["NamedEvent"] != null)
			{
				(eventTable["NamedEvent"] as PDFNamedEventHandler)(this, Name);
			}

			if (eventTable[Name] != null)
			{
				(eventTable[Name] as PDFEventHandler)(this);
			}
		}

		[DefaultValue((string)null)]
		[Category("Standard")]
		[Description("Filename of new PDF file if not specified in BeginDoc()")]
		public string FileName
		{
			get { return aFileName; }
			set
			{
				// The value is stored before the check, so an assignment made after BeginDoc
				// throws but keeps the new value. The parameterless BeginDoc reads it on its next
				// call.
				aFileName = value;
				CheckIfClosed();
			}
		}

		[DefaultValue(false)]
		[Category("Standard")]
		[Description("Opens new PDF file after creation")]
		public bool AutoLaunch
		{
			get { return aAutoLaunch; }
			set { aAutoLaunch = value; }
		}

		[DefaultValue(eEncoding.Binary)]
		[Category("PDF Options")]
		public eEncoding Encoding
		{
			get { return aEncoding; }
			set
			{
				aEncoding = value;
				// SetIProp only forwards when an engine exists; otherwise the cached field reaches
				// the engine through SetAllProps at the next BeginDoc.
				SetIProp(wPDFDefines.eIntProps.Encoding, Convert.ToInt32(value));
			}
		}

		[DefaultValue(eThumbnails.Monochrome)]
		[Category("PDF Options")]
		public eThumbnails Thumbnails
		{
			get { return aThumbnails; }
			set
			{
				aThumbnails = value;
				SetIProp(wPDFDefines.eIntProps.Thumbnails, Convert.ToInt32(value));
			}
		}

		[Category("PDF Options")]
		[DefaultValue(eFontMode.UseTTF)]
		public eFontMode FontMode
		{
			get { return aFontMode; }
			set
			{
				aFontMode = value;
				SetIProp(wPDFDefines.eIntProps.FontMode, Convert.ToInt32(value));
			}
		}

		[DefaultValue(ePageMode.Default)]
		[Category("PDF Options")]
		public ePageMode PageMode
		{
			get { return aPageMode; }
			set
			{
				aPageMode = value;
				SetIProp(wPDFDefines.eIntProps.PageMode, Convert.ToInt32(value));
			}
		}

		[DefaultValue(eJPEGCompressMode.NoJPEG)]
		[Category("PDF Options")]
		public eJPEGCompressMode JPEGCompressMode
		{
			get { return aJPEGCompressMode; }
			set
			{
				aJPEGCompressMode = value;
				SetIProp(wPDFDefines.eIntProps.JPEGCompress, Convert.ToInt32(value));
			}
		}

		[Category("PDF Options")]
		[DefaultValue(eTextCompression.FastDeflate)]
		public eTextCompression TextCompression
		{
			get { return aTextCompression; }
			set
			{
				aTextCompression = value;
				SetIProp(wPDFDefines.eIntProps.TextCompression, Convert.ToInt32(value));
			}
		}

		[DefaultValue(eInputFileMode.IgnoreInput)]
		[Category("PDF Read Options")]
		public eInputFileMode InputFileMode
		{
			get { return aInputFileMode; }
			set
			{
				aInputFileMode = value;
				// Not forwarded here; SetAllProps passes it to the engine at BeginDoc together
				// with InputFileName.
				CheckIfClosed();
			}
		}

		[DefaultValue((string)null)]
		[Category("PDF Read Options")]
		public string InputFileName
		{
			get { return aInputFileName; }
			set
			{
				aInputFileName = value;
				CheckIfClosed();
			}
		}

		[DefaultValue(eDevMode.Empty)]
		[Category("Extra Options")]
		public eDevMode PDFMode
		{
			get { return aDevMode; }
			set
			{
				aDevMode = value;
				SetIProp(wPDFDefines.eIntProps.DevModes, Convert.ToInt32(value));
			}
		}

		[DefaultValue(ePDFOptions.Empty)]
		[Category("Extra Options")]
		public ePDFOptions PDFOptions
		{
			get { return aPDFOptions; }
			set
			{
				aPDFOptions = value;
				SetIProp(wPDFDefines.eIntProps.PDFOptions, Convert.ToInt32(aPDFOptions));
			}
		}

		[Category("Extra Options")]
		[DefaultValue((string)null)]
		[Description("Trigger event OnGetText when this string is found.")]
		public string MergeFieldStart
		{
			get { return aMergeFieldStart; }
			set
			{
				aMergeFieldStart = value;
				// Forwarded at once when an engine exists. Once the engine meets this text, it
				// calls back into DoGetText.
				SetSProp(wPDFDefines.eStringProps.MergeFieldStart, aMergeFieldStart);
			}
		}

		[DefaultValue(ePage.DinA4)]
		[Category("Default")]
		public ePage DefaultSize
		{
			get { return aSize; }
			// Read by the parameterless StartPage and by StartWatermark(Name); it is not sent to
			// the engine.
			set { aSize = value; }
		}

		[DefaultValue(false)]
		[Description("Orientation of PDF page if not specified in StartPage()")]
		[Category("Default")]
		public bool DefaultLandscape
		{
			get { return aLandscape; }
			set { aLandscape = value; }
		}

		[Category("Security")]
		[DefaultValue(ePDFEncryption.Empty)]
		public ePDFEncryption PDFEncryption
		{
			get { return aPDFEncryption; }
			set
			{
				aPDFEncryption = value;
				CheckIfClosed();
			}
		}

		[Category("Security")]
		[DefaultValue(ePDFSecurity.Std40bit)]
		public ePDFSecurity PDFSecurity
		{
			get { return aPDFSecurity; }
			set
			{
				aPDFSecurity = value;
				CheckIfClosed();
			}
		}

		[Category("Security")]
		[DefaultValue((string)null)]
		public string UserPassword
		{
			get { return aUserPassword; }
			set
			{
				aUserPassword = value;
				CheckIfClosed();
			}
		}

		[DefaultValue((string)null)]
		[Category("Security")]
		public string OwnerPassword
		{
			get { return aOwnerPassword; }
			set
			{
				aOwnerPassword = value;
				CheckIfClosed();
			}
		}

		[DefaultValue((string)null)]
		[Category("Info")]
		[Description("Modify author entry in PDF document information ")]
		public string InfoAuthor
		{
			get { return aInfoAuthor; }
			set
			{
				aInfoAuthor = value;
				CheckIfClosed();
			}
		}

		[Category("Info")]
		[Description("Modify date entry in PDF document information ")]
		[DefaultValue((string)null)]
		public string InfoDate
		{
			get { return aInfoDate; }
			set
			{
				aInfoDate = value;
				CheckIfClosed();
			}
		}

		[Description("Modify modification date entry in PDF document information ")]
		[DefaultValue((string)null)]
		[Category("Info")]
		public string InfoModDate
		{
			get { return aInfoModDate; }
			set
			{
				aInfoModDate = value;
				CheckIfClosed();
			}
		}

		[Category("Info")]
		[Description("This entry in PDF document information cannot be changed.")]
		public string InfoCreator
		{
			// Read-only, and SetAllProps does not push it to the engine.
			get { return aInfoCreator; }
		}

		[DefaultValue((string)null)]
		[Category("Info")]
		[Description("Modify producer entry in PDF document information ")]
		public string InfoProducer
		{
			get { return aInfoProducer; }
			set
			{
				aInfoProducer = value;
				CheckIfClosed();
			}
		}

		[DefaultValue((string)null)]
		[Category("Info")]
		[Description("Modify title entry in PDF document information ")]
		public string InfoTitle
		{
			get { return aInfoTitle; }
			set
			{
				aInfoTitle = value;
				CheckIfClosed();
			}
		}

		[Description("Modify subject entry in PDF document information ")]
		[DefaultValue((string)null)]
		[Category("Info")]
		public string InfoSubject
		{
			get { return aInfoSubject; }
			set
			{
				aInfoSubject = value;
				CheckIfClosed();
			}
		}

		[Description("Modify keyword entry in PDF document information ")]
		[Category("Info")]
		[DefaultValue((string)null)]
		public string InfoKeywords
		{
			get { return aInfoKeywords; }
			set
			{
				aInfoKeywords = value;
				CheckIfClosed();
			}
		}

		[Browsable(false)]
		public Graphics Canvas
		{
			get
			{
				// Throws PDFNoPageException unless a document and a page are open. It then creates
				// the page metafile if needed and marks it used, so EndPage will send it to the
				// engine.
				CheckForPage();
				NeedGraphic();
				aCanvasUsed = true;
				return aCanvas;
			}
		}

		[Browsable(false)]
		[DefaultValue((string)null)]
		public Stream Stream
		{
			// Used only by the parameterless BeginDoc; the other overloads take their stream as an
			// argument.
			get { return aStream; }
			set { aStream = value; }
		}

		[Browsable(false)]
		internal IntPtr Reference
		{
			get
			{
				// A zero handle means no DC was given through SetReferenceHDC, so the private 1x1
				// bitmap DC is used.
				if (aReference.ToInt32() == 0)
				{
					return RefCanvasHDC;
				}

				return aReference;
			}
			set { aReference = value; }
		}

		public void SetReferenceHDC(IntPtr HDC)
		{
			aReference = HDC;
		}

		public PDFControl()
		{
			eventTable = new Hashtable();
			aSize = ePage.DinA4;
			aThumbnails = eThumbnails.Monochrome;
			aTextCompression = eTextCompression.FastDeflate;
			aFontMan = new FontManager();
			aTextFrame = new TextFrameManager();
			// The screen-compatible reference DC that Reference falls back to.
			RefBitmap = new Bitmap(1, 1);
			RefCanvas = Graphics.FromImage(RefBitmap);
			// The DC stays checked out for the life of the control and is released in Dispose or
			// in the finalizer.
			RefCanvasHDC = RefCanvas.GetHdc();
			// The finalizer below releases the DC and disposes the canvas; the canvas may not be finalized first.
			GC.SuppressFinalize(RefCanvas);
			// Registers this instance with CallBackHandler, whose static methods NeedEngine
			// installs as engine callbacks. Dispose or the finalizer removes the registration.
			CallBackHandler.AddPDFControl(this);
			// Init is virtual and runs from this base constructor, so an override runs before any
			// derived constructor body.
			Init();
		}

		/// <summary>
		/// Creates the default wrapper. It is called once from the constructor, before NeedEngine
		/// can use the wrapper.
		/// </summary>
		protected virtual void Init()
		{
			wPDFWrap = new wPDFControlWrap();
		}

		/// <summary>
		/// Hook run inside the engine lock right after InitializeEngine and before the callbacks
		/// are installed.
		/// </summary>
		protected virtual void InitEngine()
		{
		}

		/// <summary>
		/// Runs only if Dispose was never called, because Component.Dispose() suppresses
		/// finalization. Releases the reference DC and unregisters from CallBackHandler.
		/// </summary>
		~PDFControl()
		{
			CallBackHandler.RemovePDFControl(this);
			RefCanvas.ReleaseHdc(RefCanvasHDC);
			RefCanvas.Dispose();
			RefBitmap.Dispose();
		}

		/// <summary>
		/// Sends every cached setting to the engine. BeginDoc calls it after NeedEngine, so values
		/// set while pdf_env was 0 still take effect. String values may be null.
		/// </summary>
		protected void SetAllProps()
		{
			SetIProp(wPDFDefines.eIntProps.Encoding, Convert.ToInt32(aEncoding));
			SetIProp(wPDFDefines.eIntProps.Thumbnails, Convert.ToInt32(aThumbnails));
			SetIProp(wPDFDefines.eIntProps.FontMode, Convert.ToInt32(aFontMode));
			SetIProp(wPDFDefines.eIntProps.PageMode, Convert.ToInt32(aPageMode));
			SetIProp(wPDFDefines.eIntProps.JPEGCompress, Convert.ToInt32(aJPEGCompressMode));
			SetIProp(wPDFDefines.eIntProps.TextCompression, Convert.ToInt32(aTextCompression));
			SetIProp(wPDFDefines.eIntProps.InputFileMode, Convert.ToInt32(aInputFileMode));
			SetSProp(wPDFDefines.eStringProps.InputFile, aInputFileName);
			SetIProp(wPDFDefines.eIntProps.DevModes, Convert.ToInt32(aDevMode));
			SetIProp(wPDFDefines.eIntProps.PDFOptions, Convert.ToInt32(aPDFOptions));
			SetIProp(wPDFDefines.eIntProps.Encryption, Convert.ToInt32(aPDFEncryption));
			SetIProp(wPDFDefines.eIntProps.Security, Convert.ToInt32(aPDFSecurity));
			SetSProp(wPDFDefines.eStringProps.Author, aInfoAuthor);
			SetSProp(wPDFDefines.eStringProps.Date, aInfoDate);
			SetSProp(wPDFDefines.eStringProps.ModDate, aInfoModDate);
			SetSProp(wPDFDefines.eStringProps.Producer, aInfoProducer);
			SetSProp(wPDFDefines.eStringProps.Title, aInfoTitle);
			SetSProp(wPDFDefines.eStringProps.Subject, aInfoSubject);
			SetSProp(wPDFDefines.eStringProps.Keywords, aInfoKeywords);
			SetSProp(wPDFDefines.eStringProps.MergeFieldStart, aMergeFieldStart);
			SetSProp(wPDFDefines.eStringProps.UserPassword, aUserPassword);
			SetSProp(wPDFDefines.eStringProps.OwnerPassword, aOwnerPassword);
		}

		protected override void Dispose(bool disposing)
		{
			// Throws away any page canvas not yet sent to the engine.
			EndGraphic();

			if (pdf_env != 0)
			{
				lock (SyncRoot)
				{
					// Released under the shared lock, matching creation in NeedEngine; resetting
					// pdf_env lets a later NeedEngine create a fresh engine.
					wPDFWrap.FinalizeEngine(pdf_env);
					pdf_env = 0;
				}
			}

			// RefCanvas is set to null below, so a second Dispose skips releasing the DC and
			// bitmap again.
			if (disposing && RefCanvas != null)
			{
				CallBackHandler.RemovePDFControl(this);
				RefCanvas.ReleaseHdc(RefCanvasHDC);
				RefCanvas.Dispose();
				RefCanvas = null;
				RefBitmap.Dispose();
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// Guards settings that only take effect at BeginDoc, through SetAllProps, and so cannot
		/// change while a document is open.
		/// </summary>
		private void CheckIfClosed()
		{
			if (pdf_is_open > 0)
			{
				throw new PDFOpenException("operation not possible after BeginDoc()");
			}
		}

		private void CheckIfOpen()
		{
			if (pdf_is_open <= 0)
			{
				throw new PDFNoPageException("PDF file has not been not opened - please use BeginDoc");
			}
		}

		/// <summary>
		/// Requires both an open document and an open page.
		/// </summary>
		private void CheckForPage()
		{
			if (pdf_is_open <= 0 || !page_is_open)
			{
				throw new PDFNoPageException("page has not been not created - please use StartPage");
			}
		}

		/// <summary>
		/// Silently does nothing without an engine; the field cached by the caller is sent later by
		/// SetAllProps.
		/// </summary>
		private void SetSProp(wPDFDefines.eStringProps Name, string Value)
		{
			if (pdf_env != 0)
			{
				wPDFWrap.SetSProp(pdf_env, Convert.ToInt32(Name), Value);
			}
		}

		private void SetIProp(wPDFDefines.eIntProps Name, int Value)
		{
			if (pdf_env != 0)
			{
				wPDFWrap.SetIProp(pdf_env, Convert.ToInt32(Name), Value);
			}
		}

		private void SetCallback(wPDFDefines.eCallbackProps Name, CallBack Value)
		{
			if (pdf_env != 0)
			{
				wPDFWrap.SetCallback(pdf_env, Convert.ToInt32(Name), Value);
			}
		}

		/// <summary>
		/// Disposes the canvas before its metafile, since the Graphics draws into that metafile.
		/// Safe to call when neither exists.
		/// </summary>
		private void EndGraphic()
		{
			if (aCanvas != null)
			{
				aCanvas.Dispose();
				aCanvas = null;
			}

			if (aMetafile != null)
			{
				aMetafile.Dispose();
				aMetafile = null;
			}

			aCanvasUsed = false;
		}

		/// <summary>
		/// Starts each page with a fresh metafile so nothing recorded on the previous page is
		/// carried over.
		/// </summary>
		private void StartGraphic()
		{
			EndGraphic();
			NeedGraphic();
		}

		private void NeedGraphic()
		{
			// The metafile frame is PageRect taken in pixel units of the Reference DC, and the
			// page is first cleared to white. It is created only on the first Canvas access or
			// StartGraphic.
			if (aMetafile == null)
			{
				aMetafile = new Metafile(Reference, PageRect, MetafileFrameUnit.Pixel, EmfType.EmfOnly, "Created by wPDF for .NET - www.pdf-vendor.example");
				aCanvas = Graphics.FromImage(aMetafile);
				aCanvas.Clear(Color.White);
				aCanvasUsed = false;
			}
		}

		/// <summary>
		/// Creates the engine lazily under the shared lock and installs the six callbacks. If
		/// InitializeEngine returns 0, callers see pdf_env == 0 and return false or 0.
		/// </summary>
		private void NeedEngine()
		{
			if (pdf_env == 0)
			{
				lock (SyncRoot)
				{
					pdf_env = wPDFWrap.InitializeEngine();
					InitEngine();
					SetCallback(wPDFDefines.eCallbackProps.OnStreamOpen, CallBackHandler.OnStreamOpen);
					SetCallback(wPDFDefines.eCallbackProps.OnStreamWrite, CallBackHandler.OnStreamWrite);
					SetCallback(wPDFDefines.eCallbackProps.OnStreamClose, CallBackHandler.OnStreamClose);
					SetCallback(wPDFDefines.eCallbackProps.OnError, CallBackHandler.OnError);
					SetCallback(wPDFDefines.eCallbackProps.OnMessage, CallBackHandler.OnMessage);
					SetCallback(wPDFDefines.eCallbackProps.OnGetText, CallBackHandler.OnGetText);
					page_is_open = false;
					pdf_page_count = 0;
				}
			}
		}

		/// <summary>
		/// Builds a binary record and stores it as a comment in the page metafile; the engine reads
		/// it when the metafile is played at EndPage. Layout: the Comm code, a marker int chosen by
		/// Enhanced, the rectangle as left, top, right and bottom, six zero ints in the Enhanced
		/// form, then a text byte length and the text itself.
		/// </summary>
		public void WPWriteComment(int Comm, int x, int y, int w, int h, string s, bool Enhanced)
		{
			CymeTia.StructCreator creator = new CymeTia.StructCreator();
			int size = 0;
			size += creator.Append(Comm);

			if (Enhanced)
			{
				size += creator.Append(291102);
			}
			else
			{
				size += creator.Append(120269);
			}

			size += creator.Append(x);
			size += creator.Append(y);
			// Right and bottom edges rather than width and height: x=10, w=50 gives 60.
			size += creator.Append(x + w);
			size += creator.Append(y + h);

			if (Enhanced)
			{
				size += creator.Append(0);
				size += creator.Append(0);
				size += creator.Append(0);
				size += creator.Append(0);
				size += creator.Append(0);
				size += creator.Append(0);
			}

			int textLength;

			// A null text writes only a zero length and no text bytes.
			if (s == null)
			{
				textLength = 0;
				size += creator.Append(0);
			}
			else if (Enhanced)
			{
				// Enhanced text is written as UTF-16, so the length counts bytes: "abc" gives 6.
				textLength = s.Length * 2;
				size += creator.Append(textLength);
				size += creator.AppendW(s);
			}
			else
			{
				// Non-enhanced text is written through the single-byte Append overload, and its
				// length is the character count.
				textLength = s.Length;
				size += creator.Append(textLength);
				size += creator.Append(s);
			}

			byte[] data = creator.GetBytes();
			// Goes through the Canvas getter, so it throws without an open page and marks the
			// canvas used.
			Canvas.AddMetafileComment(data);
		}

		internal void DoStreamOpen(string filename)
		{
		}

		/// <summary>
		/// Only flushes; the stream belongs to the caller and stays open.
		/// </summary>
		internal void DoStreamClose(string filename)
		{
			if (FCurrentStream != null)
			{
				FCurrentStream.Flush();
			}
		}

		internal void DoStreamWrite(byte[] buffer)
		{
			// Drops data when writing to a file, because FCurrentStream is then null.
			if (FCurrentStream != null)
			{
				FCurrentStream.Write(buffer, 0, buffer.Length);
			}
		}

		internal void DoError(int number, string Msg)
		{
			// Without a handler, engine errors are ignored.
			if (eventTable["OnError"] != null)
			{
				(eventTable["OnError"] as PDFMessageEventHandler)(this, number, Msg);
			}
		}

		internal void DoMessage(int number, string Msg)
		{
			if (eventTable["OnMessage"] != null)
			{
				(eventTable["OnMessage"] as PDFMessageEventHandler)(this, number, Msg);
			}
		}

		/// <summary>
		/// Called by the engine when it meets the merge field text. The handler receives a
		/// StringBuilder preloaded with the field name and can rewrite it; the builder's text is
		/// then handed back as the merge field contents.
		/// </summary>
		internal void DoGetText(string Fieldname)
		{
			if (eventTable["OnGetText"] != null)
			{
				StringBuilder contents = new StringBuilder(Fieldname);
				(eventTable["OnGetText"] as PDFGetTextEventHandler)(this, Fieldname, contents);

				if (!contents.Equals(Fieldname))
				{
					SetSProp(wPDFDefines.eStringProps.MergeFieldContents, contents.ToString());
				}
			}
		}

		[Description("Use this function to set your license information")]
		public bool SetLicense(string Name, string Code, uint Number)
		{
			// Only allowed before BeginDoc; it returns true whatever the wrapper does.
			CheckIfClosed();
			wPDFWrap.SetLicenseKey(Number, Name, Code);
			return true;
		}

		[Description("Use this function to start a new PDF file using the filename set in property FileName")]
		public bool BeginDoc()
		{
			// Uses the FileName and Stream properties; with both set, the stream receives the
			// output.
			return BeginDoc(aFileName, aStream);
		}

		[Description("Use this function to start a new PDF file using give filename")]
		public bool BeginDoc(string FileName)
		{
			return BeginDoc(FileName, (Stream)null);
		}

		[Description("Use this function to start a new PDF stream (not a file)")]
		public bool BeginDoc(Stream OutStream)
		{
			// The empty file name tells EndDoc not to AutoLaunch anything.
			return BeginDoc("", OutStream);
		}

		[Description("internally used")]
		internal bool BeginDoc(string FileName, Stream OutStream)
		{
			// Creates the engine if needed; without one, BeginDoc returns false.
			NeedEngine();

			if (pdf_env == 0)
			{
				return false;
			}

			// Only the outermost call opens the document. A nested call only raises the counter,
			// and its file and stream are ignored.
			if (pdf_is_open == 0)
			{
				FCurrentFile = FileName;
				FCurrentStream = OutStream;
				SetAllProps();
				page_is_open = false;
				pdf_page_count = 0;
				EndGraphic();
				// Text written by TextOut(string) on the first page starts at the top-left corner.
				reset_x = 0f;
				reset_y = 0f;

				// Tells the engine whether output goes to the stream callbacks. The counter rises
				// only on success, so a failed open returns false and the control stays closed.
				if (wPDFWrap.BeginDoc(pdf_env, FileName, FCurrentStream != null))
				{
					pdf_is_open++;
				}
			}
			else
			{
				pdf_is_open++;
			}

			return pdf_is_open > 0;
		}

		[Description("EndDoc closes a PDF file which has been opened with BeginDoc")]
		public void EndDoc()
		{
			NeedEngine();

			if (pdf_env != 0 && pdf_is_open > 0)
			{
				// A nested EndDoc only lowers the counter; the document stays open.
				pdf_is_open--;

				if (pdf_is_open == 0)
				{
					if (page_is_open)
					{
						// A page still open is closed first, so its canvas reaches the engine
						// before the document ends.
						EndPage();
					}

					wPDFWrap.EndDoc(pdf_env);
					// Drops the reference to the caller's stream without closing it.
					FCurrentStream = null;

					if (aAutoLaunch && FCurrentFile != "")
					{
						IntPtr handle = new IntPtr(0);
						// Opens the finished file with the shell "open" verb; show command 1 shows
						// the window normally.
						wWindowsWrap.ShellExecute(handle, "open", FCurrentFile, "", "", 1);
					}
				}
			}
		}

		[Description("StartPage starts a new page in a PDF file opened with BeginDoc. Y and Y are measured pt, this is 1 inch / 72")]
		public bool StartPage(int w, int h, bool landscape)
		{
			// Throws PDFNoPageException when no document is open.
			CheckIfOpen();

			if (pdf_env != 0 && pdf_is_open > 0)
			{
				if (page_is_open)
				{
					// An open page is ended first, so its canvas is written before the new page
					// begins.
					EndPage();
				}

				CallEvent("BeforeStartPage");

				if (w <= 0)
				{
					// A width or height of 0 or less repeats the previous page's size; before any
					// page, PageRect is empty, so 0 goes through.
					w = PageRect.Width;
				}

				if (h <= 0)
				{
					h = PageRect.Height;
				}

				// Orientation is sent as a rotation of 90 or 0 degrees, and w and h are not
				// swapped here.
				wPDFWrap.StartPage(pdf_env, w, h, landscape ? 90 : 0);
				pdf_page_count++;
				PageRect.Width = w;
				PageRect.Height = h;
				PageIsLandscape = landscape;
				page_is_open = true;
				curr_x = reset_x;
				curr_y = reset_y;
				// Runs after PageRect is updated, so the new metafile frame matches the new page
				// size.
				StartGraphic();
			}

			return page_is_open;
		}

		[Description("Starts a page to make that image exactly fit. You can sepcify a zooming value")]
		public bool StartPage(Image image, int ZoomValue)
		{
			// ZoomValue is a percentage, and 0 means 100.
			if (ZoomValue == 0)
			{
				ZoomValue = 100;
			}

			if (image is Metafile)
			{
				// Metafile sizes are in 0.01 mm: a width of 21000 at zoom 100 gives
				// 21000/100*100/2540*72 = 595.27, so 595 pt.
				return StartPage((int)(image.PhysicalDimension.Width / 100f * ZoomValue / 2540f * 72f), (int)(image.PhysicalDimension.Height / 100f * ZoomValue / 2540f * 72f), false);
			}

			// Bitmap sizes are in pixels, so the image's DPI is used: 800 px at 96 DPI and zoom
			// 100 gives 800*72/96 = 600 pt.
			return StartPage((int)(image.PhysicalDimension.Width / 100f * ZoomValue * 72f / image.HorizontalResolution), (int)(image.PhysicalDimension.Height / 100f * ZoomValue * 72f / image.VerticalResolution), false);
		}

		[Description("Starts a watermark with a certain page size and name")]
		public bool StartWatermark(string Name, int w, int h)
		{
			// Works like StartPage but raises no page events, leaves pdf_page_count unchanged and
			// has no orientation. Sizes of 0 are passed through unchanged.
			CheckIfOpen();

			if (pdf_env != 0 && pdf_is_open > 0)
			{
				if (page_is_open)
				{
					EndPage();
				}

				wPDFWrap.StartWatermark(pdf_env, Name, w, h);
				PageRect.Width = w;
				PageRect.Height = h;
				page_is_open = true;
				StartGraphic();
				curr_x = reset_x;
				curr_y = reset_y;
			}

			return page_is_open;
		}

		[Description("Starts a page with a certain page format")]
		public bool StartPage(ePage format, bool landscape)
		{
			// A4 in points, kept for formats the switch does not list.
			int width = 595;
			int height = 842;

			switch (format)
			{
				case ePage.Letter:
					// Sizes in points at 72 per inch, for example Letter at 8.5 x 11 inches gives
					// 612 x 792.
					width = 612;
					height = 792;
					break;
				case ePage.Legal:
					width = 612;
					height = 1008;
					break;
				case ePage.Executive:
					width = 522;
					height = 756;
					break;
				case ePage.DinA3:
					width = 842;
					height = 1190;
					break;
				case ePage.DinA4:
					width = 595;
					height = 842;
					break;
				case ePage.DinA5:
					width = 419;
					height = 595;
					break;
				case ePage.DinA6:
					width = 297;
					height = 419;
					break;
			}

			// landscape only becomes a rotation in StartPage; the dimensions passed stay in
			// portrait order.
			return StartPage(width, height, landscape);
		}

		[Description("Starts a page using the DefaultPageSize")]
		public bool StartPage()
		{
			return StartPage(aSize, aLandscape);
		}

		[Description("Starts a watermark with a certain page format and name")]
		public bool StartWatermark(string Name, ePage format)
		{
			// Same format table as StartPage(ePage, bool).
			int width = 595;
			int height = 842;

			switch (format)
			{
				case ePage.Letter:
					width = 612;
					height = 792;
					break;
				case ePage.Legal:
					width = 612;
					height = 1008;
					break;
				case ePage.Executive:
					width = 522;
					height = 756;
					break;
				case ePage.DinA3:
					width = 842;
					height = 1190;
					break;
				case ePage.DinA4:
					width = 595;
					height = 842;
					break;
				case ePage.DinA5:
					width = 419;
					height = 595;
					break;
				case ePage.DinA6:
					width = 297;
					height = 419;
					break;
			}

			return StartWatermark(Name, width, height);
		}

		[Description("Starts a watermark with the DafaultPageSize and a certain name")]
		public bool StartWatermark(string Name)
		{
			return StartWatermark(Name, aSize);
		}

		[Description("Draws a watermark with a certain name.")]
		public void DrawWatermark(string Name)
		{
			DrawWatermark(Name, 0);
		}

		[Description("Draws a watermark with a certain name and rotation as 0-90-180")]
		public void DrawWatermark(string Name, int Rotation)
		{
			// Unlike the drawing methods, it does nothing without an open page instead of
			// throwing.
			if (pdf_env != 0 && pdf_is_open > 0 && page_is_open)
			{
				wPDFWrap.DrawWatermark(pdf_env, Name, Rotation);
			}
		}

		[Description("Closes a PDF watermark and writes it")]
		public void EndWatermark()
		{
			// Reuses EndPage, so BeforeEndPage and AfterEndPage are raised for watermarks too.
			EndPage();
		}

		public void CloseCanvas()
		{
			if (page_is_open && aCanvasUsed && aCanvas != null)
			{
				// The DPI is read before the Graphics is disposed, and disposing ends the
				// recording so the metafile handle can be taken.
				int xres = (int)aCanvas.DpiX;
				int yres = (int)aCanvas.DpiY;
				aCanvas.Flush();
				aCanvas.Dispose();
				aCanvas = null;
				IntPtr handle = aMetafile.GetHenhmetafile();
				// The recording is stretched over the whole page rectangle. The handle is deleted
				// right after the engine has drawn it, and EndPage then disposes the Metafile
				// through EndGraphic.
				wPDFWrap.DrawMetafile(pdf_env, handle, 0, 0, PageRect.Width, PageRect.Height, xres, yres);
				DeleteEnhMetaFile(handle);
				aCanvasUsed = false;
			}
		}

		[Description("Closes a PDF page and writes it")]
		public void EndPage()
		{
			if (pdf_env != 0 && pdf_is_open > 0 && page_is_open)
			{
				// Raised before CloseCanvas, so BeforeEndPage handlers can still draw on Canvas
				// and have it written.
				CallEvent("BeforeEndPage");
				CloseCanvas();
				EndGraphic();
				wPDFWrap.EndPage(pdf_env);
				page_is_open = false;
				CallEvent("AfterEndPage");
			}
		}

		public int InputPageCount()
		{
			return Command(10);
		}

		public bool InputPageSize(int number, ref int w, ref int h)
		{
			// The engine packs both sizes into one int as w*10000+h: 5950842 gives w=595 and
			// h=842. A result of 0 means failure and leaves w and h unchanged.
			int result = Command(11, number);

			if (result == 0)
			{
				return false;
			}

			w = result / 10000;
			h = result % 10000;
			return true;
		}

		public int DrawImage(string FileName)
		{
			// The loaded image is disposed once drawn; ZoomValue 0 means no zoom-based page
			// sizing.
			using (Image image = Image.FromFile(FileName))
			{
				return DrawImage(image, 0, 0, 0, 0, 0);
			}
		}

		public int DrawImage(string FileName, int ZoomValue)
		{
			using (Image image = Image.FromFile(FileName))
			{
				return DrawImage(image, 0, 0, 0, 0, ZoomValue);
			}
		}

		public int DrawImage(string FileName, int x, int y, int w, int h)
		{
			using (Image image = Image.FromFile(FileName))
			{
				return DrawImage(image, x, y, w, h, 0);
			}
		}

		public int DrawImage(Image image)
		{
			return DrawImage(image, 0, 0, 0, 0, 0);
		}

		public int DrawImage(Image image, int ZoomValue)
		{
			return DrawImage(image, 0, 0, 0, 0, ZoomValue);
		}

		public int DrawImage(Image image, int x, int y, int w, int h)
		{
			return DrawImage(image, x, y, w, h, 0);
		}

		[Description("Draws a metafile to fill the page")]
		public void DrawMetafile(Metafile metafile, int xres, int yres)
		{
			CheckIfOpen();

			if (pdf_env != 0 && pdf_is_open > 0)
			{
				// Without an open page, a page sized to the metafile at 100% is started here and
				// ended again below.
				bool ownPage = !page_is_open;

				if (ownPage)
				{
					StartPage(metafile, 100);
				}

				// GetHenhmetafile leaves the Metafile it is called on unusable, so a clone is used
				// and the caller's metafile stays valid.
				Metafile copy = metafile.Clone() as Metafile;
				IntPtr hemf = copy.GetHenhmetafile();
				wPDFWrap.DrawMetafile(pdf_env, hemf, 0, 0, PageRect.Width, PageRect.Height, xres, yres);
				DeleteEnhMetaFile(hemf);
				copy.Dispose();

				if (ownPage)
				{
					EndPage();
				}

				GC.KeepAlive(metafile);
			}
		}

		[Description("Draws a metafile to fill the page and assumes it to be created using screen resolution")]
		public void DrawMetafile(Metafile metafile)
		{
			// Assumes the metafile was recorded at the DPI of the screen-compatible reference DC.
			DrawMetafile(metafile, (int)RefCanvas.DpiX, (int)RefCanvas.DpiY);
		}

		/// <summary>
		/// Chooses the output path by image type: metafiles go through DrawMetafile, JPEG files are
		/// re-encoded and sent as JPEG data, and every other image is sent as a GDI bitmap. The
		/// result is 0 in every case.
		/// </summary>
		private int DrawImage(Image AnyImage, int x, int y, int w, int h, int ZoomValue)
		{
			int result = 0;
			CheckIfOpen();

			if (pdf_env != 0 && pdf_is_open > 0)
			{
				if (AnyImage is Metafile)
				{
					Image copy = AnyImage.Clone() as Image;

					try
					{
						if (ZoomValue != 0)
						{
							// With a zoom, a missing page is created to fit the image. With
							// ZoomValue 0, no page is started here and the metafile is simply
							// drawn over the current PageRect.
							bool ownPage = !page_is_open;

							if (ownPage)
							{
								StartPage(copy, ZoomValue);
							}

							IntPtr hemf = (copy as Metafile).GetHenhmetafile();
							// Resolution 0, 0 is passed for both metafile paths, unlike
							// DrawMetafile, which sends explicit DPI values.
							wPDFWrap.DrawMetafile(pdf_env, hemf, 0, 0, PageRect.Width, PageRect.Height, 0, 0);
							DeleteEnhMetaFile(hemf);

							if (ownPage)
							{
								EndPage();
							}
						}
						else
						{
							IntPtr hemf = (copy as Metafile).GetHenhmetafile();
							wPDFWrap.DrawMetafile(pdf_env, hemf, 0, 0, PageRect.Width, PageRect.Height, 0, 0);
							DeleteEnhMetaFile(hemf);
						}
					}
					finally
					{
						GC.KeepAlive(copy);
						copy.Dispose();
					}
				}
				else if (AnyImage.RawFormat.Equals(ImageFormat.Jpeg))
				{
					bool ownPage = !page_is_open;

					if (ownPage)
					{
						// Without a page, a zoom sizes the page to the image; otherwise the
						// DefaultSize page is used.
						if (ZoomValue != 0)
						{
							StartPage(AnyImage, ZoomValue);
						}
						else
						{
							StartPage();
						}
					}

					MemoryStream jpegStream = new MemoryStream();
					AnyImage.Save(jpegStream, ImageFormat.Jpeg);

					// Only w and h both 0 fill the whole page; any other pair is used as given,
					// with x and y.
					if (w == 0 && h == 0)
					{
						// GetBuffer can be longer than the data written, so Length is passed to
						// limit what the engine reads. The pixel size is passed separately.
						wPDFWrap.DrawJPEG(pdf_env, 0, 0, PageRect.Width, PageRect.Height, AnyImage.Width, AnyImage.Height, jpegStream.GetBuffer(), (int)jpegStream.Length);
					}
					else
					{
						wPDFWrap.DrawJPEG(pdf_env, x, y, w, h, AnyImage.Width, AnyImage.Height, jpegStream.GetBuffer(), (int)jpegStream.Length);
					}

					if (ownPage)
					{
						EndPage();
					}

					GC.KeepAlive(jpegStream);
				}
				else
				{
					bool ownPage = !page_is_open;

					if (ownPage)
					{
						if (ZoomValue != 0)
						{
							StartPage(AnyImage, ZoomValue);
						}
						else
						{
							StartPage();
						}
					}

					if (w == 0 && h == 0)
					{
						// GetHbitmap makes a GDI copy of the bitmap, which is deleted once the
						// engine has drawn it.
						IntPtr hbmp = (AnyImage as Bitmap).GetHbitmap();
						wPDFWrap.DrawBMP(pdf_env, 0, 0, PageRect.Width, PageRect.Height, hbmp);
						DeleteObject(hbmp);
					}
					else
					{
						IntPtr hbmp = (AnyImage as Bitmap).GetHbitmap();
						wPDFWrap.DrawBMP(pdf_env, x, y, w, h, hbmp);
						DeleteObject(hbmp);
					}

					if (ownPage)
					{
						EndPage();
					}

					GC.KeepAlive(AnyImage);
				}
			}

			return result;
		}

		public void DrawBitmapClone(int x, int y, int w, int h, int GraphicId)
		{
			CheckIfOpen();

			if (pdf_env != 0 && pdf_is_open > 0)
			{
				// Forwarded without a page check; GraphicId is passed through unchanged.
				wPDFWrap.DrawBitmapClone(pdf_env, x, y, w, h, GraphicId);
			}
		}

		[Browsable(false)]
		public FontManager Font
		{
			get { return aFontMan; }
		}

		[Browsable(false)]
		public TextFrameManager TextFrame
		{
			get { return aTextFrame; }
		}

		[Description("Writes text using the current Font at the given position and defines the current position.")]
		public void TextOut(string Text, int x, int y)
		{
			// Setting the reset point too means a later "\n" returns to this x.
			curr_x = x;
			reset_x = x;
			curr_y = y;
			reset_y = y;
			TextOut(Text);
		}

		[Description("Writes text using the current Font and advances the current position. Use \\n to move to a new line and TextOut(string,x,y) to initialize the write position.")]
		public void TextOut(string Text)
		{
			// A form feed moves the cursor back to the reset point before the text is handled
			// below.
			if (Text.Equals("\u000C"))
			{
				curr_x = reset_x;
				curr_y = reset_y;
			}

			if (Text.Equals("\n"))
			{
				curr_x = reset_x;
				// A new line advances by the height of the last drawn text, which is 0 before any
				// text has been drawn.
				curr_y += curr_h;
			}
			else
			{
				// The text is drawn at the cursor plus the TextFrame offset, and the cursor then
				// moves by the measured width: curr_x 100 with a width of 42.5 gives 142.5. Canvas
				// requires an open page.
				SizeF textSize = Canvas.MeasureString(Text, aFontMan.Font);
				Canvas.DrawString(Text, aFontMan.Font, aFontMan.Brush, TextFrame.Left + curr_x, TextFrame.Top + curr_y);
				curr_x += textSize.Width;
				curr_h = textSize.Height;
			}
		}

		[Description("Writes text at the given rectangle using the current font.")]
		public void TextOut(string Text, int x, int y, int w, int h)
		{
			RectangleF rect = new RectangleF(x, y, w, h);
			// Draws inside the rectangle, letting DrawString wrap the text. The TextOut cursor and
			// TextFrame offset are not used or changed.
			Canvas.DrawString(Text, aFontMan.Font, aFontMan.Brush, rect);
		}

		[Description("Create a link to a certain location. For weblinks use http://.. as bookmark")]
		public void Hyperlink(int x, int y, int w, int h, string BookMark)
		{
			// Written as an enhanced comment record of kind 501, with the link target as the text.
			WPWriteComment(501, x, y, w, h, BookMark, true);
		}

		[Description("Create a link to a certain location. For weblinks use http://.. as bookmark")]
		public void Hyperlink(Rectangle Rect, string BookMark)
		{
			WPWriteComment(501, Rect.Left, Rect.Top, Rect.Width, Rect.Height, BookMark, true);
		}

		[Description("Create a bookmark (jump destination) at a certain location")]
		public void Bookmark(int x, int y, string BookMark)
		{
			// A bookmark at a point is recorded as a 1x1 rectangle.
			WPWriteComment(502, x, y, 1, 1, BookMark, true);
		}

		[Description("Create a bookmark (jump destination) at a certain location")]
		public void Bookmark(Rectangle Rect, string BookMark)
		{
			WPWriteComment(502, Rect.Left, Rect.Top, Rect.Width, Rect.Height, BookMark, true);
		}

		[Description("The next outline entry should be the child of the last.")]
		public void OutlineChild()
		{
			// Records without text use the non-enhanced form with an empty rectangle.
			WPWriteComment(504, 0, 0, 0, 0, null, false);
		}

		[Description("The next outline entry should be appended to the level of the parent of the last. (Can be repeated)")]
		public void OutlineParent()
		{
			WPWriteComment(505, 0, 0, 0, 0, null, false);
		}

		[Description("The next outline entry should be appended to LEVELS level before the last item.")]
		public void OutlineParent(int levels)
		{
			// A level count of 0 or less writes nothing.
			for (int i = 0; i < levels; i++)
			{
				OutlineParent();
			}
		}

		[Description("Create an Outline level as jump to a certain bookmark")]
		public void Outline(string Text, string Bookmark)
		{
			// The text has the form "Bookmark=Text"; the other overloads leave the part before "="
			// empty.
			WPWriteComment(503, 0, 0, 0, 0, Bookmark + "=" + Text, true);
		}

		[Description("Create an Outline level as jump to the current page")]
		public void Outline(string Text)
		{
			WPWriteComment(503, 0, 0, 0, 0, "=" + Text, true);
		}

		[Description("Create an Outline level as jump to a certain location on the page measured in pt")]
		public void Outline(int x, int y, string Text)
		{
			WPWriteComment(503, x, y, 0, 0, "=" + Text, true);
		}

		[Description("Create an Outline level as jump to a certain location on the page measured in pt")]
		public void Outline(Rectangle Rect, string Text)
		{
			WPWriteComment(503, Rect.Left, Rect.Top, Rect.Width, Rect.Height, "=" + Text, true);
		}

		public int Command(int id)
		{
			// Every Command overload creates the engine if needed and returns 0 when none exists,
			// so 0 also means the command was never run.
			NeedEngine();

			if (pdf_env == 0)
			{
				return 0;
			}

			return wPDFWrap.ExecCommand(pdf_env, id, 0, null, 0);
		}

		public int Command(int id, int Value)
		{
			NeedEngine();

			if (pdf_env == 0)
			{
				return 0;
			}

			return wPDFWrap.ExecCommand(pdf_env, id, Value, null, 0);
		}

		public int Command(int id, string Text)
		{
			NeedEngine();

			if (pdf_env == 0)
			{
				return 0;
			}

			return wPDFWrap.ExecCommand(pdf_env, id, 0, Text, 0);
		}

		public int Command(int id, int Value, string Text)
		{
			NeedEngine();

			if (pdf_env == 0)
			{
				return 0;
			}

			return wPDFWrap.ExecCommand(pdf_env, id, Value, Text, 0);
		}

		public int Command(int id, int Value, IntPtr Buffer, int BufferLen)
		{
			NeedEngine();

			if (pdf_env == 0)
			{
				return 0;
			}

			// Passes a raw buffer and its length through ExecXCommand instead of ExecCommand.
			return wPDFWrap.ExecXCommand(pdf_env, id, Value, Buffer, BufferLen);
		}

		[Description("Use this object to change the current writing mode used for the TextOut function.")]
		public class FontManager
		{
			private Font aFont;
			private FontStyle aStyle;
			private string aName = "Arial";
			private float aSize = 11f;
			private Brush aBrush = new SolidBrush(Color.Black);
			private Color aColor = Color.Black;
			private byte aCharSet = 1;
			private bool needupdate = true;

			public FontManager()
			{
			}

			public string Name
			{
				get { return aName; }
				set
				{
					if (!aName.Equals(value))
					{
						aName = value;
						needupdate = true;
					}
				}
			}

			public float Size
			{
				get { return aSize; }
				set
				{
					if (aSize != value)
					{
						aSize = value;
						needupdate = true;
					}
				}
			}

			public FontStyle Style
			{
				get { return aStyle; }
				set
				{
					if (aStyle != value)
					{
						aStyle = value;
						needupdate = true;
					}
				}
			}

			public byte CharSet
			{
				get { return aCharSet; }
				set
				{
					if (aCharSet != value)
					{
						aCharSet = value;
						needupdate = true;
					}
				}
			}

			public Color Color
			{
				get { return aColor; }
				set
				{
					if (aColor != value)
					{
						aColor = value;
						// A color change replaces the brush at once, since the brush is not
						// rebuilt lazily.
						aBrush = new SolidBrush(aColor);
					}
				}
			}

			private void Update()
			{
				// Sizes are in points, matching the PDF page units.
				aFont = new Font(aName, aSize, aStyle, GraphicsUnit.Point, aCharSet);
				needupdate = false;
			}

			public Font Font
			{
				get
				{
					if (needupdate)
					{
						Update();
					}

					return aFont;
				}
			}

			public Brush Brush
			{
				get { return aBrush; }
			}
		}

		[Description("Modify the left and top offset used by the TextFrame function")]
		public class TextFrameManager
		{
			private float x;
			private float y;

			public TextFrameManager()
			{
			}

			public float Left
			{
				get { return x; }
				set { x = value; }
			}

			public float Top
			{
				get { return y; }
				set { y = value; }
			}
		}
	}
}
