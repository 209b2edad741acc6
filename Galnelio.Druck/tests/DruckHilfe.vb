Imports System.Drawing.Printing
Imports Galnelio.Druck

' Monos Druckdienst (Druckerliste) verträgt keine gleichzeitigen Druckaufträge.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Druckt über die Engine in Seitenbilder (PrintToImage) auf den Standarddrucker von CUPS und merkt
''' sich alle gedruckten Texte (libgdiplus setzt Text bei Millimetern nicht sichtbar, die Texte
''' werden daher an doPrintText geprüft).
''' </summary>
Friend Class AufzeichnendeEngine
    Inherits PrintEngine

    Public ReadOnly Texte As New List(Of String)

    Public Sub New()
        MyBase.New("Test", New Version(1, 2), True)
        Me.PrintToImage = New PrintToImage()
    End Sub

    Public Overrides Sub doPrintText(p_text As String, p_font As Font, p_brush As Brush, p_layoutRectangle As RectangleF, p_format As StringFormat)
        If PrintInProgess AndAlso Not String.IsNullOrEmpty(p_text) Then Texte.Add(p_text)
        MyBase.doPrintText(p_text, p_font, p_brush, p_layoutRectangle, p_format)
    End Sub

    Public Function Drucke() As List(Of Image)
        ' Monos Druckdienst merkt sich jeden Druckkontext unter seiner Speicheradresse und findet
        ' dort gelegentlich noch den Eintrag eines früheren Auftrags ("Item has already been added").
        ' Die Aufträge laufen nacheinander, daher wird die Liste vor jedem Auftrag geleert.
        Dim l_Kontexte = GetType(PrinterSettings).Assembly.GetType("System.Drawing.Printing.PrintingServicesUnix")?.GetField("doc_info", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        TryCast(l_Kontexte?.GetValue(Nothing), Hashtable)?.Clear()
        startPrinting(Nothing, "Test", False, False, New PrinterSettings().PrinterName)
        Return PrintToImage.BilderListe
    End Function

    Public Shared Function Drucke(ParamArray p_ranges() As PrintRange) As AufzeichnendeEngine
        Dim engine As New AufzeichnendeEngine()
        engine.addPrintRage(p_ranges)
        engine.Drucke()
        Return engine
    End Function

    Public ReadOnly Property Bilder As List(Of Image)
        Get
            Return PrintToImage.BilderListe
        End Get
    End Property

    ''' <summary>Anzahl nicht weißer Bildpunkte (jeder zweite in beide Richtungen)</summary>
    Public Shared Function Farbpunkte(p_bild As Image) As Integer
        Dim bmp As Bitmap = CType(p_bild, Bitmap)
        Dim n As Integer = 0
        For x As Integer = 0 To bmp.Width - 1 Step 2
            For y As Integer = 0 To bmp.Height - 1 Step 2
                If bmp.GetPixel(x, y).GetBrightness() < 0.9F Then n += 1
            Next
        Next
        Return n
    End Function

    Public Shared Function Pixel(p_bild As Image, p_x_mm As Single, p_y_mm As Single) As Color
        Return CType(p_bild, Bitmap).GetPixel(CInt(p_x_mm / 25.4F * 96), CInt(p_y_mm / 25.4F * 96))
    End Function
End Class
