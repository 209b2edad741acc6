Public Class PrintRangeVorgehenAnmeldungBundesnetzagentur
  Inherits PrintRange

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

  Public ReadOnly Property PrintEngine As PrintEngine
    Get
      Return m_PrintEngine
    End Get
  End Property

  Public Overrides Function hasMorePages() As Boolean
    Return m_VorgehenAnmeldungBundesnetzagenturDrucken
  End Function

  Public Overrides Function Landscape() As Boolean
    ' Always False because of the AndAlso False, so this page prints in portrait whatever the flag
    ' holds.
    Return m_VorgehenAnmeldungBundesnetzagenturDrucken AndAlso False
  End Function

  Public Overrides Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
    ' Margins are in millimetres, with a narrower bottom margin of 20 against 25 elsewhere.
    r_borderLeft_mm = 25
    r_borderTop_mm = 25
    r_borderRight_mm = 25
    r_borderBottom_mm = 20
  End Sub

  Public Overrides Function print() As Boolean
    If m_VorgehenAnmeldungBundesnetzagenturDrucken Then
      ' The flag is cleared only when drawing succeeds. A failed draw still returns True and
      ' leaves hasMorePages True, so the page is attempted again.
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
    ' This re-arms the single page. It prints only when both the default flag and
    ' allow_VorgehenAnmeldungBundesnetzagentur are True.
    m_VorgehenAnmeldungBundesnetzagenturDrucken = If(m_VorgehenAnmeldungBundesnetzagenturDruckenVorgabe AndAlso allow_VorgehenAnmeldungBundesnetzagentur(), True, False)
  End Sub

  Public Overrides Function getInformationOnTheLeftBottom() As String
    ' Trim drops the leading space when the base text is empty.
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

  Private Function druckeVorgehenAnmeldungBundesnetzagentur(p_printingArea As RectangleF) As Boolean
    Return True
  End Function

End Class
