''' <summary>
''' Lays out one portrait page describing the registration procedure with the Bundesnetzagentur. The
''' page shows a centred headline, a preface, the plant's address and rated module power indented in
''' bold, a preface to the procedure and up to seven numbered steps. The constructor stores the
''' texts and the print default, and reset copies that default into the live flag that hasMorePages
''' reports and print consumes. print draws the whole page once through
''' druckeVorgehenAnmeldungBundesnetzagentur and then clears the flag. Each block is placed by
''' druckeAbsatz, which returns the Y position below what it drew, so positions chain from top to
''' bottom.
''' </summary>
Public Class PrintRangeVorgehenAnmeldungBundesnetzagentur
  Inherits PrintRange

  ''' <summary>
  ''' Print default from the constructor. reset copies it into
  ''' m_VorgehenAnmeldungBundesnetzagenturDrucken, and that live flag starts as False, so without a
  ''' reset call the page is never printed.
  ''' </summary>
  Private m_VorgehenAnmeldungBundesnetzagenturDruckenVorgabe As Boolean
  Private m_VorgehenAnmeldungBundesnetzagenturDrucken As Boolean        ' True -> Es kann gedruckt werden, false -> alle Seiten sind bereits gedruckt worden.
  Private m_Strasse As String
  Private m_FlurNummer As String
  Private m_PLZ_und_Ort As String
  Private m_NennleistungPVModule_kWp As String
  Private m_Headline As String
  Private m_Vorwort As String
  Private m_VorwortAblauf As String
  Private m_Ablauf1 As String
  Private m_Ablauf2 As String
  Private m_Ablauf3 As String
  Private m_Ablauf4 As String
  Private m_Ablauf5 As String
  Private m_Ablauf6 As String
  Private m_Ablauf7 As String

  '
  ' Aussehen:
  '
  Private m_brushText As Brush

  Private m_fontHeadline As Font
  Private m_fontText As Font
  Private m_fontTextBold As Font

  ''' <summary>
  ''' Nimmt die Texte des Blattes und die Anlagendaten auf. p_Drucken ist die Vorgabe, ob das Blatt gedruckt wird.
  ''' </summary>
  Public Sub New(p_Drucken As Boolean, p_Strasse As String, p_FlurNummer As String, p_PLZ_und_Ort As String, p_NennleistungPVModule_kWp As String,
                 p_Headline As String, p_Vorwort As String, p_VorwortAblauf As String,
                 p_Ablauf1 As String, p_Ablauf2 As String, p_Ablauf3 As String, p_Ablauf4 As String, p_Ablauf5 As String, p_Ablauf6 As String, p_Ablauf7 As String)
    MyBase.New()
    m_VorgehenAnmeldungBundesnetzagenturDruckenVorgabe = p_Drucken
    initBrushes()
    initFonts()
    m_Strasse = p_Strasse
    m_FlurNummer = p_FlurNummer
    m_PLZ_und_Ort = p_PLZ_und_Ort
    m_NennleistungPVModule_kWp = p_NennleistungPVModule_kWp
    m_Headline = p_Headline
    m_Vorwort = p_Vorwort
    m_VorwortAblauf = p_VorwortAblauf
    m_Ablauf1 = p_Ablauf1
    m_Ablauf2 = p_Ablauf2
    m_Ablauf3 = p_Ablauf3
    m_Ablauf4 = p_Ablauf4
    m_Ablauf5 = p_Ablauf5
    m_Ablauf6 = p_Ablauf6
    m_Ablauf7 = p_Ablauf7
  End Sub

  Public ReadOnly Property PrintEngine As PrintEngine
    Get
      Return m_PrintEngine
    End Get
  End Property

  Public Overrides Function hasMorePages() As Boolean
    Return m_VorgehenAnmeldungBundesnetzagenturDrucken
  End Function

  Public Overrides Function Landscape() As Boolean
    ' AndAlso False makes the result False whatever the flag holds, so this range is always
    ' printed in portrait.
    Return m_VorgehenAnmeldungBundesnetzagenturDrucken AndAlso False
  End Function

  Public Overrides Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
    r_borderLeft_mm = 25
    r_borderTop_mm = 25
    r_borderRight_mm = 25
    r_borderBottom_mm = 20
  End Sub

  Public Overrides Function print() As Boolean
    If m_VorgehenAnmeldungBundesnetzagenturDrucken Then
      ' druckeVorgehenAnmeldungBundesnetzagentur always returns True, so the flag is cleared after
      ' the first page and the next call falls through to Return False, ending the range.
      If druckeVorgehenAnmeldungBundesnetzagentur(PrintEngine.PrintingArea) Then
        m_VorgehenAnmeldungBundesnetzagenturDrucken = False
      End If
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Es wird einmal gedruckt und dann sofort wieder ausgeblendet.
  ''' </summary>
  Public Overrides Sub reset()
    ' allow_VorgehenAnmeldungBundesnetzagentur returns True, so the flag simply takes the
    ' constructor default. reset has to run before hasMorePages and print for each print run,
    ' otherwise a range already printed stays exhausted.
    m_VorgehenAnmeldungBundesnetzagenturDrucken = If(m_VorgehenAnmeldungBundesnetzagenturDruckenVorgabe AndAlso allow_VorgehenAnmeldungBundesnetzagentur(), True, False)
  End Sub

  Public Overrides Function getInformationOnTheLeftBottom() As String
    ' The label is appended to the base text without a separator, and Trim strips surrounding
    ' blanks, so an empty base text yields just the label.
    Return Trim(MyBase.getInformationOnTheLeftBottom + "Vorgehen Anmeldung Bundesnetzagentur")
  End Function

  Private Function allow_VorgehenAnmeldungBundesnetzagentur() As Boolean
    Return True
  End Function

  Private Sub initBrushes()
    m_brushText = New SolidBrush(Color.Black)
  End Sub

  Private Sub initFonts()
    m_fontHeadline = New Font("Buxton Sketch", 18, FontStyle.Regular)
    m_fontText = New Font("Buxton Sketch", 12, FontStyle.Regular)
    m_fontTextBold = New Font("Buxton Sketch", 12, FontStyle.Bold)
  End Sub

  ''' <summary>
  ''' Überschrift, Vorwort, Anlagendaten (eingerückt, fett), Vorwort zum Ablauf und die nummerierten
  ''' Schritte des Ablaufs untereinander. Leere Texte werden übersprungen.
  ''' </summary>
  Private Function druckeVorgehenAnmeldungBundesnetzagentur(p_printingArea As RectangleF) As Boolean
    Dim y As Single
    Dim zeile As Single
    Dim nummer As Integer

    ' eine Textzeile als Abstand zwischen den Blöcken
    zeile = PrintEngine.MeasureString("X", m_fontText).Height

    ' The headline starts at the top edge of the printing area, and two text lines are added below
    ' its returned bottom before the preface starts.
    y = druckeAbsatz(m_Headline, m_fontHeadline, p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, PrintEngine.Alignment.CenterTop)
    y += zeile * 2
    y = druckeAbsatz(m_Vorwort, m_fontText, p_printingArea.Left, y, p_printingArea.Width, PrintEngine.Alignment.LeftTop) + zeile

    ' Address fields and rated power are shifted right by 10 units with the width reduced by the
    ' same 10, so the right edge stays aligned with the other blocks. Empty fields add no height,
    ' and one text line follows the whole group.
    For Each angabe As String In New String() {m_Strasse, m_FlurNummer, m_PLZ_und_Ort, m_NennleistungPVModule_kWp}
      y = druckeAbsatz(angabe, m_fontTextBold, p_printingArea.Left + 10, y, p_printingArea.Width - 10, PrintEngine.Alignment.LeftTop)
    Next
    y += zeile

    y = druckeAbsatz(m_VorwortAblauf, m_fontText, p_printingArea.Left, y, p_printingArea.Width, PrintEngine.Alignment.LeftTop) + zeile

    nummer = 0
    ' nummer counts only non-empty steps, so numbering has no gaps: with Ablauf2 empty, Ablauf3 is
    ' printed as "2.". Half a text line separates the steps.
    For Each schritt As String In New String() {m_Ablauf1, m_Ablauf2, m_Ablauf3, m_Ablauf4, m_Ablauf5, m_Ablauf6, m_Ablauf7}
      If Not String.IsNullOrEmpty(schritt) Then
        nummer += 1
        y = druckeAbsatz(String.Format("{0}. {1}", nummer, schritt), m_fontText, p_printingArea.Left + 10, y, p_printingArea.Width - 10, PrintEngine.Alignment.LeftTop) + zeile / 2
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' Druckt einen (umbrechenden) Text in der Breite p_breite und gibt die Y-Position darunter zurück.
  ''' </summary>
  Private Function druckeAbsatz(p_text As String, p_font As Font, p_x As Single, p_y As Single, p_breite As Single, p_ausrichtung As PrintEngine.Alignment) As Single
    Dim groesse As SizeF
    ' Empty or Nothing text draws nothing and returns p_y unchanged, which is how callers skip
    ' empty blocks without extra checks.
    If String.IsNullOrEmpty(p_text) Then Return p_y
    ' Measuring against the width gives the wrapped height. For example, a text wrapping to three
    ' lines of 5 units each has a height of 15, so the next block starts at p_y + 15.
    groesse = PrintEngine.MeasureString(p_text, p_font, p_breite)
    PrintEngine.doPrintText(p_text, p_font, m_brushText, New RectangleF(p_x, p_y, p_breite, groesse.Height), p_ausrichtung)
    Return p_y + groesse.Height
  End Function

End Class
