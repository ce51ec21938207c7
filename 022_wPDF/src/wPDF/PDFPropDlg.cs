/*
 * Shows a modal settings dialog for an assigned PDFControl and writes the user's choices back to
 * it. Execute copies the control's file name, document info, compression, font, page, JPEG,
 * device-mode and encryption settings into a ConfigPDF form, mapping enum values to combo box
 * indices. It then raises BeforeShowDialog with that form so handlers can adjust it before it
 * opens. Only an OK result copies the fields back; flag properties are rebuilt by clearing just
 * the bits the dialog owns and setting them from the check boxes. Any other result leaves the
 * control untouched and returns false.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace wPDF {
  [Serializable,
  System.ComponentModel.DescriptionAttribute(
    "Component to display a property dialog to modify the settings of the RTF Engine"
    )]
  public class PDFPropDlg : System.ComponentModel.Component
  {
    [System.ComponentModel.DescriptionAttribute("Triggered before a the dialog is displayed. You can change captions and visibility")]
    public event PDFDialogEventHandler BeforeShowDialog 
    { 
      // Handlers are stored in the private BeforeShow delegate through Delegate.Combine and
      // Delegate.Remove; removing a handler that was never added leaves the list unchanged.
      add { BeforeShow = (PDFDialogEventHandler) Delegate.Combine(BeforeShow, value); }
      remove { BeforeShow = (PDFDialogEventHandler) Delegate.Remove(BeforeShow, value); }
    }
    
    PDFDialogEventHandler BeforeShow;
    /// <summary>
    /// Must be set before Execute, which throws otherwise; the dialog reads from and writes to this
    /// control directly.
    /// </summary>
    PDFControl aPDFControl=null;

    public PDFControl PDFControl
      {
      get { return aPDFControl; }
      set { aPDFControl = value; }
      }
    ///<summary>
    /// Display Dialog
    ///</summary>
    public bool Execute() {
      if (aPDFControl==null) throw new Exception("Please assign property 'PDFControl'!");
      ConfigPDF ConfigPDFDlg=new ConfigPDF();
      // fill dialog fields
      ConfigPDFDlg.eFileName.Text    = aPDFControl.FileName;
      ConfigPDFDlg.einfosubject.Text = aPDFControl.InfoSubject;
      ConfigPDFDlg.einfoauthor.Text   = aPDFControl.InfoAuthor;
      ConfigPDFDlg.einfokeywords.Text=aPDFControl.InfoKeywords;

      // These check boxes show only whether a feature is on. The exact mode lives in the combo
      // boxes below or, for text compression and thumbnails, becomes a fixed value on save.
      ConfigPDFDlg.ccompresstext.Checked=(aPDFControl.TextCompression!=eTextCompression.None);
      ConfigPDFDlg.cjpeg.Checked=(aPDFControl.JPEGCompressMode!=eJPEGCompressMode.NoJPEG);
      ConfigPDFDlg.cthumbnails.Checked=(aPDFControl.Thumbnails!=eThumbnails.None);

      // The embed box is on for every font mode except UseTTF; cfontmode shows which embed mode is
      // in use.
      ConfigPDFDlg.cembedfonts.Checked=(aPDFControl.FontMode!=eFontMode.UseTTF);

      // Combo indices follow the order of the cases; a mode without a case, such as UseTTF, leaves
      // no item selected (-1).
      switch (aPDFControl.FontMode) {
        case eFontMode.EmbedTTF:
          ConfigPDFDlg.cfontmode.SelectedIndex=0;
          break;
        case eFontMode.EmbedSymbolTTF:
          ConfigPDFDlg.cfontmode.SelectedIndex=1;
          break;
        case eFontMode.EmbedTTFSubsetCharset:
          ConfigPDFDlg.cfontmode.SelectedIndex=2;
          break;
        case eFontMode.EmbedTTFSubsetUsedChar:
          ConfigPDFDlg.cfontmode.SelectedIndex=3;
          break;
        default:
          ConfigPDFDlg.cfontmode.SelectedIndex=-1;
          break;
        }
      switch (aPDFControl.PageMode) {
        case ePageMode.Default:
          ConfigPDFDlg.cpagemode.SelectedIndex=0;
          break;
        case ePageMode.Outlines:
          ConfigPDFDlg.cpagemode.SelectedIndex=1;
          break;
        case ePageMode.Thumbnails:
          ConfigPDFDlg.cpagemode.SelectedIndex=2;
          break;
        case ePageMode.FullScreen:
          ConfigPDFDlg.cpagemode.SelectedIndex=3;
          break;
        default:
          ConfigPDFDlg.cpagemode.SelectedIndex=-1;
          break;
        }
      // NoJPEG has its own index 0, in addition to clearing cjpeg above.
      switch (aPDFControl.JPEGCompressMode) {
        case eJPEGCompressMode.NoJPEG:
          ConfigPDFDlg.cjpegmode.SelectedIndex=0;
          break;
        case eJPEGCompressMode.JPEG_10:
          ConfigPDFDlg.cjpegmode.SelectedIndex=1;
          break;
        case eJPEGCompressMode.JPEG_25:
          ConfigPDFDlg.cjpegmode.SelectedIndex=2;
          break;
        case eJPEGCompressMode.JPEG_50:
          ConfigPDFDlg.cjpegmode.SelectedIndex=3;
          break;
        case eJPEGCompressMode.JPEG_75:
          ConfigPDFDlg.cjpegmode.SelectedIndex=4;
          break;
        case eJPEGCompressMode.JPEG_100:
          ConfigPDFDlg.cjpegmode.SelectedIndex=5;
          break;
        default:
          ConfigPDFDlg.cjpegmode.SelectedIndex=-1;
          break;
        }
      // Each flag box tests a single bit of a flags enum, so other bits set on the control do not
      // affect it.
      ConfigPDFDlg.cnoclip.Checked=((aPDFControl.PDFMode & eDevMode.ClipRectSupport)!=0);
      ConfigPDFDlg.cignorecharplace.Checked=((aPDFControl.PDFMode & eDevMode.DontAdjustTextSpacing)!=0);


      ConfigPDFDlg.cactivateencryption.Checked=((aPDFControl.PDFEncryption & ePDFEncryption.EcryptionEnabled)!=0);
      ConfigPDFDlg.euserpassword.Text  =aPDFControl.UserPassword;
      ConfigPDFDlg.eownerpassword.Text =aPDFControl.OwnerPassword;


      // If the security value is neither of the two, both radio buttons start unchecked.
      ConfigPDFDlg.r40bit.Checked=(aPDFControl.PDFSecurity==ePDFSecurity.Std40bit);
      ConfigPDFDlg.r128bit.Checked=(aPDFControl.PDFSecurity==ePDFSecurity.High128bit);

      ConfigPDFDlg.callowprint.Checked  =((aPDFControl.PDFEncryption & ePDFEncryption.EnablePrinting        )!=0);
      ConfigPDFDlg.clowresprint.Checked =((aPDFControl.PDFEncryption & ePDFEncryption.LowQualityPrintOnly   )!=0);
      ConfigPDFDlg.callowcopy.Checked   =((aPDFControl.PDFEncryption & ePDFEncryption.EnableCopying        )!=0);

      // The low-resolution print option starts enabled only when 128-bit security is selected.
      ConfigPDFDlg.clowresprint.Enabled=ConfigPDFDlg.r128bit.Checked;



      // allow user to change captions
      if (BeforeShow!=null) BeforeShow(this,ConfigPDFDlg);
      // show dialog
      System.Windows.Forms.DialogResult res=ConfigPDFDlg.ShowDialog();
      // Any result other than OK, such as Cancel or closing the window, skips the write-back.
      if (res==DialogResult.OK) {
        // save settings from dialog
        aPDFControl.FileName    = ConfigPDFDlg.eFileName.Text   ;
        aPDFControl.InfoSubject = ConfigPDFDlg.einfosubject.Text;
        aPDFControl.InfoAuthor   = ConfigPDFDlg.einfoauthor.Text  ;
        aPDFControl.InfoKeywords= ConfigPDFDlg.einfokeywords.Text;

	      // Saving collapses the choices: checked text compression always becomes Flate and
	      // checked thumbnails always gray_16, whatever finer value the control held before.
	      aPDFControl.TextCompression=(ConfigPDFDlg.ccompresstext.Checked?eTextCompression.Flate:eTextCompression.None);
	      // Unchecking JPEG forces NoJPEG; when the box is checked, the combo below decides.
	      if (!ConfigPDFDlg.cjpeg.Checked) {
          aPDFControl.JPEGCompressMode=eJPEGCompressMode.NoJPEG;
	        }
	      aPDFControl.Thumbnails=(ConfigPDFDlg.cthumbnails.Checked?eThumbnails.gray_16:eThumbnails.None);

	      // With embedding checked, an index outside 0 to 3 falls back to EmbedTTF.
	      if (!ConfigPDFDlg.cembedfonts.Checked) {
          aPDFControl.FontMode=eFontMode.UseTTF;
	        } else {
		      switch (ConfigPDFDlg.cfontmode.SelectedIndex) {
		        case 0:
			        aPDFControl.FontMode=eFontMode.EmbedTTF;
			        break;
		        case 1:
			        aPDFControl.FontMode=eFontMode.EmbedSymbolTTF;
			        break;
		        case 2:
			        aPDFControl.FontMode=eFontMode.EmbedTTFSubsetCharset;
			        break;
		        case 3:
			        aPDFControl.FontMode=eFontMode.EmbedTTFSubsetUsedChar;
			        break;
		        default:
			        aPDFControl.FontMode=eFontMode.EmbedTTF;
			        break;
	          }
	        }
		      // No default case: with no page mode selected (-1), PageMode keeps its previous
		      // value.
		      switch (ConfigPDFDlg.cpagemode.SelectedIndex) {
		        case 0:
			        aPDFControl.PageMode=ePageMode.Default;
			        break;
		        case 1:
			        aPDFControl.PageMode=ePageMode.Outlines;
			        break;
		        case 2:
			        aPDFControl.PageMode=ePageMode.Thumbnails;
			        break;
		        case 3:
			        aPDFControl.PageMode=ePageMode.FullScreen;
			        break;
	          }
    	  // Likewise, index -1 leaves JPEGCompressMode as it was, and index 0 sets NoJPEG even
    	  // though the box is checked.
    	  if (ConfigPDFDlg.cjpeg.Checked) switch (ConfigPDFDlg.cjpegmode.SelectedIndex) {
            case 0:
              aPDFControl.JPEGCompressMode=eJPEGCompressMode.NoJPEG;
              break;
            case 1:
              aPDFControl.JPEGCompressMode=eJPEGCompressMode.JPEG_10;
              break;
            case 2:
              aPDFControl.JPEGCompressMode=eJPEGCompressMode.JPEG_25;
              break;
            case 3:
              aPDFControl.JPEGCompressMode=eJPEGCompressMode.JPEG_50;
              break;
            case 4:
              aPDFControl.JPEGCompressMode=eJPEGCompressMode.JPEG_75;
              break;
            case 5:
              aPDFControl.JPEGCompressMode=eJPEGCompressMode.JPEG_100;
              break;
	          }
          // Clears only the two bits the dialog manages and keeps every other device-mode bit. A
          // mode holding ClipRectSupport plus one unrelated bit, saved with cnoclip unchecked,
          // keeps just the unrelated bit.
          eDevMode newmode=aPDFControl.PDFMode & ~(
            eDevMode.ClipRectSupport         |
            eDevMode.DontAdjustTextSpacing 
            );
          if (ConfigPDFDlg.cnoclip.Checked) newmode |= eDevMode.ClipRectSupport ;
          if (ConfigPDFDlg.cignorecharplace.Checked) newmode |= eDevMode.DontAdjustTextSpacing;
          aPDFControl.PDFMode=newmode;

          // Same pattern for the four encryption bits; newenc is written back only after all its
          // check boxes have been read.
          ePDFEncryption newenc = aPDFControl.PDFEncryption & ~(
            ePDFEncryption.EcryptionEnabled |
            ePDFEncryption.EnablePrinting |
            ePDFEncryption.EnableCopying |
            ePDFEncryption.LowQualityPrintOnly 
            );
          if (ConfigPDFDlg.cactivateencryption.Checked) newenc |= ePDFEncryption.EcryptionEnabled;
          // Passwords are copied even when encryption is left off.
          aPDFControl.UserPassword  = ConfigPDFDlg.euserpassword.Text ;
          aPDFControl.OwnerPassword = ConfigPDFDlg.eownerpassword.Text;

	      // Security becomes 40-bit only when r40bit is checked; otherwise, including when neither
	      // radio button is checked, it becomes 128-bit.
	      if ( ConfigPDFDlg.r40bit.Checked) aPDFControl.PDFSecurity=ePDFSecurity.Std40bit;
              else  aPDFControl.PDFSecurity=ePDFSecurity.High128bit;
          if (ConfigPDFDlg.callowprint.Checked) newenc |= ePDFEncryption.EnablePrinting;

          // The low-resolution bit is taken from the check box whether or not the box was enabled.
          if (ConfigPDFDlg.clowresprint.Checked) newenc |= ePDFEncryption.LowQualityPrintOnly;
          if (ConfigPDFDlg.callowcopy.Checked) newenc |= ePDFEncryption.EnableCopying;
          aPDFControl.PDFEncryption      = newenc;
          return true;
        } else {
          return false;
        }
      }
    }
}
