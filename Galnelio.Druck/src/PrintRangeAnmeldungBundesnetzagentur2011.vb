' Lays out one portrait page of a registration letter: a two-line centred title, two free-text
' paragraphs, a numbered list with an optional four-row site table, and a contact block built from
' the fixed contact constants. The print framework drives it through reset, hasMorePages and
' print. reset must run first, because only it arms the m_druckeEEGAntrag flag that print and
' hasMorePages read. print calls doPrintDaten, which chains the section printers; each takes the
' current vertical position and returns where the next section starts. All measuring and drawing
' goes through the shared PrintEngine, using fonts and pens built once in the constructor.
Imports System.Drawing

Public Class PrintRangeAnmeldungBundesnetzagentur2011
    Inherits PrintRange

#Region "Constants"

    ''' <summary>
    ''' doPrintKontaktDaten prints these contact constants verbatim. The e-mail and fax values
    ''' follow a caller-supplied label (m_Email, m_Fax), and the four postal lines are stacked in
    ''' the right-hand column.
    ''' </summary>
    Public Const KONTAKT_EMAIL As String = "kontakt-solaranlagen@bnetza.de"
    Public Const KONTAKT_TELEFON As String = "+49(0)561/7292-120"
    Public Const KONTAKT_FAX As String = "+49(0)180 5 734870-1001"
    Public Const KONTAKT_SCHRIFTLICH_Z1 As String = "Bundesnetzagentur"
    Public Const KONTAKT_SCHRIFTLICH_Z2 As String = "DLZ 60"
    Public Const KONTAKT_SCHRIFTLICH_Z3 As String = "Postfach 10 04 40"
    Public Const KONTAKT_SCHRIFTLICH_Z4 As String = "34004 Kassel"

    ''' <summary>
    ''' Serves two roles: the top and bottom page border in Border, and the horizontal indent of the
    ''' numbered list in doPrintVorgangsListe, so changing it moves both.
    ''' </summary>
    Public Const INDENT_NUMMERIERT As Single = 10.0F

#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns m_PrintEngine, which is set outside this class; every measurement and drawing call
    ''' here goes through it.
    ''' </summary>
    Public ReadOnly Property PrintEngine() As PrintEngine
        Get
            With Me
                Return .m_PrintEngine
            End With
        End Get
    End Property

    ''' <summary>
    ''' Requests another page exactly while the armed flag is still set. print clears the flag once
    ''' it has drawn the page, which stops the framework. Before reset has run the flag is False, so
    ''' no page is requested.
    ''' </summary>
    Public Overrides Function hasMorePages() As Boolean
        With Me
            Dim retValue As Boolean = False
            retValue = retValue Or .m_druckeEEGAntrag
            Return retValue
        End With
    End Function

    Public Overrides Function Landscape() As Boolean
        Return False
    End Function

#Region "Kopf- und Fußleisten"
    ''' <summary>
    ''' Margins in millimetres: 20 on the left and right, and INDENT_NUMMERIERT (10) at the top and
    ''' bottom.
    ''' </summary>
    Public Overrides Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
        With Me
            r_borderLeft_mm = 20
            r_borderTop_mm = PrintRangeAnmeldungBundesnetzagentur2011.INDENT_NUMMERIERT
            r_borderRight_mm = 20
            r_borderBottom_mm = PrintRangeAnmeldungBundesnetzagentur2011.INDENT_NUMMERIERT
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Draws the whole letter in one call when armed. doPrintDaten returns True in every case, so
    ''' the flag is cleared after the first page and later calls return False until reset re-arms
    ''' it. A True result tells the caller that a page was produced.
    ''' </summary>
    Public Overrides Function print() As Boolean
        With Me
            'BNA-Schreiben immer zum Beginn des Ausdrucks drucken
            If .m_druckeEEGAntrag Then
                If .doPrintDaten(.PrintEngine.PrintingArea) Then
                    'EEG-Anlagenfragebogen-Druck braucht neues Startsignal
                    .m_druckeEEGAntrag = False
                End If
                Return True
            End If

            'nichts getan
            Return False
        End With
    End Function

    ''' <summary>
    ''' Arms printing only when the constructor default is True and allow_EEGAntrag also yields
    ''' True; the If(...) amounts to an And of the two. Example: an instance constructed with
    ''' p_EEGAntrag = False gets False here, so hasMorePages is False and print draws nothing.
    ''' </summary>
    Public Overrides Sub reset()
        With Me
            .m_druckeEEGAntrag = If(Not CBool(.m_druckeEEGAntragVorgabe) OrElse Not CBool(.allow_EEGAntrag()), False, True)
        End With
    End Sub

    ''' <summary>
    ''' The result is returned as Object and converted with CBool in reset. It yields True in every
    ''' case, so reset depends only on the constructor default.
    ''' </summary>
    Private Function allow_EEGAntrag() As Object
        Return True
    End Function
#End Region

#Region "Member"
    ''' <summary>
    ''' Default from the constructor for whether the letter prints; reset copies it into
    ''' m_druckeEEGAntrag.
    ''' </summary>
    Private m_druckeEEGAntragVorgabe As Boolean
    ''' <summary>
    ''' Working flag: reset sets it, hasMorePages and print read it, and print clears it after
    ''' drawing the page.
    ''' </summary>
    Private m_druckeEEGAntrag As Boolean

    'Farben
    Private m_brush As Brush
    'Schriftarten
    Private m_fontArial09 As Font
    Private m_fontArial11 As Font
    Private m_fontArial11Fett As Font
    Private m_fontArial12 As Font
    Private m_fontArial12Fett As Font
    Private m_fontArial18 As Font
    'Linien
    Private m_Pen As Pen
    Private m_PenDotted As Pen

    ''' <summary>
    ''' Title lines. doPrintHeader reads indexes 0 and 1, so the list needs at least two entries.
    ''' </summary>
    Private m_Ueberschrift As List(Of String)
    ''' <summary>
    ''' The paragraphs are composite format strings. doPrintParagraph turns each {0} into a line
    ''' break, so any literal brace in the text must be doubled or String.Format throws.
    ''' </summary>
    Private m_Paragraph1 As String
    Private m_Paragraph2 As String
    ''' <summary>
    ''' Each key is an item number, printed as "n. ". Element 0 of each value holds the item's text
    ''' lines. An optional element 1 with exactly four labels adds the site table.
    ''' </summary>
    Private m_NummeriertePunkte As Dictionary(Of Integer, List(Of List(Of String)))
    Private m_Rueckfragen As String
    Private m_Email As String
    Private m_Telefonisch As String
    Private m_TelefonischZeit As String
    Private m_Fax As String
    Private m_FaxKosten As String
    Private m_Schriftlich As String
    Private m_Strasse As String
    ''' <summary>
    ''' Street, parcel, postal code/place and module rating fill the value column of the site table.
    ''' An empty string, or a zero rating, prints as "X".
    ''' </summary>
    Private m_Flurstueck As String
    Private m_PLZ As String
    Private m_Ort As String
    Private m_NennleistungModule As Decimal

#End Region

#Region "Methoden"

    'Konstruktor
    ''' <summary>
    ''' Konstruktor von PrintRangeAnmeldungBundesnetzagentur
    ''' </summary>
    Public Sub New(ByVal p_EEGAntrag As Boolean, _
                   ByVal p_Ueberschrift As List(Of String), _
                   ByVal p_Paragraph1 As String, _
                   ByVal p_Paragraph2 As String, _
                   ByVal p_NummeriertePunkte As Dictionary(Of Integer, List(Of List(Of String))), _
                   ByVal p_Strasse As String, _
                   ByVal p_Flurstueck As String, _
                   ByVal p_PLZ As String, _
                   ByVal p_Ort As String, _
                   ByVal p_NennleistungModule As Decimal, _
                   ByVal p_Rueckfragen As String, _
                   ByVal p_Email As String, _
                   ByVal p_Telefonisch As String, _
                   ByVal p_TelefonischZeit As String, _
                   ByVal p_Fax As String, _
                   ByVal p_FaxKosten As String, _
                   ByVal p_Schriftlich As String)
        MyBase.New()

        With Me
            ' Only the default is stored here; the working flag stays False until reset is called.
            .m_druckeEEGAntragVorgabe = p_EEGAntrag

            'initiiere Zeichenobjekte - Farbe, Schift, Pen
            .initBrushes()
            ' Pens and fonts are created once per instance and reused for every page.
            .initPens()
            .initFonts()

            'Zugriff auf das Datenobjekt
            .m_Ueberschrift = p_Ueberschrift

            .m_Paragraph1 = p_Paragraph1
            .m_Paragraph2 = p_Paragraph2
            ' The list and the dictionary are references shared with the caller, so changes the
            ' caller makes before printing show up in the output.
            .m_NummeriertePunkte = p_NummeriertePunkte
            .m_Strasse = p_Strasse
            .m_Flurstueck = p_Flurstueck
            .m_PLZ = p_PLZ
            .m_Ort = p_Ort
            ' Zero means "no value" for the rating; doPrintVorgangsListe prints "X" for it.
            .m_NennleistungModule = p_NennleistungModule
            .m_Rueckfragen = p_Rueckfragen
            .m_Email = p_Email
            .m_Telefonisch = p_Telefonisch
            .m_TelefonischZeit = p_TelefonischZeit
            .m_Fax = p_Fax
            .m_FaxKosten = p_FaxKosten
            .m_Schriftlich = p_Schriftlich
        End With
    End Sub

#Region "Initialisieren der Darstellungsobjekte "
    Private Sub initBrushes()
        With Me
            'Brushes wie z.B. Textfarbe
            .m_brush = New SolidBrush(Color.FromArgb(242, 242, 242))

        End With
    End Sub


    Private Sub initPens()
        With Me
            .m_Pen = New Pen(Color.Black, 0.2F)
            .m_PenDotted = New Pen(Color.Black, 0.25F)
            .m_PenDotted.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            .m_PenDotted.DashOffset = 4.0F
        End With
    End Sub

    Private Sub initFonts()
        With Me
            ' Sizes in use: 18 pt for the title; 12 pt for the paragraphs, the spacing unit and
            ' the bold contact heading; 11 pt for the list and contact lines; 9 pt for the
            ' call-time and fax-cost notes.
            .m_fontArial09 = New Font("Arial", 9.0F, FontStyle.Regular)
            .m_fontArial11 = New Font("Arial", 11.0F, FontStyle.Regular)
            .m_fontArial11Fett = New Font("Arial", 11.0F, FontStyle.Bold)
            .m_fontArial12 = New Font("Arial", 12.0F, FontStyle.Regular)
            .m_fontArial12Fett = New Font("Arial", 12.0F, FontStyle.Bold)
            .m_fontArial18 = New Font("Arial", 18.0F, FontStyle.Regular)
        End With
    End Sub
#End Region

#Region "Ausdrucken von Druckelementen"

    ''' <summary>
    ''' Vertical order: header, a gap of two Arial-12 line heights, paragraph 1, a one-line gap,
    ''' paragraph 2, a gap, the numbered list, a gap, then the contacts. Example: with a line height
    ''' of 5 and the header ending at 24, paragraph 1 starts at 34. Positions only grow and are
    ''' never compared with the bottom of the area, so all content goes onto this single page.
    ''' </summary>
    Private Function doPrintDaten(ByVal p_PrintingArea As RectangleF) As Boolean
        With Me
            'Zuerst die Kopfdaten gemäß der Voreinstellung formatieren und drucken

            Dim currentHeight_mm As Single
            Dim overallHeight_mm As Single
            Dim textSize As SizeF

            textSize = New SizeF()

            currentHeight_mm = p_PrintingArea.Top
            ' doPrintHeader starts from p_PrintingArea.Top itself and returns the position below
            ' the second title line.
            currentHeight_mm = .doPrintHeader(p_PrintingArea)

            ' Height of one Arial-12 line, used as the spacing unit between sections.
            textSize = .PrintEngine.MeasureString("X", .m_fontArial12)
            overallHeight_mm = textSize.Height

            'hier einen Formularpunkt nach unten springen
            currentHeight_mm += overallHeight_mm * 2

            currentHeight_mm = .doPrintParagraph(.m_Paragraph1, currentHeight_mm)
            currentHeight_mm += overallHeight_mm
            currentHeight_mm = .doPrintParagraph(.m_Paragraph2, currentHeight_mm)
            currentHeight_mm += overallHeight_mm
            currentHeight_mm = .doPrintVorgangsListe(currentHeight_mm)
            currentHeight_mm += overallHeight_mm

            ' Nothing follows the contact block, so its end position is not needed.
            .doPrintKontaktDaten(currentHeight_mm)

            'irgendwas sollte immer gedruckt werden
            Return True
        End With
    End Function

    Private Function doPrintHeader(ByVal p_PrintingArea As RectangleF) As Single
        Dim YPos As Single
        Dim RectDims As RectangleF
        Dim StringDims As SizeF
        With Me
            YPos = p_PrintingArea.Top

            StringDims = .PrintEngine.MeasureString(.m_Ueberschrift(0), .m_fontArial18)

            RectDims = New RectangleF(p_PrintingArea.Left, YPos, p_PrintingArea.Width, StringDims.Height)

            .PrintEngine.doPrintText(.m_Ueberschrift(0), .m_fontArial18, RectDims, PrintEngine.Alignment.CenterTop)
            YPos += StringDims.Height

            RectDims.Y = YPos

            .PrintEngine.doPrintText(.m_Ueberschrift(1), .m_fontArial18, RectDims, PrintEngine.Alignment.CenterTop)

            Return YPos + StringDims.Height
        End With
    End Function

    ''' <summary>
    ''' The same formatted text is both measured and drawn, so the box height matches the text. The
    ''' box spans the whole printing area, left-aligned, and the method returns the start plus the
    ''' measured height.
    ''' </summary>
    Private Function doPrintParagraph(ByVal p_Paragraph As String, ByVal p_StartHeight As Single) As Single
        Dim currentHeight_mm As Single
        Dim overallHeight_mm As Single
        Dim textSize As SizeF

        textSize = New SizeF()

        currentHeight_mm = p_StartHeight

        ' No width is passed to this measurement, unlike the list lines, so the height follows the
        ' line breaks inserted for {0}.
        textSize = Me.PrintEngine.MeasureString(String.Format(p_Paragraph, Environment.NewLine), Me.m_fontArial12)
        overallHeight_mm = textSize.Height

        Me.PrintEngine.doPrintText(String.Format(p_Paragraph, Environment.NewLine), Me.m_fontArial12, _
            New RectangleF(Me.PrintEngine.PrintingArea.Left, currentHeight_mm, Me.PrintEngine.PrintingArea.Width, overallHeight_mm), _
            PrintEngine.Alignment.LeftTop)


        Return currentHeight_mm + overallHeight_mm
    End Function

    ''' <summary>
    ''' Prints each numbered item followed by a half-line gap. Items whose second list has four
    ''' entries get the site table beneath them.
    ''' </summary>
    Private Function doPrintVorgangsListe(ByVal p_StartHeight As Single) As Single
        Dim currentHeight_mm As Single
        Dim overallHeight_mm As Single
        Dim textSize As SizeF

        currentHeight_mm = p_StartHeight

        textSize = Me.PrintEngine.MeasureString("X", Me.m_fontArial12)
        ' Half an Arial-12 line, used as the gap after each item and after the site table.
        overallHeight_mm = textSize.Height / 2.0F

        ' Items print in the dictionary's enumeration order; they are not sorted by key.
        For Each numerateNumber As Integer In Me.m_NummeriertePunkte.Keys
            Dim numberOffset As Single

            ' The width of "n. " in 11 pt becomes the hanging indent for continuation lines, so
            ' they align with the text after the number.
            textSize = Me.PrintEngine.MeasureString(String.Format("{0}. ", numerateNumber), Me.m_fontArial11)
            numberOffset = textSize.Width

            ' Only element 0 drives these lines, so each value must contain at least element 0.
            For Index As Integer = 0 To Me.m_NummeriertePunkte(numerateNumber)(0).Count - 1
                Dim currText As String = ""
                Dim singleNumberOffset As Single
                Dim currHeight As Single

                currText = ""
                singleNumberOffset = 0.0F

                ' Only the first line carries the number, and it sits at the base indent.
                If (Index = 0) Then
                    currText = String.Format("{0}. {1}", numerateNumber, Me.m_NummeriertePunkte(numerateNumber)(0)(Index))
                Else
                    currText = Me.m_NummeriertePunkte(numerateNumber)(0)(Index)
                    singleNumberOffset = numberOffset
                End If

                textSize = Me.PrintEngine.MeasureString(currText, Me.m_fontArial11, Me.PrintEngine.PrintingArea.Width - PrintRangeAnmeldungBundesnetzagentur2011.INDENT_NUMMERIERT - singleNumberOffset)
                currHeight = textSize.Height

                Me.PrintEngine.doPrintText(currText, Me.m_fontArial11, _
                                           New RectangleF(Me.PrintEngine.PrintingArea.Left + PrintRangeAnmeldungBundesnetzagentur2011.INDENT_NUMMERIERT + singleNumberOffset, currentHeight_mm, Me.PrintEngine.PrintingArea.Width - PrintRangeAnmeldungBundesnetzagentur2011.INDENT_NUMMERIERT - singleNumberOffset, currHeight), _
                                           PrintEngine.Alignment.LeftTop)
                currentHeight_mm += currHeight
            Next

            'leerzeile nach jedem (mehrzeiligen) Listenpunkt
            currentHeight_mm += overallHeight_mm

            ' The table needs element 1 to be non-Nothing with exactly four entries; otherwise the
            ' item ends after its text lines.
            If Me.m_NummeriertePunkte(numerateNumber).Count > 1 Then
                If Not (Me.m_NummeriertePunkte(numerateNumber)(1) Is Nothing) AndAlso (Me.m_NummeriertePunkte(numerateNumber)(1).Count = 4) Then
                    Dim currHeight As Single
                    Dim currentLine As String

                    ' Finds the widest label in 11 pt; the value column begins 1.2 times that
                    ' width past the label column.
                    Dim maxWidth As Single = Single.MinValue
                    Dim currWidth As Single

                    For Each currentLine In Me.m_NummeriertePunkte(numerateNumber)(1)
                        textSize = Me.PrintEngine.MeasureString(currentLine, Me.m_fontArial11)

                        currWidth = textSize.Width

                        If ((currWidth > maxWidth)) Then
                            maxWidth = currWidth
                        End If
                    Next

                    Dim RectDims As RectangleF
                    Dim RightHsStartX As Single
                    Dim RightHsSingleRowHeight As Single

                    RightHsStartX = Me.PrintEngine.PrintingArea.Left + 20.0F
                    ' Despite its name, this is the X position of the value column. Example: left
                    ' 20 and a widest label of 40 put the labels at 40 and the values at 88.
                    RightHsSingleRowHeight = RightHsStartX + maxWidth * 1.2

                    currHeight = 0.0F

                    'erste Bogenhälfte: Nummer
                    RectDims = New RectangleF(RightHsStartX, currentHeight_mm, Me.PrintEngine.PrintingArea.Width, Me.PrintEngine.PrintingArea.Height)

                    textSize = Me.PrintEngine.MeasureString(Me.m_NummeriertePunkte(numerateNumber)(1)(0), Me.m_fontArial11)
                    currHeight = textSize.Height

                    RectDims.Height = currHeight

                    Me.PrintEngine.doPrintText(Me.m_NummeriertePunkte(numerateNumber)(1)(0), Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    RectDims.X = RightHsSingleRowHeight

                    ' An empty street prints an "X" placeholder, so the row is never blank.
                    If (Not String.IsNullOrEmpty(Me.m_Strasse)) Then
                        Me.PrintEngine.doPrintText(Me.m_Strasse, Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)
                    Else
                        Me.PrintEngine.doPrintText("X", Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    End If

                    ' The row pitch is 1.1 times the label height; the value text is not measured.
                    currentHeight_mm = currentHeight_mm + currHeight * 1.1

                    'zweite Bogenhälfte: Nummer
                    'Nach unten für zweite Dingen
                    RectDims.Y = currentHeight_mm

                    'vorher eigentliche/echte Linke Hs verwenden
                    RectDims.X = RightHsStartX

                    textSize = Me.PrintEngine.MeasureString(Me.m_NummeriertePunkte(numerateNumber)(1)(1), Me.m_fontArial11)
                    currHeight = textSize.Height

                    RectDims.Height = currHeight

                    Me.PrintEngine.doPrintText(Me.m_NummeriertePunkte(numerateNumber)(1)(1), Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    RectDims.X = RightHsSingleRowHeight

                    If (Not String.IsNullOrEmpty(Me.m_Flurstueck)) Then
                        Me.PrintEngine.doPrintText(Me.m_Flurstueck, Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)
                    Else
                        Me.PrintEngine.doPrintText("X", Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    End If

                    currentHeight_mm = currentHeight_mm + currHeight * 1.1

                    'dritte Bogenhälfte: Nummer
                    'Nach unten für zweite Dingen
                    RectDims.Y = currentHeight_mm

                    'vorher eigentliche/echte Linke Hs verwenden
                    RectDims.X = RightHsStartX

                    textSize = Me.PrintEngine.MeasureString(Me.m_NummeriertePunkte(numerateNumber)(1)(2), Me.m_fontArial11)
                    currHeight = textSize.Height

                    RectDims.Height = currHeight

                    Me.PrintEngine.doPrintText(Me.m_NummeriertePunkte(numerateNumber)(1)(2), Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    RectDims.X = RightHsSingleRowHeight

                    ' Postal code and place print together only if both are non-empty; otherwise a
                    ' single "X" prints.
                    If (Not String.IsNullOrEmpty(Me.m_PLZ)) AndAlso (Not String.IsNullOrEmpty(Me.m_Ort)) Then
                        Me.PrintEngine.doPrintText(String.Format("{0} {1}", Me.m_PLZ, Me.m_Ort), Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)
                    Else
                        Me.PrintEngine.doPrintText("X", Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    End If

                    currentHeight_mm = currentHeight_mm + currHeight * 1.1

                    'vierte KWP: Nummer
                    'Nach unten für zweite Dingen
                    RectDims.Y = currentHeight_mm

                    'vorher eigentliche/echte Linke Hs verwenden
                    RectDims.X = RightHsStartX

                    textSize = Me.PrintEngine.MeasureString(Me.m_NummeriertePunkte(numerateNumber)(1)(3), Me.m_fontArial11)
                    currHeight = textSize.Height

                    RectDims.Height = currHeight

                    Me.PrintEngine.doPrintText(Me.m_NummeriertePunkte(numerateNumber)(1)(3), Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    RectDims.X = RightHsSingleRowHeight

                    ' A zero rating prints "X", because "#,###" would give an empty string for
                    ' zero. The format rounds to a whole number and groups thousands with the
                    ' current culture's separator; for example, 12500 becomes "12,500" under an
                    ' English culture.
                    If (Me.m_NennleistungModule <> 0) Then
                        Me.PrintEngine.doPrintText(String.Format("{0}", Me.m_NennleistungModule.ToString("#,###")), Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)
                    Else
                        Me.PrintEngine.doPrintText("X", Me.m_fontArial11, _
                                               RectDims, _
                                               PrintEngine.Alignment.LeftTop)

                    End If

                    'alle Positionen des Vorgangs getextet
                    currentHeight_mm = currentHeight_mm + (currHeight * 1.1 + overallHeight_mm)
                End If
            End If
        Next

        Return currentHeight_mm
    End Function

    ''' <summary>
    ''' Lays out two columns. The measured width of the heading fixes callbackXPos, the left edge of
    ''' the right column, which holds m_Schriftlich and the four postal lines. The left column holds
    ''' the e-mail, phone, call-time, fax and cost lines.
    ''' </summary>
    Private Function doPrintKontaktDaten(ByVal p_StartHeight As Single) As Single
        Dim currentHeight_mm As Single
        Dim overallHeight_mm As Single
        Dim RectDims As RectangleF
        Dim overallWidth_mm As Single

        ' Held as Object and converted with CSng wherever it is used as a coordinate.
        Dim callbackXPos As Object   'As Single

        Dim nextColStartY_mm As Single

        Dim textSize As SizeF
        Dim addressSize As SizeF

        With Me

            currentHeight_mm = p_StartHeight

            textSize = .PrintEngine.MeasureString(.m_Rueckfragen, .m_fontArial12Fett, .PrintEngine.PrintingArea.Width)

            addressSize = .PrintEngine.MeasureString(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z1, .m_fontArial11)
            ' The width of the first postal line stands for the width of the whole address column.
            overallWidth_mm = addressSize.Width

            ' The right column starts where the heading's text ends.
            callbackXPos = .PrintEngine.PrintingArea.Left + textSize.Width

            RectDims = New RectangleF(.PrintEngine.PrintingArea.Left, currentHeight_mm, .PrintEngine.PrintingArea.Width, textSize.Height * 1.5)

            .PrintEngine.doPrintText(.m_Rueckfragen, .m_fontArial12Fett, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            ' Left-column boxes are narrowed by the address width.
            RectDims.Width = RectDims.Width - overallWidth_mm

            currentHeight_mm = currentHeight_mm + textSize.Height * 1.5
            RectDims.Y = currentHeight_mm

            .PrintEngine.doPrintText(String.Format("{0} {1}", .m_Email, PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_EMAIL), .m_fontArial11Fett, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            textSize = .PrintEngine.MeasureString(String.Format("{0} {1}", .m_Email, PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_EMAIL), .m_fontArial11Fett, RectDims.Width)

            ' Pulls the right column left so the address ends at the right edge. Example: with
            ' right edge 190, callbackXPos 160 and width 45, the sum 205 exceeds 190, so the
            ' column moves to 160 − 15 = 145.
            If callbackXPos + overallWidth_mm > .PrintEngine.PrintingArea.Right Then
                callbackXPos = callbackXPos - (callbackXPos + overallWidth_mm - .PrintEngine.PrintingArea.Right)
            End If

            RectDims.X = CSng(callbackXPos)

            ' m_Schriftlich prints in the right column, on the same row as the e-mail line.
            .PrintEngine.doPrintText(.m_Schriftlich, .m_fontArial11Fett, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            ' Advances by 1.5 times the e-mail height, which was measured at the narrowed width so
            ' that wrapping is counted.
            currentHeight_mm = currentHeight_mm + textSize.Height * 1.5

            RectDims.X = .PrintEngine.PrintingArea.Left
            RectDims.Y = currentHeight_mm

            .PrintEngine.doPrintText(String.Format("{0} {1}", .m_Telefonisch, "Referat 724"), .m_fontArial11Fett, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            textSize = .PrintEngine.MeasureString(String.Format("{0} {1}", .m_Telefonisch, "Referat 724"), .m_fontArial11Fett, RectDims.Width)

            'BNA-Adresse
            RectDims.X = CSng(callbackXPos)

            ' The postal lines start on the phone row. Each line steps down by the height of the
            ' first postal line in 11 pt regular.
            nextColStartY_mm = currentHeight_mm
            RectDims.Y = nextColStartY_mm

            addressSize = .PrintEngine.MeasureString(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z1, .m_fontArial11)
            overallHeight_mm = addressSize.Height

            RectDims.Height = overallHeight_mm

            .PrintEngine.doPrintText(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z1, .m_fontArial11, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            nextColStartY_mm += overallHeight_mm
            RectDims.Y = nextColStartY_mm

            .PrintEngine.doPrintText(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z2, .m_fontArial11, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            nextColStartY_mm += overallHeight_mm
            RectDims.Y = nextColStartY_mm

            .PrintEngine.doPrintText(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z3, .m_fontArial11, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            nextColStartY_mm += overallHeight_mm
            RectDims.Y = nextColStartY_mm

            .PrintEngine.doPrintText(PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_SCHRIFTLICH_Z4, .m_fontArial11, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            ' The left column advances only by the phone text height, so the call-time line sits
            ' beside the postal lines rather than below them.
            currentHeight_mm += textSize.Height

            RectDims.X = .PrintEngine.PrintingArea.Left

            ' The rectangle height is set here for the call-time line.
            addressSize = .PrintEngine.MeasureString(.m_TelefonischZeit, .m_fontArial09, RectDims.Width)
            RectDims.Height = addressSize.Height

            RectDims.Y = currentHeight_mm

            .PrintEngine.doPrintText(.m_TelefonischZeit, .m_fontArial09, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            textSize = .PrintEngine.MeasureString(.m_TelefonischZeit, .m_fontArial09, RectDims.Width)

            'Fax-Formatierung
            currentHeight_mm = currentHeight_mm + textSize.Height * 1.5
            ' The fax row starts 1.5 times the call-time height below the call-time line.
            RectDims.Y = currentHeight_mm
            textSize = .PrintEngine.MeasureString(String.Format("{0} {1}", .m_Fax, PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_FAX), .m_fontArial11Fett, RectDims.Width)
            RectDims.Height = textSize.Height

            .PrintEngine.doPrintText(String.Format("{0} {1}", .m_Fax, PrintRangeAnmeldungBundesnetzagentur2011.KONTAKT_FAX), .m_fontArial11Fett, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

            'Fax-Kosten
            currentHeight_mm += textSize.Height
            ' The fax costs sit directly below the fax line and reuse the fax box height.
            RectDims.Y = currentHeight_mm

            .PrintEngine.doPrintText(.m_FaxKosten, .m_fontArial09, _
                                     RectDims, _
                                     PrintEngine.Alignment.LeftTop)

        End With

    End Function

#End Region

#End Region

End Class
