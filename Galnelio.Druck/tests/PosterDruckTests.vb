Imports System.IO
Imports System.Xml.Serialization
Imports Galnelio.Druck

Public Class PosterDruckTests
    ''' <summary>
    ''' A new Bitmap is transparent black, so the alpha check keeps untouched areas from counting as
    ''' dark.
    ''' </summary>
    Private Shared Function Dunkel(p_bild As Bitmap, p_x As Integer, p_y As Integer) As Boolean
        Dim c = p_bild.GetPixel(p_x, p_y)
        Return c.A > 0 AndAlso c.GetBrightness() < 0.5F
    End Function

    <Fact>
    Public Sub LageDesBlattesImPoster()
        ' With 3 by 2 sheets, a raster cell is 38 by 49 pixels. Sheet 5 has its cell at x 40, y 51
        ' and centre y 76. Its right mark runs from (75, 73) to (81, 79), passing through (80,
        ' 78).
        Dim poster As New PosterDruck() With {.SeitenAnzahlX = 3, .SeitenAnzahlY = 2}

        ' Raster: Blatt 5 (Zeile 2, Spalte 2) trägt die Knickmarke zum rechten Nachbarn
        Assert.True(Dunkel(poster.DoPrintSeitenPositionImPosterGraphisch(5), 80, 78))
        Assert.False(Dunkel(poster.DoPrintSeitenPositionImPosterGraphisch(1), 80, 78))
        ' Zahlen: Blatt 4 hat ein Blatt darüber (Oberkante), Blatt 3 ist das letzte der ersten Zeile (leer)
        Assert.True(Dunkel(poster.DoPrintSeitenPositionImPosterNumerisch(4), 50, 5))
        Assert.False(Dunkel(poster.DoPrintSeitenPositionImPosterNumerisch(3), 50, 5))
    End Sub

    <Fact>
    Public Sub XmlUndKopie()
        Dim serializer As New XmlSerializer(GetType(PosterDruck))
        Dim text As New StringWriter()
        serializer.Serialize(text, New PosterDruck() With {.SeitenAnzahlX = 4, .SeitenAnzahlY = 3})
        ' Both counts travel as XML attributes through WriteXml and ReadXml. The = operator
        ' compares only those counts.
        Dim gelesen = CType(serializer.Deserialize(New StringReader(text.ToString())), PosterDruck)

        Assert.True(gelesen = gelesen.Copy())
        Assert.Equal(4, gelesen.SeitenAnzahlX)
        Assert.Equal(3, gelesen.SeitenAnzahlY)
    End Sub
End Class
