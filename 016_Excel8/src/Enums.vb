Option Strict On

''' <summary>
''' COM clients create this class by this ProgId, so renaming it breaks them.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("Enums_NET.Enums")> Public Class Enums

    ''' <summary>
    ''' Positional values 0 to 3, so reordering changes the numbers.
    ''' </summary>
    Public Enum enumCellType
        ctBlank
        ctLabel
        ctFormula
        ctNumber
    End Enum


	Public Enum enumColours
		'System color palette indices
		cBlack = 8 '&H8 '8
		cWhite = 9 '&H9 '9
		cRed = 10 '&HA '10
		cBrightGreen = 11 '&HB '11
		cBlue = 12 '&HC '12
		cYellow = 13 '&HD '13
		cPink = 14 '&HE '14
		cTurquoise = 15 '&HF '15
		cDarkRed = 16 '&H10 '16
		cGreen = 17 '&H11 '17
		cDarkBlue = 18 '&H12 '18
		cDarkYellow = 19 '&H13 '19
		cViolet = 20 '&H14 '20
		cTeal = 21 '&H15 '21
		cGrey_25 = 22 '&H16 '22
		cGrey_50 = 23 '&H17 '23
		cPeriwinkle = 24 '&H18 '24
		cIvory = 26 '&H1A '26
		cDarkPurple = 28 '&H1C '28
		cCoral = 29 '&H1D '29
		cSkyBlue = 40 '&H28 '40
		'Default color palette indices
		cLightTurquoise = 41 '&H29
		cLightGreen = 42 '&H2A
		cLightYellow = 43 '&H2B
		cPaleBlue = 44 '&H2C
		cRose = 45 '&H2D
		cLavender = 46 '&H2E
		cTan = 47 '&H2F
		cLightBlue = 48 '&H30
		cAqua = 49 '&H31
		cLime = 50 '&H32
		cGold = 51 '&H33
		cLightOrange = 52 '&H34
		cOrange = 53 '&H35
		''' <summary>
		''' Values here are explicit, so cGrey_40 listed before cBlueGrey still gets 55. Source
		''' order does not matter here, unlike in the unnumbered enums.
		''' </summary>
		cGrey_40 = 55
		cBlueGrey = 54
		cDarkTeal = 56
		cSeaGreen = 57
		cDarkGreen = 58
		cOliveGreen = 59
		cBrown = 60
		cPlum = 61
		cIndigo = 62
		cGrey_80 = 63
		cSystemBorder = 64
		cSystemBackground = 65
		cSystemText = 32767
	End Enum

	'---------------------------------------------------------
	'Cell Alignment and Background
	Public Enum enumFill
		''' <summary>
		''' Members take 0 to 16 from their position, so inserting or reordering one renumbers every
		''' later pattern.
		''' </summary>
		xffNone			  'No background. The foreground color is ignored in this case.
		xffSolid		   'Solid fill, foreground color
		xffFineDots		   '75% fine dotted pattern, foreground and background color
		xffAltBars		   '75% pattern, foreground and background color
		xffSparseDots	  '12.5% fine dotted pattern, foreground and background color
		xffThickHorizontalBands  'Horizontal stripe (thick), foreground and background color
		xffThickVerticalBands	 'Vertical stripe (thick), foreground and background color
		xffThickBackwardDiag	 'Backward diagonal stripe (thick), foreground and background color
		xffThickForwardDiag	 'Forward diagonal stripe (thick), foreground and background color
		xffBigSpots		   '50% big spot pattern, foreground and background color
		xffBricks		   '(Diagonal) offset bricks pattern, foreground and background color
		xffThinHorizontalBands   'Horizontal stripe (thin), foreground and background color
		xffThinVerticalBands	 'Vertical stripe (thin), foreground and background color
		xffThinBackwardDiag	 'Backward diagonal stripe (thin), foreground and background color
		xffThinForwardDiag	 'Forward diagonal stripe (thin), foreground and background color
		xffSquares		   'Square pattern, foreground and background color
		xffDiamonds		   'Diamond-shaped pattern, foreground and background color
	End Enum

	'---------------------------------------------------------
	' Used in: FONT
	'
	Public Enum enumFontAttributes
		''' <summary>
		''' Flag values meant to be combined with Or, e.g. attBold Or attUnderlined gives 5.
		''' </summary>
		attNormal = 0
		attBold = 1
		attItalic = 2
		attUnderlined = 4
		attStruckOut = 8
	End Enum

	Public Enum enumFontBoldWeight
		cc_400_Normal = 400
		cc_700_Bold = 700
	End Enum

	Public Enum enumFontCharacterSet
		csANSI = 0
		csSymbol = 2
		csAppleRoman = 77
		csASNI_Japanese = 128
		csANSI_Korean_Hangul = 129
		csANSI_Korean_Johab = 130
		csANSI_Chinese_Simplified = 134
		csANSI_Chinese_Traditional = 136
		csANSI_Greek = 161
		csANSI_Turkish = 162
		csANSI_Vietnamese = 163
		csANSI_Hebrew = 177
		csANSI_Arabic = 178
		csANSI_Baltic = 186
		csANSI_Cyrillic = 204
		csANSI_Thai = 222
		csANSI_LatinII = 238
		csANSI_LatinI = 255
	End Enum

	Public Enum enumFontEscapement
		escNone
		escSuperScript
		escSubScript
	End Enum

	Public Enum enumFontFamily
		ffNone
		ffRoman
		ffSwiss
		ffModern
		ffScript
		ffDecorative
	End Enum

	''' <summary>
	''' fsBoldItalic is 3, the same number as attBold Or attItalic.
	''' </summary>
	Public Enum enumFontStyle
		fsRegular
		fsBold
		fsItalic
		fsBoldItalic
	End Enum

	'grbit

	'-----------------------------------------------
	'Bit		Mask	Contents
	'0		0x1     Bold; 0 = normal; 1 = bold
	'1			0x2		Italic; 0 = off; 1 = on
	'2		0x4		Underlined; 0 = off; 1 = on
	'3		0x8		Struck out; 0 = off; 1 = on
	'8		0x100		Outline; 0 = off; 1 = on
	'9			0x200		Shadow; 0 = off; 1 = on
	'-----------------------------------------------

	Public Enum enumFontUnderlineType
		uNone
		uSingle
		uDouble
		''' <summary>
		''' After the implicit 0 to 2, the values jump to the explicit 33 and 34.
		''' </summary>
		uSingleAccounting = 33
		uDoubleAccounting = 34
	End Enum

	Public Enum enumLineStyle
		xfbtNone
		xfbtThin
		xfbtMedium
		xfbtDashed
		xfbtDotted
		xfbtThick
		xfbtDouble
		xfbtHair
	'-----------Added-------------------
		xfbtMedium_Dashed
		xfbtDashDot
		xfbtMedium_DashDot
		xfbtDashDotDot
		xfbtMedium_DashDotDot
		xfbtSlanted_DashDot
	'-----------------------------------
	End Enum

	''' <summary>
	''' oPortrait equals sPrintPortrait (2) and oLandscape is 0, so either value can be ORed
	''' straight into the setup option flags.
	''' </summary>
	Public Enum enumPaperOrientation
		oPortrait = 2
		oLandscape = 0
	End Enum

	Public Enum enumPaperSize
		psLetter = 1
		psLetterSmall = 2
		psTabloid = 3
		psLedger = 4
		psLegal = 5
		psStatement = 6
		psExecutive = 7
		psA3 = 8
		psA4 = 9
		psA4Small = 10
		psA5 = 11
	End Enum

	''' <summary>
	''' Flag values combined with Or. No member uses 32.
	''' </summary>
	Public Enum enumSetupOptions
		sPrintPagesInRows = 1		   '0 = Print over, then down; 1 = Print down, then over
		sPrintPortrait = 2			   '0 = Landscape; 1 = Portrait
		sSettingsInitialized = 4		   '4 = Settings initialized; report on actual device

		sPrintBlackAndWhite = 8			   '0 = Print with printer's settings;  1 = Print in black and white
		sDraftQuality = 16			   '0 = Print with printer's settings;  1 = Draft quality

		sOrientationNotInitialized = 64
		sUseStartPageNumber = 128		   '0 = Start at page 1;  1 = Start at StartPageNumber

	End Enum

	Public Enum enumType
		xftCell		   '0 	The XF record contains both style
			'     information and cell information (cell formatting).
		xftStyle		   '1  	The XF record contains only style information.
	End Enum

	Public Enum enumUsedAttrib
		xfuDontUseParentNumberFormat = 1	   'A = 1 don't use parent number format
		xfuDontUseParentFont = 2		   'A = 1 don't use parent font
		xfuDontUseParentAlignment = 4		   'A = 1 don't use parent horizontal/vertical alignment
		xfuDontUseParentBorderLines = 8		   'A = 1 don't use parent border lines
		xfuDontUseParentBackgroundStyle = 16	   'A = 1 don't use parent background style/color
		xfuDontUseParentCellProtection = 32	   'A = 1 don't use parent cell protection/hidden
	End Enum

	''' <summary>
	''' Flag values combined with Or, e.g. grid lines, headers and visible give 2 + 4 + 1024 = 1030.
	''' </summary>
	Public Enum enumWindow2Options
		eShowFormulas = 1		   '0x1
		eShowGridLines = 2		   '0x2
		eShowSheetHeader = 4	   '0x4
		eShowZeroValues = 16			'0x10
		eSheetSelected = 512			'0x200
		eSheetVisible = 1024	   '0x400
	End Enum
	'---------------------------------------------------------

	'Horizontal alignment
	'0=general; 1=left; 2=centered; 3=right; 4=filled;
	'5=justified; 6=center across selection
	Public Enum enum_H_Alignment
		''' <summary>
		''' Positional values 0 to 6 match the list in the comment above, so the order must stay.
		''' </summary>
		xfhaGeneral
		xfhaLeft
		xfhaCenter
		xfhaRight
		xfhaFill
		xfhaJustify
		xfhaCenterSelection
	End Enum

	Public Enum enum_V_Alignment
		xfvaTop
		xfvaCenter
		xfvaBottom
		xfvaJustify
	End Enum


End Class
