' Lays out and prints a two-page portrait form about a renewable-energy plant going into
' operation, drawing text, grey input fields, frames, lines and checkboxes through the inherited
' PrintEngine. The constructor stores the plant and operator data and builds one brush, two pens
' and the fonts that every block shares. reset arms one flag per page. Each print call draws the
' next pending page and clears its flag, and hasMorePages reports whether a flag is still set.
' Every block gets its own rectangle and moves downward inside it by shifting a local copy of that
' rectangle with transformRectangleF.
Option Strict On
Option Explicit On
Option Infer Off

Imports Galnelio.Druck.PrintEngine
Imports System.Drawing
Imports System.Drawing.Printing

''' <summary>
''' The page sequence runs on two Boolean flags, not a page counter. Both flags start False, so
''' until reset runs, hasMorePages returns False and print draws nothing.
''' </summary>
Public Class PrintRangeAnmeldungBundesnetzagentur2009
	Inherits PrintRange

#Region " Eigenschaften"
	''' <summary>
	''' Holds the caller's choice from the constructor. reset copies it, combined with
	''' allow_EEGAntrag, into both page flags, so every new print run starts from the same default.
	''' </summary>
	Private m_EEGAntragDruckenVorgabe As Boolean
	''' <summary>
	''' True while page 1 is still to be drawn. reset sets it, and print clears it once
	''' druckeEEG_Seite1 returns True.
	''' </summary>
	Private m_EEGAntragDruckenSeite1 As Boolean
	''' <summary>
	''' True while page 2 is still to be drawn. print only reaches this flag after page 1's flag has
	''' been cleared, so page 2 always follows page 1.
	''' </summary>
	Private m_EEGAntragDruckenSeite2 As Boolean
	
	''' <summary>
	''' Site data for page 1, drawn by StammdatenBlock. A Nothing or empty value leaves its grey
	''' field blank, but the field and its underline are still drawn.
	''' </summary>
	Private m_Bundesland As String			
	Private m_ProjektStrasse,
	m_ProjektPLZ,
	m_ProjektOrt As String
	''' <summary>
	''' Switch for the power value. When it is False, m_PdcNennAllerPVModule_kWp is kept but never
	''' drawn, and Betriebsdatenblock leaves its grey field empty.
	''' </summary>
	Private m_PdcNennAllerPVModuleAnzeigen As Boolean
	Private m_PdcNennAllerPVModule_kWp As Decimal
	
	''' <summary>
	''' Switch for the commissioning date. When it is False the date is neither formatted nor drawn,
	''' and its grey field keeps the minimum width of 34.
	''' </summary>
	Private m_InbetriebnameDatumDrucken As Boolean
	Private m_InbetriebnameDatum As Date
	
	''' <summary>
	''' Drives the only checkbox on page 2 whose tick depends on data. AngabenBlock draws every
	''' other checkbox unticked.
	''' </summary>
	Private m_ErstmaligeMeldung As Boolean		
	''' <summary>
	''' Operator data for page 2, drawn by AnlagenbetreiberBlock. Surname, first name and street are
	''' skipped only when they are Nothing. Postcode and place are skipped when they are Nothing or
	''' empty. Country, phone and email are passed to doPrintText without a check.
	''' </summary>
	Private m_BetreiberVorName As String
	Private m_BetreiberNachName As String
	Private m_BetreiberStrasse As String
	Private m_BetreiberPLZ As String
	Private m_BetreiberOrt As String
	Private m_BetreiberLand As String
	Private m_BetreiberTelefon As String
	Private m_BetreiberEmail As String
	
	''' <summary>
	''' Light grey fill, ARGB 242/242/242, used behind every heading bar and as the background of
	''' every input field.
	''' </summary>
	Private m_brush As Drawing.Brush
	''' <summary>
	''' Built once in initFonts and shared by all blocks. Each font uses the family name from
	''' PrintEngine.String(566), with the size and style that appear in its field name.
	''' </summary>
	Private m_fontArial9Bold As Drawing.Font
	Private m_fontArial10Bold As Drawing.Font
	Private m_fontArial6Regular As Drawing.Font
	Private m_fontArial8Regular As Drawing.Font
	Private m_fontArial9Regular As Drawing.Font
	Private m_fontArial10Regular As Drawing.Font
	Private m_fontArial12Regular As Drawing.Font
	Private m_fontArial13Regular As Drawing.Font
	''' <summary>
	''' Thin solid pen for frames, underlines and signature lines. m_penDotted draws only the inner
	''' box in StammdatenBlock.
	''' </summary>
	Private m_pen As Drawing.Pen
	Private m_penDotted As Drawing.Pen
#End Region
	
#Region " Standardeigenschaften "
	
	''' <summary>
	''' Every drawing and measuring call in this class goes through this accessor to the engine held
	''' by the base class.
	''' </summary>
	Public ReadOnly Property PrintEngine() As PrintEngine
		Get
			Return Me.m_PrintEngine
		End Get
	End Property						
#End Region
	
#Region " Konstruktor "
	''' <summary>
	''' Nimmt die Daten beider Seiten auf. p_EEGAntrag ist die Vorgabe, ob das Formular gedruckt wird.
	''' </summary>
	Public Sub New(ByVal p_EEGAntrag As Boolean, _
	               ByVal p_Bundesland As String, _
	               ByVal p_ProjektStrasse As String, _
	               ByVal p_ProjektPLZ As String, _
	               ByVal p_ProjektOrt As String, _
	               ByVal p_PdcNennAllerPVModule_kWp As Decimal, _
	               ByVal p_PdcNennAllerPVModuleAnzeigen As Boolean, _
	               ByVal p_InbetriebnameDatumDrucken As Boolean, _
	               ByVal p_InbetriebnameDatum As Date, _
	               ByVal p_ErstmaligeMeldung As Boolean, _
	               ByVal p_BetreiberVorName As String, _
	               ByVal p_BetreiberNachName As String, _
	               ByVal p_BetreiberStrasse As String, _
	               ByVal p_BetreiberPLZ As String, _
	               ByVal p_BetreiberOrt As String, _
	               ByVal p_BetreiberLand As String, _
	               ByVal p_BetreiberTelefon As String, _
	               ByVal p_BetreiberEmail As String)
		' initFonts reads Me.PrintEngine, so the base constructor must run before the init calls
		' below.
		MyBase.New()
		' Only the default is stored here. The page flags stay False until reset runs.
		Me.m_EEGAntragDruckenVorgabe = p_EEGAntrag
		
		'initiiere Zeichenobjekte - Farbe, Schrift, Pen
		Me.initBrushes()
		' The drawing objects are created before any data is copied. None of the three init
		' routines depends on the others.
		Me.initPens()
		Me.initFonts()
		
		' Plain copies of the arguments. Nothing is checked or formatted here; formatting happens
		' when each block is drawn.
		Me.m_Bundesland = p_Bundesland
		Me.m_ProjektStrasse = p_ProjektStrasse
		Me.m_ProjektPLZ = p_ProjektPLZ
		Me.m_ProjektOrt = p_ProjektOrt
		Me.m_PdcNennAllerPVModule_kWp = p_PdcNennAllerPVModule_kWp
		Me.m_PdcNennAllerPVModuleAnzeigen = p_PdcNennAllerPVModuleAnzeigen
		Me.m_InbetriebnameDatumDrucken = p_InbetriebnameDatumDrucken
		Me.m_InbetriebnameDatum = p_InbetriebnameDatum
		Me.m_ErstmaligeMeldung = p_ErstmaligeMeldung
		Me.m_BetreiberVorName = p_BetreiberVorName
		Me.m_BetreiberNachName = p_BetreiberNachName
		Me.m_BetreiberStrasse = p_BetreiberStrasse
		Me.m_BetreiberPLZ = p_BetreiberPLZ
		Me.m_BetreiberOrt = p_BetreiberOrt
		Me.m_BetreiberLand = p_BetreiberLand
		Me.m_BetreiberTelefon = p_BetreiberTelefon
		Me.m_BetreiberEmail = p_BetreiberEmail
	End Sub
#End Region
	
#Region " Standardfunktionen "
	''' <summary>
	''' Returns True while either page flag is set. Example: after reset with the default True, both
	''' flags are True. After the first print call only page 2's flag is left, so the result is
	''' still True. After the second call both flags are False and the result is False.
	''' </summary>
	Public Overrides Function hasMorePages() As Boolean
		Dim returnValue As Boolean = False			
		
		returnValue = returnValue Or Me.m_EEGAntragDruckenSeite1 Or m_EEGAntragDruckenSeite2
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Returns False in every case. The two If lines return False explicitly, and when neither flag
	''' is set the function reaches End Function and returns the Boolean default, which is False.
	''' Both pages are therefore portrait.
	''' </summary>
	Public Overrides Function Landscape() As Boolean
		If (m_EEGAntragDruckenSeite1) Then Return False
		If (m_EEGAntragDruckenSeite2) Then Return False
	End Function
	
	''' <summary>
	''' Margins in millimetres, following the parameter names: 20 left and right, 10 top and bottom.
	''' Page 1 places its blocks at fixed coordinates such as Left 23, not at positions derived from
	''' these margins.
	''' </summary>
	Public Overrides Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
		' Portrait			
		r_borderLeft_mm = 20
		r_borderTop_mm = 10
		r_borderRight_mm = 20
		r_borderBottom_mm = 10						
	End Sub
	
	
	''' <summary>
	''' Draws at most one page per call, page 1 before page 2. Returns True when a page was drawn
	''' and False only when neither flag is set. A flag is cleared only when its drawing routine
	''' returns True. Both routines always return True, so each page is drawn exactly once per
	''' reset.
	''' </summary>
	Public Overrides Function print() As Boolean
		If (Me.m_EEGAntragDruckenSeite1) Then
			If (druckeEEG_Seite1(Me.PrintEngine.PrintingArea, Me.m_Bundesland, Me.m_ProjektStrasse, Me.m_ProjektPLZ, Me.m_ProjektOrt, _
			                     Me.m_PdcNennAllerPVModule_kWp, Me.m_PdcNennAllerPVModuleAnzeigen, Me.m_InbetriebnameDatumDrucken, Me.m_InbetriebnameDatum)) Then
				Me.m_EEGAntragDruckenSeite1 = False
			End If
			
		ElseIf (Me.m_EEGAntragDruckenSeite2) Then		      	
			If (druckeEEG_Seite2(Me.PrintEngine.PrintingArea, Me.m_ErstmaligeMeldung, _
			                     Me.m_BetreiberVorName, Me.m_BetreiberNachName, Me.m_BetreiberStrasse, Me.m_BetreiberPLZ, Me.m_BetreiberOrt, Me.m_BetreiberLand, Me.m_BetreiberTelefon, Me.m_BetreiberEmail)) Then
				Me.m_EEGAntragDruckenSeite2 = False
			End If
		Else
			' Reached once both pages are done, or when reset left both flags False.
			Return False
		End If
		
		Return True					
	End Function
	
	''' <summary>
	''' Re-arms both pages from the stored default, so the same instance can print again. If the
	''' default is False, both flags end up False and print returns False on its first call.
	''' </summary>
	Public Overrides Sub reset()
		' allow_EEGAntrag always returns True, so both flags simply follow
		' m_EEGAntragDruckenVorgabe.
		Me.m_EEGAntragDruckenSeite1 = (Me.m_EEGAntragDruckenVorgabe AndAlso Me.allow_EEGAntrag)
		Me.m_EEGAntragDruckenSeite2 = (Me.m_EEGAntragDruckenVorgabe AndAlso Me.allow_EEGAntrag)
	End Sub
	
	''' <summary>
	''' Appends the engine's text 700 to the base class's bottom-left information. Trim removes
	''' spaces around the joined result.
	''' </summary>
	Public Overrides Function getInformationOnTheLeftBottom() As String
		Return Trim(MyBase.getInformationOnTheLeftBottom & Me.PrintEngine.String(700))
	End Function
	
#End Region			
	
#Region " Funktionen zum Drucken "	
	''' <summary>
	''' Always True, so it never blocks the default in reset.
	''' </summary>
	Private Function allow_EEGAntrag() As Boolean
		Return True			
	End Function
	
	Private Sub initBrushes()
		' One shared fill object, used both for heading bars and for input-field backgrounds.
		m_brush = New SolidBrush(System.Drawing.Color.FromArgb(242, 242, 242))			
	End Sub
	
	''' <summary>
	''' All eight fonts use the same family from the engine's text 566 and differ only in size and
	''' style.
	''' </summary>
	Private Sub initFonts()
		m_fontArial9Bold = New Font(Me.PrintEngine.String(566), 9, FontStyle.Bold)
		m_fontArial10Bold = New Font(Me.PrintEngine.String(566), 10, FontStyle.Bold)
		m_fontArial6Regular = New Font(Me.PrintEngine.String(566), 6, FontStyle.Regular)
		m_fontArial8Regular = New Font(Me.PrintEngine.String(566), 8, FontStyle.Regular)
		m_fontArial9Regular = New Font(Me.PrintEngine.String(566), 9, FontStyle.Regular)
		m_fontArial10Regular = New Font(Me.PrintEngine.String(566), 10, FontStyle.Regular)	    
		m_fontArial12Regular = New Font(Me.PrintEngine.String(566), 12, FontStyle.Regular)
		m_fontArial13Regular = New Font(Me.PrintEngine.String(566), 13, FontStyle.Regular)
	End Sub
	
	Private Sub initPens()						
		' Solid pen of width 0.2, interpreted in the graphics unit the engine draws with.
		m_pen = New Pen(Color.Black, 0.2F)			
		
		' Dotted pen, slightly wider than m_pen. DashOffset shifts where the dot pattern starts
		' along each edge.
		m_penDotted = New Pen(Color.Black, 0.25F)
		m_penDotted.DashStyle = Drawing2D.DashStyle.Dot
		m_penDotted.DashOffset = 4
	End Sub

	''' <summary>
	''' Draws page 1 at fixed positions: the sender lines on the left, the shaded recipient box on
	''' the right, the fax and email rows, the letter text, then the site and operating data blocks.
	''' The last four blocks take their width from the printing area, but their tops (95, 122, 160,
	''' 209) are fixed. Always returns True, which lets print clear the page-1 flag.
	''' </summary>
	Private Function druckeEEG_Seite1(ByVal p_printingArea As RectangleF, _
	                                  ByVal p_Bundesland As String, _
	                                  ByVal p_ProjektInfoStrasse As String, _
	                                  ByVal p_ProjektInfoPLZ As String, _
	                                  ByVal p_ProjektInfoOrt As String, _
	                                  ByVal p_PdcNennAllerPVModule_kWp As Decimal, _
	                                  ByVal p_PdvNennAllerPVModuleAnzeigen As Boolean, _
	                                  ByVal p_InbetriebnameDatumDrucken As Boolean, _
	                                  ByVal p_InbetriebnameDatum As Date) As Boolean		   			
		' The heights passed to the blocks do not limit them; each block draws as far as its own
		' offsets take it.
		Me.Anschrift(New RectangleF(23, 49, 40, 30))
		Me.AnschriftRechterBlock(New RectangleF(112, 21, 85, 61))
		Me.FaxUndEmail(New RectangleF(23, 95, p_printingArea.Width, p_printingArea.Height))			
		Me.InhaltDesBriefes(New RectangleF(23, 122, p_printingArea.Width, 35))						
		Me.StammdatenBlock(New RectangleF(23, 160, p_printingArea.Width, 45), _
		                   p_Bundesland, p_ProjektInfoStrasse, p_ProjektInfoPLZ, p_ProjektInfoOrt)
		Me.Betriebsdatenblock(New RectangleF(23, 209, p_printingArea.Width, 45), _
		                      p_PdcNennAllerPVModule_kWp, p_PdvNennAllerPVModuleAnzeigen, _
		                      p_InbetriebnameDatumDrucken, p_InbetriebnameDatum)
		
		Return True
	End Function
	
	''' <summary>
	''' Draws page 2. The notice box starts at the top of the printing area, and the operator,
	''' service-note and signature blocks start at fixed tops 85, 180 and 235. Always returns True,
	''' which lets print clear the page-2 flag.
	''' </summary>
	Private Function druckeEEG_Seite2(ByVal p_printingArea As RectangleF, _
	                                  ByVal p_ErstmaligeMeldung As Boolean, _
	                                  ByVal p_AktuellerKundeVorName As String, _
	                                  ByVal p_AktuellerKundeNachName As String, _
	                                  ByVal p_AktuellerKundeStrasse As String, _
	                                  ByVal p_AktuellerKundePLZ As String, _
	                                  ByVal p_AktuellerKundeOrt As String, _
	                                  ByVal p_AktuellerKundeLand As String, _
	                                  ByVal p_AktuellerKundeTelefon As String, _
	                                  ByVal p_AktuellerKundeEmail As String) As Boolean		  
		' The box is 70 high, but later blocks do not read how far it drew. Changing its content
		' does not move the block placed at 85.
		Me.AngabenBlock(New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, 70), p_ErstmaligeMeldung)
		
		Me.AnlagenbetreiberBlock(New RectangleF(p_printingArea.Left, 85, p_printingArea.Width, 90), _
		                         p_AktuellerKundeVorName, p_AktuellerKundeNachName, _
		                         p_AktuellerKundeStrasse, p_AktuellerKundePLZ, p_AktuellerKundeOrt, p_AktuellerKundeLand, _
		                         p_AktuellerKundeTelefon, p_AktuellerKundeEmail)	    
		
		Me.HinweisServiceBlock(New RectangleF(p_printingArea.Left, 180, p_printingArea.Width, 40))
		
		Me.UnterschriftenBlock(New RectangleF(p_printingArea.Left, 235, p_printingArea.Width, 45))
		
		Return True
	End Function
	
	
	''' <summary>
	''' Prints five fixed sender lines in bold. The spacing is the height measured for one sample
	''' line, and the gap after the first line is twice that height. Example: with a measured height
	''' of 4.5 and a top of 49, the lines start at 49, 58, 62.5, 67 and 71.5. Returns that height,
	''' the only non-zero result among the blocks; druckeEEG_Seite1 ignores it.
	''' </summary>
	Private Function Anschrift(ByVal p_printingArea As RectangleF) As Decimal
		Dim returnValue As Decimal = 0			
		Dim m_sz As SizeF
		
		m_sz = Me.PrintEngine.MeasureString("Musterstraße 1", Me.m_fontArial10Bold)
		returnValue = CDec(m_sz.Height)
		Me.PrintEngine.doPrintText("Sonnenwerk Muster", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		' The double shift leaves one empty line between the first and second line.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(2 * returnValue))
		Me.PrintEngine.doPrintText("Gesellschaft für erneuerbare Energien mbH", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)		
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(returnValue))
		Me.PrintEngine.doPrintText("Sonnenwerk Muster GmbH", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(returnValue))
		Me.PrintEngine.doPrintText("Beispielfeld", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(returnValue))
		Me.PrintEngine.doPrintText("12345 Musterstadt", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		' p_printingArea is a ByVal copy, so this last shift has no effect outside the function.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(returnValue))
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Fills the whole 85 by 61 box grey, then prints two 12-point lines on it. The line height
	''' comes from measuring the engine's text 886. Returns 0.
	''' </summary>
	Private Function AnschriftRechterBlock(ByVal p_printingArea As RectangleF) As Decimal
		Dim returnValue As Decimal = 0
		Dim m_Hoehe As Decimal
		Dim m_sz As SizeF
		
		' The fill must come before the text, otherwise the grey would cover the text.
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height)			
		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(886), Me.m_fontArial12Regular)
		m_Hoehe = CDec(m_sz.Height)
		Me.PrintEngine.doPrintText("Empfängeradresse", Me.m_fontArial12Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		' The extra 13 is applied inside this rectangle only. The following shift therefore adds
		' m_Hoehe + 13 so the area ends below the second line.
		Me.PrintEngine.doPrintText("EEG-Inbetriebnahmemeldung", Me.m_fontArial12Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top + 13, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe + 13))
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Prints two rows with a second column 37.5 to the right, plus a small 6-point label between
	''' them. A last line follows 10 lower. All row heights use the 12-point height measured from
	''' text 886. Returns 0.
	''' </summary>
	Private Function FaxUndEmail(ByVal p_printingArea As RectangleF) As Decimal
		Dim returnValue As Decimal = 0
		Dim m_Hoehe As Decimal
		Dim m_sz As SizeF

		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(886), Me.m_fontArial12Regular)
		m_Hoehe = CDec(m_sz.Height)
		Me.PrintEngine.doPrintText("Fax: +49 0000 - 000 00 00", Me.m_fontArial12Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		' The fixed 37.5 offset sets the second column; each entry in that column uses the same
		' offset.
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(1084), Me.m_fontArial12Regular, New RectangleF(CSng(p_printingArea.Left + 37.5), p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		' The label is in 6 point but is given the 12-point row height, so LeftTop alignment
		' places it at the top of that taller row.
		Me.PrintEngine.doPrintText("E-Mail: ", Me.m_fontArial6Regular, New RectangleF(CSng(p_printingArea.Left + 37.5), p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.MeasureString(Me.PrintEngine.String(1296), Me.m_fontArial6Regular)
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(1304), Me.m_fontArial12Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		Me.PrintEngine.doPrintText("E-Mail: info@beispiel.example", Me.m_fontArial12Regular, New RectangleF(CSng(p_printingArea.Left + 37.5), p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		' This shift is a fixed 10, not a line height, so the gap does not change with the font
		' size.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 10)
		' The last line uses 13 point but keeps the 12-point row height, with bottom alignment.
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(1398), Me.m_fontArial13Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Prints the letter text in 9 point, one measured line height apart. Double spacing follows
	''' the second and fourth lines. Each visible line is its own call in a rectangle one line high,
	''' so line breaks come from how the literal texts are split. Returns 0.
	''' </summary>
	Private Function InhaltDesBriefes(ByVal p_printingArea As RectangleF) As Decimal
		Dim returnValue As Decimal = 0
		Dim m_Hoehe As Decimal
		Dim m_sz As SizeF			
		Dim m_Breite As Decimal
		
		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(886), Me.m_fontArial9Regular)
		m_Hoehe = CDec(m_sz.Height)
		
		' Bottom alignment in a one-line rectangle puts each line's baseline area at the bottom of
		' that line's slot.
		Me.PrintEngine.doPrintText("Vollständige Inbetriebnahmemeldung einer Anlage zur Erzeugung von Strom aus erneuerbaren", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText("Energiequellen nach dem Erneuerbare-Energien-Gesetz", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		' The double shift leaves a blank line before the next paragraph.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(2 * m_Hoehe))
		
		Me.PrintEngine.doPrintText("Angaben zur Herstellung einer Einspeisung sowie zur Netzanschlusskapazität (Ausgabe 2009)", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(2154), Me.m_fontArial9Regular)
		m_Breite = CDec(m_sz.Width)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(2374), Me.m_fontArial10Regular)
		m_Breite = CDec(m_sz.Width)
		Me.PrintEngine.doPrintText("Angaben gemäß EnWG", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		' The double shift separates the heading line from the two lines that follow it.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(2 * m_Hoehe))
		
		Me.PrintEngine.doPrintText("EEG-Inbetriebnahmemeldung/ Nachweise an Netzbetreiber zur Abrechnung einer EEG-Anlage (Ausgabe 2009)", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText("EEG-Vergütungsanspruch. Die oben genannte Erzeugungsanlage wird bzw. ist in Betrieb genommen worden.", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Draws a grey heading bar as wide as the area and as tall as the heading text. Below it come
	''' a thin frame, a dotted inner box of 162 by 32 inset by 4, and a caption that sits on the
	''' dotted top edge. Then three rows follow, each 8 apart: a label, a grey field, an optional
	''' value and an underline at +14. Returns the uninitialised Decimal, which is 0.
	''' </summary>
	Private Function StammdatenBlock(ByVal p_printingArea As RectangleF, _
	                                 ByVal p_Bundesland As String, _
	                                 ByVal p_ProjektInfoStrasse As String, _
	                                 ByVal p_ProjektInfoPLZ As String, _
	                                 ByVal p_ProjektInfoOrt As String) As Decimal
		Dim m_Hoehe As Decimal
		Dim m_sizeHeader As SizeF
		Dim returnValue As Decimal				
		Dim m_Breite As Decimal
		Dim m_sz As SizeF					
		
		m_sizeHeader = Me.PrintEngine.MeasureString(Me.PrintEngine.String(2960), Me.m_fontArial10Bold)
		m_Hoehe = CDec(m_sizeHeader.Height)
		m_Breite = CDec(m_sizeHeader.Width)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe))
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(2960), Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, CSng(m_Breite), CSng(m_Hoehe)), Alignment.LeftTop)
		' The +1 leaves a small gap between the grey bar and the framed area.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe + 1))
		
		Me.PrintEngine.doPrintRectangle(Brushes.Transparent, Me.m_pen, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height)
		' Fixed 162 by 32, so the dotted box does not grow with the printing-area width.
		Me.PrintEngine.doPrintRectangle(Brushes.Transparent, Me.m_penDotted, p_printingArea.Left + 4, p_printingArea.Top + 4, 162, 32)
		
		m_sz = Me.PrintEngine.MeasureString("Anlagendaten des Netzbetreibers (nur für den Netzbetreiber auszufüllen)", Me.m_fontArial9Bold)
		m_Hoehe = CDec(m_sz.Height)
		m_sz = Me.PrintEngine.MeasureString("Anlagendaten des Netzbetreibers (nur für den Netzbetreiber auszufüllen)", Me.m_fontArial9Bold)
		m_Breite = CDec(m_sz.Width)
		' The white patch, sized to the measured caption, blanks out the dotted line where the
		' caption crosses it. It must be drawn after the dotted rectangle and before the caption
		' text.
		Me.PrintEngine.doPrintRectangle(Brushes.White, p_printingArea.Left + 6.8F, p_printingArea.Top + 2, CSng(m_Breite), CSng(m_Hoehe))
		Me.PrintEngine.doPrintText("Anlagendaten des Netzbetreibers (nur für den Netzbetreiber auszufüllen)", Me.m_fontArial9Bold, _
		                           New RectangleF(CSng(p_printingArea.Left + 6.8), p_printingArea.Top + 2, CSng(m_Breite), CSng(m_Hoehe)), Alignment.LeftTop)
		
		Me.PrintEngine.doPrintText("Straße, ggfs. Nummer", Me.m_fontArial8Regular, New RectangleF(CSng(p_printingArea.Left + 4.8), p_printingArea.Top + 8, 40, 6), Alignment.LeftTop)
		' The field starts at Left+46 and is Width-53.8 wide. Example: with Left 23 and Width 170
		' it spans 69 to 185.2, which is exactly where the underline drawn below ends
		' (Width+Left-7.8).
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 3 + 43, p_printingArea.Top + 8, p_printingArea.Width - 4.8F - 43 - 6, 6)
		' An empty or Nothing street leaves the grey field blank.
		If (Not String.IsNullOrEmpty(p_ProjektInfoStrasse)) Then
			Me.PrintEngine.doPrintText(p_ProjektInfoStrasse, Me.m_fontArial8Regular, _
			                           New RectangleF(p_printingArea.Left + 3 + 43, p_printingArea.Top + 8, p_printingArea.Width - 4.8F - 43 - 6, 6), _
			                           Alignment.LeftMiddle)
		End If
		' The underline sits at +14, the bottom edge of the 6-high field that starts at +8.
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left + 3 + 43, p_printingArea.Top + 14, p_printingArea.Width + p_printingArea.Left - 7.8F, p_printingArea.Top + 14)
		' The next row's field starts at +16 relative to this row, 2 below this row's underline.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		' The label rectangle is only 20 wide and the PLZ field starts at Left+25, so longer label
		' text has no room of its own.
		Me.PrintEngine.doPrintText("Postleitzahl (nicht bei Offshoreanlagen)", Me.m_fontArial8Regular, New RectangleF(CSng(p_printingArea.Left + 4.8), p_printingArea.Top + 8, 20, 6), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 25, p_printingArea.Top + 8, 20, 6)
		If (Not String.IsNullOrEmpty(p_ProjektInfoPLZ)) Then
			Me.PrintEngine.doPrintText(p_ProjektInfoPLZ, Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 25, p_printingArea.Top + 8, 20, 6), Alignment.LeftMiddle)
		End If
		' The underline spans the 20-wide postcode field exactly, from Left+25 to Left+45.
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left + 25, p_printingArea.Top + 14, p_printingArea.Left + 45, p_printingArea.Top + 14)
		
		Me.PrintEngine.doPrintText("Ort", Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 47, p_printingArea.Top + 9, p_printingArea.Width, 6), Alignment.LeftTop)
		' The place field starts at Left+80 and is Width-87.8 wide. Its right edge is
		' Left+Width-7.8, for example 23+170-7.8 = 185.2, matching the street field above.
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 80, p_printingArea.Top + 8, p_printingArea.Width - 82 - 5.8F, 6)
		If (Not String.IsNullOrEmpty(p_ProjektInfoOrt)) Then
			Me.PrintEngine.doPrintText(p_ProjektInfoOrt, Me.m_fontArial8Regular, _
			                           New RectangleF(p_printingArea.Left + 80, p_printingArea.Top + 8, p_printingArea.Width - 82 - 5.8F, 6), _
			                           Alignment.LeftMiddle)
		End If
		' The end x reduces to Width+Left-7.8. The added and subtracted Left+82 terms cancel, so
		' with Left 23 and Width 170 it is 185.2.
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left + 80, p_printingArea.Top + 14, _
		                           p_printingArea.Left + 82 + p_printingArea.Width + p_printingArea.Left - (p_printingArea.Left + 82) - 7.8F, _
		                           p_printingArea.Top + 14)																								
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintText("Bundesland (nur für Meldungen von Anlagen mit einer installierten Leistung von weniger als 100 kW)", _
		                           Me.m_fontArial8Regular, _
		                           New RectangleF(CSng(p_printingArea.Left + 4.8), p_printingArea.Top + 8, p_printingArea.Width, 6), _
		                           Alignment.LeftMiddle)
		' The width Width-(9.8+Left) puts the field's right edge at Width+15.2 whatever Left is.
		' The underline ends at Width+Left-7.8. The two only meet when Left is 23, the value
		' druckeEEG_Seite1 passes; changing Left moves them apart.
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 25, p_printingArea.Top + 8, p_printingArea.Width - (9.8F + p_printingArea.Left), 6)
		If (Not String.IsNullOrEmpty(p_Bundesland)) Then
			Me.PrintEngine.doPrintText(p_Bundesland, Me.m_fontArial8Regular, _
			                           New RectangleF(p_printingArea.Left + 25, p_printingArea.Top + 8, p_printingArea.Width - (9.8F + p_printingArea.Left), 6), _
			                           Alignment.LeftMiddle)
		End If
		' Same end-point expression as the place row, so it also reduces to Width+Left-7.8.
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left + 25, p_printingArea.Top + 14, _
		                           p_printingArea.Left + 82 + p_printingArea.Width + p_printingArea.Left - (p_printingArea.Left + 82) - 7.8F, _
		                           p_printingArea.Top + 14)
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Prints nine 9-point lines, one measured line height apart: four fixed sentences, then five
	''' texts taken from the engine. Returns 0.
	''' </summary>
	Private Function HinweisServiceBlock(ByVal p_printingArea As RectangleF) As Decimal
		Dim returnValue As Decimal = 0
		Dim m_Hoehe As Decimal
		Dim m_sz As SizeF			
		
		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(886), Me.m_fontArial9Regular)
		m_Hoehe = CDec(m_sz.Height)
		
		' The trailing spaces in the literal have no effect on the line break, which comes only
		' from splitting the sentence across calls.
		Me.PrintEngine.doPrintText("Damit Ihre EEG-Inbetriebnahmemeldung schneller bearbeitet werden kann, empfehlen wir Ihnen, sofern ", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))			

		Me.PrintEngine.doPrintText("möglich, Ihre Meldungsdaten über den Marktdatenstandard XML zu übermitteln. Die Regeln liegen als ", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))			
		
		Me.PrintEngine.doPrintText("verbindliche Konventionen allen Markteilnehmern zur Verfügung.", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText("Nachfolgend Informationen dazu:", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		' The engine texts 4030 to 4668 each fill one line. A text longer than the width is not
		' split into further lines here.
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(4030), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(4206), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(4396), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(4448), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(4668), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe)), Alignment.LeftBottom)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Draws the operating-data block on page 1: a grey heading bar, a frame, the power field, an
	''' 8-point explanatory line, the unit-count label and the date field. Returns 0.
	''' </summary>
	Private Function Betriebsdatenblock(ByVal p_printingArea As RectangleF, _
	                                    ByVal p_PdcNennAllerPVModule_kWp As Decimal, _
	                                    ByVal p_PdcNennAllerPVModuleAnzeigen As Boolean, _
	                                    ByVal p_InbetriebnameDatumDrucken As Boolean, _
	                                    ByVal p_InbetriebnameDatum As Date) As Decimal			
		Dim returnValue As Decimal = 0
		Dim m_Hoehe As Decimal
		Dim rect As Rectangle
		Dim m_string As String
		Dim m_SpaceLeft As Decimal
		Dim m_sz As SizeF
		
		m_sz = Me.PrintEngine.MeasureString("Betriebsdaten der EEG-Anlage", Me.m_fontArial10Bold)
		m_Hoehe = CDec(m_sz.Height)
		m_sz = Me.PrintEngine.MeasureString("Betriebsdaten der EEG-Anlage", Me.m_fontArial10Bold)
		m_SpaceLeft = CDec(m_sz.Width)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe))    					
		Me.PrintEngine.doPrintText("Betriebsdaten der EEG-Anlage", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		' Shifting by m_Hoehe-4 and then offsetting the frame by m_Hoehe+1 puts the frame's top at
		' Top+2*m_Hoehe-3. Example: with m_Hoehe 5 the frame starts 7 below the block top.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe - 4))
		Me.PrintEngine.doPrintRectangle(Brushes.Transparent, Me.m_pen, p_printingArea.Left, p_printingArea.Top + CSng(m_Hoehe) + 1, p_printingArea.Width, p_printingArea.Height)
		
		m_sz = Me.PrintEngine.MeasureString("Installierte Leistung", Me.m_fontArial10Regular)
		' m_SpaceLeft now holds the label width. The value field starts 7 past it and ends 3
		' before the area's right edge, because its width is Width-(m_SpaceLeft+10).
		m_SpaceLeft = CDec(m_sz.Width)
		Me.PrintEngine.doPrintText("Installierte Leistung", Me.m_fontArial10Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 9, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + CSng(m_SpaceLeft) + 7, p_printingArea.Top + 9, p_printingArea.Width - CSng(m_SpaceLeft + 10), 7)
		If (p_PdcNennAllerPVModuleAnzeigen) Then
			' CStr on a Decimal formats with the current culture. Example: 9.5 prints as "9,5"
			' under a German culture and "9.5" under an English one.
			Me.PrintEngine.doPrintText(CStr(p_PdcNennAllerPVModule_kWp), Me.m_fontArial10Regular, New RectangleF(p_printingArea.Left + CSng(m_SpaceLeft) + 7, p_printingArea.Top + 9, p_printingArea.Width - CSng(m_SpaceLeft + 10), 7), Alignment.LeftMiddle)
		End If			
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		m_sz = Me.PrintEngine.MeasureString(Me.PrintEngine.String(4946), Me.m_fontArial8Regular)
		' m_Hoehe is reassigned to the 8-point height here. The shift below and the label after it
		' use that smaller height.
		m_Hoehe = CDec(m_sz.Height)
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(4946), Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 9, p_printingArea.Width - 5, CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, CSng(m_Hoehe))
		' The label width reuses m_SpaceLeft, which still holds the measured width of
		' "Installierte Leistung" in 10 point.
		Me.PrintEngine.doPrintText("Anzahl der Erzeugungseinheiten", Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 9, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		m_sz = Me.PrintEngine.MeasureString("Datum der Inbetriebnahme: ", Me.m_fontArial10Bold)
		' The width is measured in the bold font but the label is drawn in the regular font. The
		' measured width also sets where the date field starts.
		m_SpaceLeft = CDec(m_sz.Width)
		Me.PrintEngine.doPrintText("Datum der Inbetriebnahme: ", Me.m_fontArial10Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 9, CSng(m_SpaceLeft), 6), Alignment.LeftBottom)			
		
		' The string stays empty unless the date is to be printed, so the measurement below still
		' yields a width.
		m_string = String.Empty
		If (p_InbetriebnameDatumDrucken) Then
			' The format string comes from engine text 5348, so the date layout is set outside
			' this class.
			m_string = p_InbetriebnameDatum.ToString(Me.PrintEngine.String(5348))
		End If
		m_sz = Me.PrintEngine.MeasureString(m_string, Me.m_fontArial10Regular)
		' An integer Rectangle, so CInt rounds the position and width. The width is at least 34,
		' otherwise the text width plus 2. Example: a text width of 20.3 gives 34, and a width of
		' 40.6 gives 42.6, which rounds to 43.
		rect = New Rectangle(CInt(p_printingArea.Left + CSng(m_SpaceLeft) + 7), CInt(p_printingArea.Top + 9), CInt(Math.Max(34, 2 + m_sz.Width)), 7)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, rect)
		If (p_InbetriebnameDatumDrucken) Then
			' CenterMiddle centres the date inside the field. When the field is wider than the
			' text, as with the 34 minimum, the text sits in its middle.
			Me.PrintEngine.doPrintText(m_string, Me.m_fontArial10Regular, rect, Alignment.CenterMiddle)
		End If	
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Draws the notice-type box on page 2: a heading line and three checkboxes. Only the
	''' "erstmalige Meldung" checkbox follows p_erstmaligeMeldung; the other two are always
	''' printed unticked.
	''' </summary>
	Private Function AngabenBlock(ByVal p_printingArea As RectangleF, p_erstmaligeMeldung As Boolean) As Decimal
		Dim returnValue As Decimal
		Dim m_SpaceLeft As Decimal
		Dim m_sz As SizeF
		
		' The frame covers the whole 70-high area passed in, whatever height the rows below use.
		Me.PrintEngine.doPrintRectangle(Brushes.Transparent, Me.m_pen, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height)
		Me.PrintEngine.doPrintText("Der Anlagenbetreiber hat bereits die Erstmeldung für diese Anlage vorgenommen", Me.m_fontArial10Regular, New RectangleF(p_printingArea.Left + 6, p_printingArea.Top + 4, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)			
		' The rule at +12 separates the heading from the checkbox rows. The shift of 14 starts the
		' first row 2 below it.
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left, p_printingArea.Top + 12, p_printingArea.Width + p_printingArea.Left, p_printingArea.Top + 12)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 14)			
		
		' The trailing arguments repeat doPrintCheckBox's own defaults: pen width 0.6, a 4 by 4
		' box and a gap of 6.
		Me.doPrintCheckBox(False, New RectangleF(p_printingArea.Left + 6, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), "nachfolgende EEG-Inbetriebnahmemeldung", Me.m_fontArial9Regular, Brushes.Black, Alignment.LeftTop, 0.6F, 4, 4, 6)									
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left + 6, p_printingArea.Top + 8, p_printingArea.Width + p_printingArea.Left - 6, p_printingArea.Top + 8)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 12)			
		
		' The tick comes from p_erstmaligeMeldung. doPrintCheckBox draws two diagonals only when
		' it is True.
		Me.doPrintCheckBox(p_erstmaligeMeldung, New RectangleF(p_printingArea.Left + 6, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), "erstmalige Meldung", Me.m_fontArial9Regular, Brushes.Black, Alignment.LeftTop, 0.6F, 4, 4, 6)				
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 9)			
		
		' Measured in bold but drawn in regular. The bold width places the following 12-point text
		' after it.
		m_sz = Me.PrintEngine.MeasureString("Anmeldung Anlagenbetreiber", Me.m_fontArial10Bold)
		m_SpaceLeft = CDec(m_sz.Width)			
		Me.PrintEngine.doPrintText("Anmeldung Anlagenbetreiber", Me.m_fontArial10Regular, New RectangleF(p_printingArea.Left + 16, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)			
		Me.PrintEngine.doPrintText("erstmalige Meldung", Me.m_fontArial12Regular, New RectangleF(p_printingArea.Left + 16 + CSng(m_SpaceLeft), p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)						
		
		' The offset for "letzte Meldung vom" comes from the measured width of a different heading
		' string, plus 16 and 7.5.
		m_sz = Me.PrintEngine.MeasureString("Angaben des Anlagenbetreibers", Me.m_fontArial10Bold)
		m_SpaceLeft = CDec(m_sz.Width)			
		Me.PrintEngine.doPrintText("letzte Meldung vom    ", Me.m_fontArial9Regular, New RectangleF(CSng(p_printingArea.Left + 16 + CSng(m_SpaceLeft) + 7.5), p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left + 6, p_printingArea.Top + 8, p_printingArea.Width + p_printingArea.Left - 6, p_printingArea.Top + 8)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 12)			
		
		Me.doPrintCheckBox(False, New RectangleF(p_printingArea.Left + 6, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), "nachträgliche Meldung bzw. Korrektur einer bereits abgegebenen Meldung", Me.m_fontArial9Regular, Brushes.Black, Alignment.LeftTop, 0.6F, 4, 4, 6)			
		' The small shifts of 4 and then 3.2 pack the next two text lines close under the last
		' checkbox.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 4)
		
		Me.PrintEngine.doPrintText("Anmeldung System", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 16, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 3.2F)			
		
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(6462), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 16, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 9)			
		
		' Repeats the earlier label pair at the current position with the same measured offset.
		m_sz = Me.PrintEngine.MeasureString("Anmeldung Anlagenbetreiber", Me.m_fontArial10Bold)
		m_SpaceLeft = CDec(m_sz.Width)			
		Me.PrintEngine.doPrintText("Anmeldung Anlagenbetreiber", Me.m_fontArial10Regular, New RectangleF(p_printingArea.Left + 16, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)			
		Me.PrintEngine.doPrintText("erstmalige Meldung", Me.m_fontArial12Regular, New RectangleF(p_printingArea.Left + 16 + CSng(m_SpaceLeft), p_printingArea.Top, p_printingArea.Width, p_printingArea.Height), Alignment.LeftTop)						
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Draws the grey heading bar, then a frame with labelled rows. Labels sit at +5 and fields
	''' mostly at +61 with width 101. Rows are usually 8 apart; the name row adds a 5-step for a
	''' small caption, and the country row uses 12. The surname goes into the "Name" field and the
	''' first name into "Vorname". The company field is never filled from the stored data. Returns
	''' 0.
	''' </summary>
	Private Function AnlagenbetreiberBlock(ByVal p_printingArea As RectangleF, _
	                                          ByVal p_AktuellerKundeVorName As String, _
	                                          ByVal p_AktuellerKundeNachName As String, _
	                                          ByVal p_AktuellerKundeStrasse As String, _
	                                          ByVal p_AktuellerKundePLZ As String, _
	                                          ByVal p_AktuellerKundeOrt As String, _
	                                          ByVal p_AktuellerKundeLand As String, _
	                                          ByVal p_AktuellerKundeTelefon As String, _
	                                          ByVal p_AktuellerKundeEmail As String) As Decimal
		Dim returnValue As Decimal = 0
		Dim m_Hoehe As Decimal
		Dim m_SpaceLeft As Decimal		  
		Dim m_sz As SizeF
		
		m_sz = Me.PrintEngine.MeasureString("Angaben des Betreibers der EEG-Anlage", Me.m_fontArial10Bold)
		m_Hoehe = CDec(m_sz.Height)
		m_sz = Me.PrintEngine.MeasureString("Angaben des Betreibers der EEG-Anlage", Me.m_fontArial10Bold)
		' This width also serves as the label rectangle width for every row of the block.
		m_SpaceLeft = CDec(m_sz.Width)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, CSng(m_Hoehe))
		Me.PrintEngine.doPrintText("Angaben des Betreibers der EEG-Anlage", Me.m_fontArial10Bold, New RectangleF(p_printingArea.Left, p_printingArea.Top, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintRectangle(Brushes.Transparent, Me.m_pen, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, p_printingArea.Height)
		Me.PrintEngine.doPrintText("Name", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		' The name field is 11 high, taller than the 7-high fields below, to leave room for the
		' small caption.
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 11)
		If p_AktuellerKundeNachName IsNot Nothing Then
			Me.PrintEngine.doPrintText(p_AktuellerKundeNachName, Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 11), Alignment.LeftMiddle)
		End If
		' The 5-step puts the 6-point caption under the "Name" label inside the taller field's
		' height.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 5)
		Me.PrintEngine.doPrintText("Name, Vorname, ggf. Titel", Me.m_fontArial6Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintText("Vorname", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		If p_AktuellerKundeVorName IsNot Nothing Then
			Me.PrintEngine.doPrintText(p_AktuellerKundeVorName, Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7), Alignment.LeftMiddle)
		End If
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintText("ggf. Unternehmen", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		Me.PrintEngine.doPrintText("", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7), Alignment.LeftMiddle)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintText("Straße, ggfs. Nummer", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 4, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		If p_AktuellerKundeStrasse IsNot Nothing Then
			Me.PrintEngine.doPrintText(p_AktuellerKundeStrasse, Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7), Alignment.LeftMiddle)
		End If
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		Me.PrintEngine.doPrintText("Postleitzahl (nicht bei Offshoreanlagen)", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		' The postcode field starts at Left+19 and is 25 wide, inside the span of the label drawn
		' just before it.
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 19, p_printingArea.Top + 5, 25, 6)
		If Not String.IsNullOrEmpty(p_AktuellerKundePLZ) Then
			Me.PrintEngine.doPrintText(p_AktuellerKundePLZ, Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 19, p_printingArea.Top + 5, 25, 6), Alignment.LeftMiddle)
		End If
		Me.PrintEngine.doPrintText("Ort", Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 53, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		If Not String.IsNullOrEmpty(p_AktuellerKundeOrt) Then
			' The place text uses a rectangle as wide as m_SpaceLeft, not the 101 width of the
			' grey field drawn for it.
			Me.PrintEngine.doPrintText(p_AktuellerKundeOrt, Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 5, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftMiddle)
		End If
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(6914), Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		' The country field is 93 wide at Left+19, narrower and further left than the +61 fields.
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 19, p_printingArea.Top + 5, 93, 6)
		' Printed without the Nothing or empty check used for the name, address and postcode
		' fields.
		Me.PrintEngine.doPrintText(p_AktuellerKundeLand, Me.m_fontArial9Regular, New RectangleF(p_printingArea.Left + 19, p_printingArea.Top + 5, 93, 6), Alignment.LeftMiddle)
		' The 12-step leaves a larger gap before the contact rows.
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 12)	
		
		' The contact rows switch to the 8-point font for both label and value.
		Me.PrintEngine.doPrintText("Telefonnummer der EEG-Anlage", Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		Me.PrintEngine.doPrintText(p_AktuellerKundeTelefon, Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7), Alignment.LeftMiddle)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Me.PrintEngine.doPrintText("Emailadresse der EEG-Anlage", Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 5, p_printingArea.Top + 6, CSng(m_SpaceLeft), CSng(m_Hoehe)), Alignment.LeftTop)      
		Me.PrintEngine.doPrintRectangle(Me.m_brush, p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7)
		Me.PrintEngine.doPrintText(p_AktuellerKundeEmail, Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left + 61, p_printingArea.Top + 4, 101, 7), Alignment.LeftMiddle)
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 8)
		
		Return returnValue
	End Function
	
	''' <summary>
	''' Draws two 105-long lines with 8-point captions below each. The first line sits at the block
	''' top, and the second 33 lower after shifts of 10 and 23. Example: with Top 235 the lines are
	''' at 235 and 268, and engine text 7116 sits between them at 251. Returns 0.
	''' </summary>
	Private Function UnterschriftenBlock(ByVal p_printingArea As RectangleF) As Decimal
		Dim returnValue As Decimal
		
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left, p_printingArea.Top, p_printingArea.Left + 105, p_printingArea.Top)
		Me.PrintEngine.doPrintText("Ort, Datum", Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top + 1, 20, 10), Alignment.LeftTop)							
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 10)
		' The 110 width lets the engine text run a little past the 105-long line above it.
		Me.PrintEngine.doPrintText(Me.PrintEngine.String(7116), Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top + 6, 110, 10), Alignment.LeftTop)											
		p_printingArea = Me.PrintEngine.transformRectangleF(p_printingArea, 0, 23)
		Me.PrintEngine.doPrintLine(Me.m_pen, p_printingArea.Left, p_printingArea.Top, p_printingArea.Left + 105, p_printingArea.Top)
		Me.PrintEngine.doPrintText("Unterschrift", Me.m_fontArial8Regular, New RectangleF(p_printingArea.Left, p_printingArea.Top + 1, 110, 10), Alignment.LeftTop)
		
		Return returnValue
	End Function
	
#Region " Low-Level-Funktionen "
	''' <summary>
	''' druck ein Kontrollkästchen mit einem Text und gibt die Größe des Textes als Ergebnis zurück
	''' </summary>
	''' <param name="p_angekreuzt">Bestimmt, ob das Kontrollkästchen angekreuzt ist oder nicht</param>
	''' <param name="p_layoutRectangle">Der sichtbare Bereich für das Kontrollkästchen und den Text</param>
	''' <param name="p_text">Der Text selbst</param>
	''' <param name="p_font">Die Schriftart</param>
	''' <param name="p_brush">Der Pinsel</param>
	''' <param name="p_TextAlignment">Bestimmt, wie der Text relativ zur Checkbox auszurichten ist</param>
	''' <param name="p_penStaerke">Die Federstärke des Stifts, mit dem das Kästchen gezeichnet wird</param>
	''' <param name="p_laengeKaestchen_mm">Die Breite der Checkbox</param>
	''' <param name="p_hoeheKaestchen_mm">Die Höhe der Checkbox</param>
	''' <param name="p_AbstandTextZuCheckbox_mm">Der Abstand zwischen dem Text und Checkbox</param>
	''' <returns>Die Textgröße</returns>
	Private Function doPrintCheckBox(ByVal p_angekreuzt As Boolean, _
	                                 ByVal p_layoutRectangle As RectangleF, _
	                                 ByVal p_text As String, _
	                                 ByVal p_font As Drawing.Font, _
	                                 ByVal p_brush As Drawing.Brush, _
	                                 ByVal p_TextAlignment As Alignment, _
	                                 Optional ByVal p_penStaerke As Single = 0.6F, _
	                                 Optional ByVal p_laengeKaestchen_mm As Single = 4, _
	                                 Optional ByVal p_hoeheKaestchen_mm As Single = 4, _
	                                 Optional ByVal p_AbstandTextZuCheckbox_mm As Single = 6) As System.Drawing.SizeF
		' Draws a square box at the top-left of the layout rectangle, adds a cross when
		' p_angekreuzt is True, then prints the text to the right of the box and returns the size
		' reported by the engine.
		Dim m_checkpen As Drawing.Pen
		Dim m_CheckboxRect As RectangleF
		Dim m_penKreuz As Drawing.Pen
		
		' A pen is created per call from p_penStaerke and disposed right after the box is drawn.
		m_checkpen = New Pen(Color.Black, p_penStaerke)
		
		' The box takes only the X and Y of the layout rectangle; its size comes from the two size
		' parameters.
		m_CheckboxRect = New RectangleF(p_layoutRectangle.X, p_layoutRectangle.Y, _
		                                p_laengeKaestchen_mm, _
		                                p_hoeheKaestchen_mm)
		
		Me.PrintEngine.doPrintRectangle(m_checkpen, m_CheckboxRect)
		m_checkpen.Dispose()
		
		' The cross is two diagonals, corner to corner, drawn with half the box pen width, for
		' example 0.3 when p_penStaerke is 0.6.
		If (p_angekreuzt) Then
			m_penKreuz = New Pen(Color.Black, p_penStaerke / 2)
			Me.PrintEngine.doPrintLine(m_penKreuz, m_CheckboxRect.Left, m_CheckboxRect.Top, _
			                           m_CheckboxRect.Right, m_CheckboxRect.Bottom)
			Me.PrintEngine.doPrintLine(m_penKreuz, m_CheckboxRect.Left, m_CheckboxRect.Bottom, _
			                           m_CheckboxRect.Right, m_CheckboxRect.Top)
			m_penKreuz.Dispose()
		End If
		
		' Rechteck für den Text einstellen
		p_layoutRectangle = New RectangleF(p_layoutRectangle.Left + p_AbstandTextZuCheckbox_mm + p_laengeKaestchen_mm, _
		                                   p_layoutRectangle.Top, _
		                                   p_layoutRectangle.Right - (p_layoutRectangle.Left + p_AbstandTextZuCheckbox_mm + p_laengeKaestchen_mm), _
		                                   p_layoutRectangle.Height)
		
		' The text rectangle starts after the box plus the gap and keeps the original right edge.
		' Example: X 29, width 170 and a 4-wide box with a gap of 6 give a text rectangle at 39
		' with width 160. The text is always drawn with Brushes.Black.
		Return Me.PrintEngine.doPrintTextAndMeasure(p_text, p_font, Brushes.Black, p_layoutRectangle, p_TextAlignment)
	End Function

#End Region
	
#End Region
End Class
