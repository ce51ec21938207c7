/*
 * Wraps an RTF-to-PDF engine as a PDFControl. Each public method and property forwards a fixed
 * numeric command through the inherited Command method, with a file name, string or integer where
 * needed. Init installs a wRTF2PDFWrap, and InitEngine rejects an engine whose capability check
 * returns zero. RTF is loaded or appended first, may then be merged, and is written by Export.
 * Export opens and closes the PDF document itself only when none is already open. CRTFPage exposes
 * page size and margins as properties that read by passing -1 and write by passing the new value.
 */
using System;
using System.ComponentModel;

namespace wPDF
{
  [DescriptionAttribute("Component to be used as interface to the DLL wRTF2PDF.DLL")]
  [Serializable()]
  public class RTF2PDF : PDFControl
  {
    /// <summary>
    /// Created once in the constructor and returned unchanged by RTFPage, so every caller shares
    /// this one instance bound to this control.
    /// </summary>
    private CRTFPage aRTFPage;

    protected override void Init()
    {
      // Sets the inherited wPDFWrap field to a wRTF2PDFWrap instance; as an override, this runs
      // wherever the base class calls Init.
      wPDFWrap = new wRTF2PDFWrap();
    }

    protected override void InitEngine()
    {
      Command(1000);
      // A zero result is treated as the engine lacking RTF support, so initialisation stops with
      // an exception instead of continuing with an unusable engine.
      if (Command(1001) == 0)
        throw new Exception("The loaded PDF engine does not support RTF2PDF commands");
    }

    public RTF2PDF()
    {
      aRTFPage = new CRTFPage(this);
    }

    [DescriptionAttribute("Loads a RTF file")]
    public void LoadRTF(string FileName)
    {
      Command(1002, FileName);
    }

    [DescriptionAttribute("Loads RTF from a string")]
    public void LoadRTFString(string RTFFormat)
    {
      Command(1030, RTFFormat);
    }

    [DescriptionAttribute("Appends RTF from a string")]
    public void AppendRTFString(string RTFFormat)
    {
      Command(1031, RTFFormat);
    }

    [DescriptionAttribute("Saves the RTF file")]
    public void SaveRTF(string FileName)
    {
      Command(1006, FileName);
    }

    [DescriptionAttribute("Appends RTF file to the data stored in the RTF Engine")]
    public void AppendRTF(string FileName)
    {
      Command(1003, FileName);
    }

    [DescriptionAttribute("Converts <fieldnames> in the loaded RTF data into the special fields (insertpoints) which can be used for mailmerge.")]
    public void MergePrepare()
    {
      Command(1004);
    }

    [DescriptionAttribute("Starts the mailmerge process. Please note that you can execute this, write a PDF file and execute it again without having to reload the RTF data! The data is retrieved using the OnGetText event procedure.")]
    public void MergeExec()
    {
      Command(1005);
    }

    [DescriptionAttribute("writes the RTF data to an intern data storage. To restore it use the procedure MergeRestore.")]
    public void MergeBackup()
    {
      Command(1007);
    }

    [DescriptionAttribute("Restores text saved with MergeBackup()")]
    public void MergeRestore()
    {
      Command(1008);
    }

    [DescriptionAttribute("Define how many pages should be printed on one PDF page side by side. The standard is 1 to print one RTF page on one PDF page. 2 would print 2 RTF pages on one PDF pages and also double the width of the PDF page.")]
    public void SetColumns(int Value)
    {
      // Value goes to the engine unchecked; no range check happens on this side.
      Command(1020, Value);
    }

    [DescriptionAttribute("Start the RTF to PDF conversion. During the conversion process the callbacks are executed to let you fill in graphics if you need to. This makes it possible to create a watermark on each page.")]
    public void Export()
    {
      // A pdf_is_open value of zero or less means no document is open yet, so this call owns the
      // document: it opens it here and closes it in finally, so EndDoc runs even if the conversion
      // throws. A document the caller already opened is left open.
      bool ownDoc = pdf_is_open <= 0;
      if (ownDoc)
        BeginDoc();
      try
      {
        // Passes an empty string where the other overload passes the output file name.
        Command(1100, "");
      }
      finally
      {
        if (ownDoc)
          EndDoc();
      }

    }
    [DescriptionAttribute("Start the RTF to PDF conversion. During the conversion process the callbacks are executed to let you fill in graphics if you need to. This makes it possible to create a watermark on each page.")]
    public void Export(string OutputFileName)
    {
      // Same ownership rule as the parameterless Export, except that a document opened here is
      // started with OutputFileName. The name is also passed to the conversion command either way.
      bool ownDoc = pdf_is_open <= 0;
      if (ownDoc)
        BeginDoc(OutputFileName);
      try
      {
        Command(1100, OutputFileName);
      }
      finally
      {
        if (ownDoc)
          EndDoc();
      }

    }

    [DescriptionAttribute("Sets the zoom value for the RTF to PDF conversion. It can be used to shrink or enlarge the text.\r\nTo print 2 A4 pages on one A3 page use columns=2, Rotation=90, zoom=100. \r\nTo print 2 A4 pages on one A4 page use zoom=50!")]
    public void SetZoom(int Value)
    {
      Command(1022, Value);
    }

    [DescriptionAttribute("Changes the rotation of the PDF page.  To print landscape use the value 90.")]
    public void SetRotation(int Value)
    {
      Command(1021, Value);
    }

    [BrowsableAttribute(false)]
    public CRTFPage RTFPage
    {
      get { return aRTFPage; }
    }

    [DescriptionAttribute("Use this property to read and change the page information of the loaded RTF file")]
    public class CRTFPage
    {
       /// <summary>
       /// Back-reference set in the constructor; every property routes its command through it, so a
       /// null parent makes each access throw.
       /// </summary>
       internal RTF2PDF Parent;

       public CRTFPage(RTF2PDF aParent)
       {
           Parent = aParent;
       }

       public int PageWidth 
       { 
         // Reading passes -1 and returns the command's result, while writing passes the new value
         // and ignores the result. The height and margin properties below follow the same pattern,
         // each with its own command number.
         get { return Parent.Command(1010, -1); }
         set { Parent.Command(1010, value); }
       }
       public int PageHeight { 
         get { return Parent.Command(1011, -1);}
         set { Parent.Command(1011, value);}
       }
       public int MarginLeft { 
         get { return Parent.Command(1012, -1); }
         set { Parent.Command(1012, value);}
       }
       public int MarginRight { 
         get { return Parent.Command(1013, -1); }
         set { Parent.Command(1013, value); }
       }
       public int MarginTop { 
         get { return Parent.Command(1014, -1); }
         set { Parent.Command(1014, value); }
       }
       public int MarginBottom {
         get { return Parent.Command(1015, -1); }
         set { Parent.Command(1015, value); }
       }


    }
  }

} //end of namespace wPDF
