Imports System.Drawing.Drawing2D
Imports Galnelio.Druck

''' <summary>
''' Each test prints a PrintRangeDachzeichnung through AufzeichnendeEngine. It then checks either
''' pixel colours at millimetre positions on the page image or the texts the engine recorded.
''' </summary>
Public Class DachzeichnungTests
    ''' <summary>
    ''' Ein Dach 100 x 60 cm im Maßstab 1 mm je cm, Ursprung (30 mm, 150 mm) auf dem Blatt, zwei Module.
    ''' Ohne Schnitt mit dem Dach: libgdiplus füllt geschnittene Regionen in Bildpunkten statt in mm.
    ''' </summary>
    Private Class Dach
        Inherits PrintRangeDachzeichnung

        ''' <summary>
        ''' reset sets this flag and the one successful print clears it, so hasMorePages reports
        ''' exactly one page per job, and a second print call returns False.
        ''' </summary>
        Private m_offen As Boolean
        ''' <summary>
        ''' When set, a Nothing entry sits between the two module paths, so the dimension test can
        ''' see whether module b still gets its own values.
        ''' </summary>
        Public MitLuecke As Boolean

        Public Overrides Function hasMorePages() As Boolean
            Return m_offen
        End Function
        Public Overrides Function Landscape() As Boolean
            Return False
        End Function
        Public Overrides Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
            r_borderLeft_mm = 20 : r_borderTop_mm = 20 : r_borderRight_mm = 20 : r_borderBottom_mm = 20
        End Sub
        Public Overrides Sub reset()
            m_offen = True
        End Sub
        Public Overrides Function print() As Boolean
            If Not m_offen Then Return False
            Dim a As New GraphicsPath : a.AddRectangle(New RectangleF(10, 10, 30, 20))
            Dim b As New GraphicsPath : b.AddRectangle(New RectangleF(80, 30, 40, 20))
            ' Module a spans 10..40 by 10..30 cm and module b spans 80..120 by 30..50 cm, both
            ' inside the 100 by 60 roof.
            Dim items = If(MitLuecke, {a, Nothing, b}, {a, b})
            Dim dach = {New PointF(0, 0), New PointF(100, 0), New PointF(100, 60), New PointF(0, 60)}
            ' The modules are filled with the blue brush. The scale of 1.0 is what turns each roof
            ' centimetre into one millimetre from the (30, 150) origin.
            drucke_Dachzeichnung_Items(New PointF(30, 150), dach, items, Brushes.Blue, Pens.Black, 1.0F, False, True, BemassungsArtenDachzeichnung.AbsoluteBemassungInnen)
            m_offen = False
            Return True
        End Function
        ''' <summary>
        ''' Both overloads return "cm" for every key, so each dimension text the drawing writes ends
        ''' in " cm".
        ''' </summary>
        Protected Overrides Function getText(p_TextKey As String) As String
            Return "cm"
        End Function
        Protected Overrides Function getText(p_TextNummer As Integer) As String
            Return "cm"
        End Function
        ''' <summary>
        ''' The print call passes its brush and pen directly, so these overrides are left empty.
        ''' </summary>
        Protected Overrides Sub initFarben()
        End Sub
        Protected Overrides Sub initPinsel()
        End Sub
        Protected Overrides Sub initStifte()
        End Sub
    End Class

    <Fact>
    Public Sub ModuleMassstaeblichAufDemBlatt()
        ' Single fails unless the job produced exactly one page image.
        Dim engine = AufzeichnendeEngine.Drucke(New Dach())
        Dim seite = engine.Bilder.Single()

        ' Modul A (10..40 / 10..30 cm) liegt bei x 40..70 mm, y 120..140 mm (y wächst nach oben)
        Assert.Equal(Color.Blue.ToArgb(), AufzeichnendeEngine.Pixel(seite, 50, 125).ToArgb())
        ' Module b covers x 80..120 cm and y 30..50 cm, which is x 110..150 mm and y 150-50 = 100
        ' to 150-30 = 120 mm. The point (140, 105) lies inside it.
        Assert.Equal(Color.Blue.ToArgb(), AufzeichnendeEngine.Pixel(seite, 140, 105).ToArgb())
        ' x 90 mm falls between module a (ending at 70 mm) and module b (starting at 110 mm), so
        ' the page stays white there.
        Assert.Equal(Color.White.ToArgb(), AufzeichnendeEngine.Pixel(seite, 90, 125).ToArgb())
    End Sub

    <Fact>
    Public Sub MasseBleibenBeiLueckeAmRichtigenModul()
        Dim engine = AufzeichnendeEngine.Drucke(New Dach() With {.MitLuecke = True})

        ' 80 and 30 are module b's x and y start values. ToString uses the current culture, as the
        ' printed text does, so the decimal separator matches.
        Assert.Contains((80.0F).ToString("0.00") & " cm", engine.Texte)
        Assert.Contains((30.0F).ToString("0.00") & " cm", engine.Texte)
    End Sub
End Class
