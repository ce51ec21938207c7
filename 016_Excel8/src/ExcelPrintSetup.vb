' Holds the page-setup records of one worksheet: setup, WSBool, centering, the four margins,
' gridline printing and header printing. The constructor fills each record with defaults,
' write-only properties change them, and the WriteRecord_* functions serialize them one by one.
' Two shadow option words collect bit flags apart from the records. Because WriteRecord_SETUP
' copies m_setupOptions in just before serializing, the setters that touch only that word
' (Orientation, PrintBlackAndWhite, PrintDraftQuality's flag, StartPage's flag) take effect only
' at that point. Every margin setter divides its input by 2.5 before storing it.
Imports System.Runtime.InteropServices
<ProgId("ExcelPrintSetup_NET.ExcelPrintSetup")> Public Class ExcelPrintSetup
	Private m_wsBool As Excel8Records.WSBool
	Private m_setup As Excel8Records.Setup
	Private m_hCenter As Excel8Records.HCenter
	Private m_vCenter As Excel8Records.VCenter
	Private m_tMargin As Excel8Records.TMargin
	Private m_lMargin As Excel8Records.LMargin
	Private m_bMargin As Excel8Records.BMargin
	Private m_rMargin As Excel8Records.RMargin
	Private m_printGrid As Excel8Records.PrintGridLines
	Private m_printHeaders As Excel8Records.PrintSheetHeaders

	''' <summary>
	''' Shadow of the WSBool option bits. The fit-to-page and ScaleFactor setters push it into the
	''' record at once, and WriteRecord_WSBOOL pushes it again.
	''' </summary>
	Private m_wsBoolOptions As Short
	''' <summary>
	''' Shadow of the SETUP option bits. It is copied into m_setup.OptionFlags at the end of the
	''' constructor and again in WriteRecord_SETUP.
	''' </summary>
	Private m_setupOptions As Short

	Private Sub Class_Initialize_Renamed()
		m_setup = New Excel8Records.Setup
		m_wsBool = New Excel8Records.WSBool

		m_hCenter = New Excel8Records.HCenter
		m_vCenter = New Excel8Records.VCenter
		m_tMargin = New Excel8Records.TMargin
		m_lMargin = New Excel8Records.LMargin
		m_bMargin = New Excel8Records.BMargin
		m_rMargin = New Excel8Records.RMargin
		m_printGrid = New Excel8Records.PrintGridLines
		m_printHeaders = New Excel8Records.PrintSheetHeaders

		'	Defaults
		m_wsBoolOptions = m_wsBoolOptions Or 1S
		' The word starts at zero, so the three ORs leave a default of 1 + 64 + 128 = 193. Bit 256
		' is added later only by FitPagesWide or FitPagesHigh.
		m_wsBoolOptions = m_wsBoolOptions Or 64S
		m_wsBoolOptions = m_wsBoolOptions Or 128S

		m_setup.PaperSize = 9
           m_setup.ScaleFactor = 100
           m_setup.HorizontalDpi = 600
           m_setup.VerticalDpi = 600
           m_setup.Copies = 1
           m_setup.FitPagesHigh = 1
           m_setup.FitPagesWide = 1
           m_setup.StartPage = 1
           ' Defaults are stored as given, not divided by 2.5 the way the setters divide. To store
           ' the same 0.5 through HeaderMargin or FooterMargin, a caller passes 1.25.
           m_setup.HeaderMargin = 0.5
           m_setup.FooterMargin = 0.5

           ' Bit 2 is the flag that Orientation sets for oPortrait, so the default matches
           ' Orientation = oPortrait.
           m_setupOptions = m_setupOptions Or 2S

           ' Copying here means the record carries the default flags even before WriteRecord_SETUP
           ' runs.
           m_setup.OptionFlags = m_setupOptions

		' Top and bottom default to 1, left and right to 0.7. Getting these values through the
		' setters needs inputs of 2.5 and 1.75, because the setters divide by 2.5.
		m_tMargin.Value = 1
		m_lMargin.Value = 0.7#
           m_bMargin.Value = 1
           m_rMargin.Value = 0.7#
       End Sub

	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()
		m_setup = Nothing
		m_wsBool = Nothing
		m_hCenter = Nothing
		m_vCenter = Nothing
		m_tMargin = Nothing
		m_lMargin = Nothing
           m_bMargin = Nothing
           m_rMargin = Nothing
           m_printGrid = Nothing
           m_printHeaders = Nothing

       End Sub

	''' <summary>
	''' Refreshes the flags first, so flag changes made by any setter since the constructor are
	''' included in the bytes.
	''' </summary>
	Friend Function WriteRecord_SETUP() As Byte()
		m_setup.OptionFlags = m_setupOptions
		WriteRecord_SETUP = m_setup.Serialize
	End Function
	Friend Function WriteRecord_WSBOOL() As Byte()
		m_wsBool.Options = m_wsBoolOptions
		WriteRecord_WSBOOL = m_wsBool.Serialize
	End Function
	''' <summary>
	''' HCENTER and the records below serialize directly, because their setters write straight into
	''' the record.
	''' </summary>
	Friend Function WriteRecord_HCENTER() As Byte()
		WriteRecord_HCENTER = m_hCenter.Serialize
       End Function
       Friend Function Writerecord_VCENTER() As Byte()
           Return m_vCenter.Serialize
       End Function

       Friend Function Writerecord_TMARGIN() As Byte()
           Return m_tMargin.Serialize
       End Function
       Friend Function Writerecord_LMARGIN() As Byte()
           Return m_lMargin.Serialize
       End Function
       Friend Function Writerecord_BMARGIN() As Byte()
           Return m_bMargin.Serialize
       End Function
       Friend Function Writerecord_RMARGIN() As Byte()
           Return m_rMargin.Serialize
       End Function
       Friend Function WriteRecord_PRINTGRID() As Byte()
		WriteRecord_PRINTGRID = m_printGrid.Serialize
	End Function
	Friend Function WriteRecord_PRINTHEADER() As Byte()
		WriteRecord_PRINTHEADER = m_printHeaders.Serialize
	End Function

	Public WriteOnly Property BottomMargin() As Double
		Set(ByVal Value As Double)
               ' Example: an input of 2.5 stores 1.0, and an input of 1.9 stores 0.76.
               m_bMargin.Value = Value / 2.5
		End Set
	End Property
	Public WriteOnly Property CenterHorizontally() As Boolean
		Set(ByVal Value As Boolean)
			' Maps the Boolean to the record's 1 or 0.
			If Value Then
                   m_hCenter.Center = 1
               Else
                   m_hCenter.Center = 0
               End If
		End Set
	End Property
	Public WriteOnly Property CenterVertically() As Boolean
		Set(ByVal Value As Boolean)
               If Value Then
                   m_vCenter.Center = 1
               Else
                   m_vCenter.Center = 0
               End If
           End Set
       End Property
       Public WriteOnly Property Copies() As Short
           Set(ByVal Value As Short)
               m_setup.Copies = Value
           End Set
       End Property

       ''' <summary>
       ''' Sets bit 256, which ScaleFactor clears, so whichever of these setters runs last decides
       ''' the bit. For example, ScaleFactor then FitPagesWide leaves 256 set.
       ''' </summary>
       Public WriteOnly Property FitPagesWide() As Short
           Set(ByVal Value As Short)
               m_setup.FitPagesWide = Value
               m_wsBoolOptions = m_wsBoolOptions Or 256S
               m_wsBool.Options = m_wsBoolOptions
           End Set
       End Property

       Public WriteOnly Property FitPagesHigh() As Short
           Set(ByVal Value As Short)
               m_setup.FitPagesHigh = Value
               m_wsBoolOptions = m_wsBoolOptions Or 256S
               m_wsBool.Options = m_wsBoolOptions
           End Set
       End Property

       Public WriteOnly Property FooterMargin() As Double
           Set(ByVal Value As Double)
               m_setup.FooterMargin = Value / 2.5
           End Set
       End Property
       Public WriteOnly Property HeaderMargin() As Double
           Set(ByVal Value As Double)
               m_setup.HeaderMargin = Value / 2.5
           End Set
       End Property

       Public WriteOnly Property LeftMargin() As Double
           Set(ByVal Value As Double)
               m_lMargin.Value = Value / 2.5
           End Set
       End Property
       ''' <summary>
       ''' Only oPortrait sets bit 2; any other enum value clears it. The change reaches the record
       ''' only at WriteRecord_SETUP.
       ''' </summary>
       Public WriteOnly Property Orientation() As Enums.enumPaperOrientation
           Set(ByVal Value As Enums.enumPaperOrientation)
               If Value = Enums.enumPaperOrientation.oPortrait Then
                   m_setupOptions = m_setupOptions Or 2S
               Else
                   m_setupOptions = m_setupOptions And Not 2S
               End If
           End Set
       End Property

       Public WriteOnly Property PrintBlackAndWhite() As Boolean
           Set(ByVal Value As Boolean)
               '	this does not affect xls8
               If Value Then
                   ' Toggles bit 8 in the shadow word only.
                   m_setupOptions = m_setupOptions Or 8S
               Else
                   m_setupOptions = m_setupOptions And Not 8S
               End If
           End Set
       End Property

       ''' <summary>
       ''' Besides toggling bit 16, it switches both DPI values between 300 and 600. Turning it off
       ''' resets them to 600 whatever they were before.
       ''' </summary>
       Public WriteOnly Property PrintDraftQuality() As Boolean
           Set(ByVal Value As Boolean)
               If Value Then
                   m_setupOptions = m_setupOptions Or 16S
                   m_setup.HorizontalDpi = 300
                   m_setup.VerticalDpi = 300
               Else
                   m_setupOptions = m_setupOptions And Not 16S
                   m_setup.HorizontalDpi = 600
                   m_setup.VerticalDpi = 600
               End If
           End Set
       End Property

       Public WriteOnly Property PaperSize() As Enums.enumPaperSize
           Set(ByVal Value As Enums.enumPaperSize)
               ' The enum's numeric value is stored as the paper size.
               m_setup.PaperSize = Value
           End Set
       End Property

       Public WriteOnly Property PrintGridLines() As Boolean
           Set(ByVal Value As Boolean)
               If Value Then
                   m_printGrid.PrintLines = 1
               Else
                   m_printGrid.PrintLines = 0
               End If
           End Set
       End Property

       Public WriteOnly Property PrintHeaders() As Boolean
           Set(ByVal Value As Boolean)
               If Value Then
                   m_printHeaders.PrintHeaders = 1
               Else
                   m_printHeaders.PrintHeaders = 0
               End If
           End Set
       End Property

       Public WriteOnly Property RightMargin() As Double
           Set(ByVal Value As Double)
               m_rMargin.Value = Value / 2.5
           End Set
       End Property

       ''' <summary>
       ''' Clearing bit 256 undoes an earlier FitPagesWide or FitPagesHigh. The change is pushed to
       ''' the record at once.
       ''' </summary>
       Public WriteOnly Property ScaleFactor() As Short
           Set(ByVal Value As Short)
               m_setup.ScaleFactor = Value
               m_wsBoolOptions = m_wsBoolOptions And Not 256S
               m_wsBool.Options = m_wsBoolOptions
           End Set
       End Property

       Public WriteOnly Property StartPage() As Short
           Set(ByVal Value As Short)
               m_setup.StartPage = Value
               ' Bit 128 is set here, and no setter shown ever clears it.
               m_setupOptions = m_setupOptions Or 128S
           End Set
       End Property

       Public WriteOnly Property TopMargin() As Double
           Set(ByVal Value As Double)
               m_tMargin.Value = Value / 2.5
           End Set
       End Property
   End Class
