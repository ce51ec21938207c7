using System;
using System.ComponentModel;
using System.Text;
using CymeTia;


namespace wPDF {

	/// <summary>Switch on and modify JPEG compression for images (Default: 'NoJPEG' for deflate compression)</summary>
	[Description("Switch on and modify JPEG compression for images (Default: 'NoJPEG' for deflate compression)")]
	public enum eJPEGCompressMode{NoJPEG, JPEG_10, JPEG_25, JPEG_50, JPEG_75, JPEG_100}
	
	/// <summary>How should the text information in the PDF file be processed?</summary>	
	[Description("How should the text information in the PDF file be processed?")]
	public enum eTextCompression{None, Deflate, Runlength, FastDeflate, Flate}
	
	/// <summary>Encode the PDF to ASCII or leave it as binary?</summary>
	[Description("Encode the PDF to ASCII or leave it as binary?")]
	public enum eEncoding{Binary, ASCII85, Hex}
	
	/// <summary>Default pages size if not specified directly in StartPage</summary>
	[Description("Default pages size if not specified directly in StartPage")]
	public enum ePage{Letter, Legal, Executive, DinA3, DinA4, DinA5, DinA6}
	
	/// <summary>How should the PDF file 'InputFile' be processed?</summary>
	[Description("How should the PDF file 'InputFile' be processed?")]
	public enum eInputFileMode{IgnoreInput,AppendToInput,ConvertInputToWatermark,UseInputAsWatermark}

	/// <summary>Change security level (40/128 bit)</summary>
	[Description("Change security level (40/128 bit)")]
	public enum ePDFSecurity{Std40bit,High128bit}

	/// <summary>Change the way the PDF file is initially displayed</summary>
	[Description("Change the way the PDF file is initially displayed")]
	public enum ePageMode{Default, Outlines, Thumbnails, FullScreen}
	
	/// <summary>Activate thumbnails</summary>
	[Description("Activate thumbnails")]
	public enum eThumbnails{None,Color,Monochrome,gray_16}
	
	/// <summary>Select embedding of fonts (increases PDF size)</summary>
	[Description("Select embedding of fonts (increases PDF size)")]
	public enum eFontMode{
		/// <summary>
		/// These values are fixed numbers rather than positions, so entries must keep their numbers
		/// if reordered or removed.
		/// </summary>
		[Description("Use true type fonts but do not embed")]							UseTTF					= 0,
		[Description("Use true type fonts and embed all")]								EmbedTTF				= 1,
		[Description("Use true type fonts but only embed symbol fonts (suggested)")]	EmbedSymbolTTF			= 2,
		[Description("Dont use TTF fonts (not suggested)")]								DontUseTTF				= 3,
		/// <summary>
		/// Only the characters of the current 255-character charset are embedded, trading
		/// completeness for a smaller file than EmbedTTF.
		/// </summary>
		[Description("Embed TTF fonts but only the current charset (255 char)")]		EmbedTTFSubsetCharset	= 4,
		[Description("Embed TTF fonts but only the actually used chars")]				EmbedTTFSubsetUsedChar	= 5,
	}
	
	/// <summary>Options to process input to PDF engine</summary>
	[Description("Options to process input to PDF engine")]
	[Editor(typeof(EnumFlagsEd), typeof(System.Drawing.Design.UITypeEditor)),Flags]
	public enum ePDFOptions{
		/// <summary>
		/// Flags enum: values are single bits to be combined with OR, and Empty means no bit is
		/// set.
		/// </summary>
		[Description("No special processing active")]			Empty				= 0x0000,
		[Description("Create links for text items which start with 'http://'")] CreateAutoLinks	= 0x0001,
		[Description("Pen scale 1")]				PENSCALE1			= 0x0002,
	}

	/// <summary>Activate and modify encryption and protection</summary>
	[Description("Activate and modify encryption and protection")]
	[Editor(typeof(EnumFlagsEd), typeof(System.Drawing.Design.UITypeEditor)),Flags]
	public enum ePDFEncryption{
		/// <summary>
		/// The permission bits below are combined with EcryptionEnabled; on their own they carry no
		/// bit that switches encryption on.
		/// </summary>
		[Description("Security not activated")]				Empty				= 0x0000,
		[Description("Activate Encryption and Protection")]	EcryptionEnabled	= 0x0001,
		[Description("Document may be printed")]			EnablePrinting		= 0x0002,
		[Description("Document may be changed")]			EnableChanging		= 0x0004,
		[Description("Text may be copied")]					EnableCopying		= 0x0008,
		[Description("Forms may be changed")]				EnableForms			= 0x0010,
		/// <summary>
		/// Per its description this bit depends on EnablePrinting being set and on the 128-bit
		/// level in ePDFSecurity.
		/// </summary>
		[Description("Only low res printing (with EnablePrinting and 128 bit)")]LowQualityPrintOnly	= 0x0020,
	}

	/// <summary>Certain low level options of the PDF-Engine</summary>
	[Description("Certain low level options of the PDF-Engine")]
	[DefaultValue(0)]
	[Editor(typeof(EnumFlagsEd), typeof(System.Drawing.Design.UITypeEditor)),Flags]
	public enum eDevMode{
		/// <summary>
		/// Each member is a distinct bit, so several engine options can be set at once, e.g.
		/// NeverFill | ClipRectSupport gives 0x0022.
		/// </summary>
		[Description("No special engine options active")]							Empty				= 0x0000,
		[Description("Do not interpret BITBLT as Fillrect")]						NoBITBLTFillRect	= 0x0001,
		[Description("Don't fill rectangles and pathes")]							NeverFill			= 0x0002,
		[Description("Don't fill with white brush")]								WhiteBrushIsTransparent=0x0004,
		[Description("Try to position each char exactly")]							ExactTextPositioning= 0x0008,
		[Description("Ignore clipping for text output (TextRect)")]					NoTextRectClipping	= 0x0010,
		/// <summary>
		/// Its description marks it as the default, yet Empty and the type's DefaultValue of 0
		/// leave this bit clear, so a caller wanting it must set it.
		/// </summary>
		[Description("Use Clipping rects and regions (Default)")]					ClipRectSupport		= 0x0020,
		[Description("Alternative way to work with worlds")]						DontStackWorldModifications = 0x0040,
		[Description("Do not measure text placement")]								DontAdjustTextSpacing= 0x0080,
		[Description("Do not crop bitmaps")] 										DontCropBitmaps		= 0x0100,
		[Description("Allow transparent mask for monochrome bitmaps")] 				AllowTransparentBit	= 0x0200,
		/// <summary>
		/// AlwaysHighResPDF and NeverHighResPDF are opposite choices; leaving both clear keeps the
		/// automatic behaviour.
		/// </summary>
		[Description("Always increase resolution of PDF canvas (Default=AUTO)")] 	AlwaysHighResPDF 	= 0x0400,
		/// <summary>
		/// Bits up to 0x0800 are taken; a new option needs the next free bit, 0x1000, rather than a
		/// reused value.
		/// </summary>
		[Description("Never increase resolution of PDF canvas (Default=AUTO)")] 	NeverHighResPDF 	= 0x0800,
		[Description("Artwork")]													ARTWORK				= 0x1000,
	}

	/// <summary>Callback from xPDF engine [Internal]</summary>
	internal delegate void CallBack(int pdfenv, int number, IntPtr buffer, int bufsize);
	
	/// <summary>PDF created [Event]</summary>
	public delegate void    PDFEventHandler(Object Sender);
	
	/// <summary>PDF could not be created [Event]</summary>
	public delegate void	PDFMessageEventHandler(Object Sender, int Number, string Name);
	
	/// <summary>Get info from user while PDF is being created [Event]</summary>
	public delegate void    PDFNamedEventHandler(Object Sender, String Name);
	
	/// <summary>Global replacement via TagConvert [Event]</summary>
	public delegate void    PDFGetTextEventHandler(Object Sender, String Name, StringBuilder Value);

	/// <summary>User changed trail session by config dialog [Event]</summary>
	public delegate void	PDFDialogEventHandler(Object Sender, ConfigPDF Dialog);
}
