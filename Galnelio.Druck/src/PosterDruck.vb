' Models a poster printed as SeitenAnzahlX sheets across by SeitenAnzahlY sheets down, stores only
' those two counts as XML attributes, and compares instances by them. Sheets are numbered row by
' row from 1, and setSpalteUndZeile turns such a number into a 1-based column and row for both
' drawing methods. DoPrintSeitenPositionImPosterGraphisch draws the whole sheet grid with one
' sheet highlighted, while DoPrintSeitenPositionImPosterNumerisch draws only that sheet's row and
' column numbers with edge marks. Each drawing call builds a new bitmap, keeps it in a field,
' returns that same object, and overwrites the shared Spalte and Zeile fields.
Option Explicit On

Imports System.Xml.Serialization
Imports System.Xml

Partial Public Class PosterDruck
    Implements IXmlSerializable, IEquatable(Of PosterDruck)


    '---------------- Member die serialisiert werden ----
    '--> der Kopf dient zur Lesbarkeit der Datei
    Private _SeitenAnzahlX As Integer
    ''' <summary>
    ''' Together with _SeitenAnzahlX this is the only state that is written to XML, copied and
    ''' compared; neither the constructors nor the setters check the values.
    ''' </summary>
    Private _SeitenAnzahlY As Integer


    '---- komplexe typen können nicht serialisiert werden
    '--> diese müssen selbst implementiert werden


    '------- eigene Member -----
    '--> Members zur Verwaltung interner Funktionalität
    Private SeitenLaengeGrafik As Integer
    ''' <summary>
    ''' Pixel size of one sheet cell in the grid picture, recomputed on every
    ''' DoPrintSeitenPositionImPosterGraphisch call.
    ''' </summary>
    Private SeitenHoeheGrafik As Integer
    ''' <summary>
    ''' Each field holds the bitmap last returned by its drawing method; every call replaces it with
    ''' a new one, and the caller receives that same object.
    ''' </summary>
    Private PositionsrasterGrafik As Bitmap
    Private KnickPositionsGrafik As Bitmap
    ''' <summary>
    ''' Scratch position filled by setSpalteUndZeile; both drawing methods overwrite it, so it
    ''' reflects only the last sheet processed.
    ''' </summary>
    Private Spalte As Integer
    Private Zeile As Integer

    ' Ursprung: http://www.codeproject.com/KB/XML/xmlserializationxh.aspx
    Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    'Funkion zum Einlesen
    '--> hier werden die Member eingelesen
    Public Sub ReadXml(p_reader As XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        ' Reads both counts from attributes of the current element; a missing attribute yields
        ' Nothing, which XmlConvert.ToInt32 rejects with an exception.
        Me.SeitenAnzahlX = Xml.XmlConvert.ToInt32(p_reader.GetAttribute("SeitenAnzahlX"))
        Me.SeitenAnzahlY = Xml.XmlConvert.ToInt32(p_reader.GetAttribute("SeitenAnzahlY"))
        ' Moves the reader past the element, because WriteXml writes attributes but no content.
        p_reader.Read()
    End Sub

    ' Ursprung: http://www.codeproject.com/KB/XML/xmlserializationxh.aspx
    Sub WriteXml(p_writer As XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        p_writer.WriteAttributeString("SeitenAnzahlX", Xml.XmlConvert.ToString(Me.SeitenAnzahlX))
        p_writer.WriteAttributeString("SeitenAnzahlY", Xml.XmlConvert.ToString(Me.SeitenAnzahlY))
    End Sub

    Public Sub New()
        ' The XmlSerializer uses this constructor when deserializing the objects.
        Me.SeitenAnzahlX = 1
        Me.SeitenAnzahlY = 1
    End Sub

    ''' <summary>
    ''' Poster aus p_SeitenAnzahlX Blättern nebeneinander und p_SeitenAnzahlY Blättern untereinander.
    ''' </summary>
    Public Sub New(p_SeitenAnzahlX As Integer, p_SeitenAnzahlY As Integer)
        Me.SeitenAnzahlX = p_SeitenAnzahlX
        Me.SeitenAnzahlY = p_SeitenAnzahlY
    End Sub

#Region " Properties "
    Public Property SeitenAnzahlX() As Integer
        Get
            Return Me._SeitenAnzahlX
        End Get
        Set(p_value As Integer)
            Me._SeitenAnzahlX = p_value
        End Set
    End Property
    Public Property SeitenAnzahlY() As Integer
        Get
            Return Me._SeitenAnzahlY
        End Get
        Set(p_value As Integer)
            Me._SeitenAnzahlY = p_value
        End Set
    End Property
#End Region

#Region " Copy And Equals "
    ''' <summary>
    ''' Only the two counts are carried over; the bitmaps and the Spalte/Zeile scratch values start
    ''' fresh in the copy.
    ''' </summary>
    Public Function Copy() As PosterDruck
        Return New PosterDruck(Me.SeitenAnzahlX, Me.SeitenAnzahlY)
    End Function

    Public Overloads Function Equals(p_obj As PosterDruck) As Boolean Implements IEquatable(Of PosterDruck).Equals
        ' Resolves to the shared two-argument overload below.
        Return Equals(Me, p_obj)
    End Function

    Public Overloads Shared Function Equals(p_objA As PosterDruck, p_objB As PosterDruck) As Boolean
        ' Two Nothing values count as equal and exactly one Nothing as unequal; otherwise both
        ' counts must match.
        If (p_objA Is Nothing) And (p_objB Is Nothing) Then
            Return True
        ElseIf (Not p_objA Is Nothing) And (p_objB Is Nothing) Then
            Return False
        ElseIf (p_objA Is Nothing) And (Not p_objB Is Nothing) Then
            Return False
        End If
        If (p_objA.SeitenAnzahlX = p_objB.SeitenAnzahlX) Then
            If (p_objA.SeitenAnzahlY = p_objB.SeitenAnzahlY) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Operator =(p_objA As PosterDruck, p_objB As PosterDruck) As Boolean
        Return Equals(p_objA, p_objB)
    End Operator

    Public Shared Operator <>(p_objA As PosterDruck, p_objB As PosterDruck) As Boolean
        Return Not Equals(p_objA, p_objB)
    End Operator

#End Region

    Public Function DoPrintSeitenPositionImPosterNumerisch(p_SeiteAktuell As Integer) As Bitmap
        Dim grafik As Graphics
        Dim seite As Integer

        ' The new 120 by 50 bitmap keeps a transparent background unless the
        ' last-sheet-of-first-row case below paints it white.
        KnickPositionsGrafik = New Bitmap(120, 50)
        grafik = Graphics.FromImage(KnickPositionsGrafik)
        Dim schrift As New Font("Arial", 8)

        ' Only the pass where seite equals p_SeiteAktuell draws anything, so a number outside 1 to
        ' SeitenAnzahlX*SeitenAnzahlY returns an empty bitmap.
        For seite = 1 To Me.SeitenAnzahlX * Me.SeitenAnzahlY
            If seite = p_SeiteAktuell Then
                Call setSpalteUndZeile(seite, Spalte, Zeile)

                If Zeile <> Me.SeitenAnzahlY + 1 Then
                    ' Sheets below the first row get a line along the top and a small upward
                    ' arrow.
                    If seite > Me.SeitenAnzahlX Then
                        Call grafik.DrawLine(Pens.Black, 5, 5, 100, 5)
                        Call grafik.DrawLine(Pens.Black, 32, 15, 35, 12)
                        Call grafik.DrawLine(Pens.Black, 35, 12, 35, 25)
                        Call grafik.DrawLine(Pens.Black, 38, 15, 35, 12)
                    End If
                    Call grafik.DrawString("" & CStr(Zeile), schrift, Brushes.Black, 40, 10)
                    Call grafik.DrawString("" & CStr(Spalte), schrift, Brushes.Black, 65, 25)
                End If

                ' Every column except the last gets a vertical line at x=100 and a rightward
                ' arrow; the numbers are drawn again at the same spots.
                If Spalte <> Me.SeitenAnzahlX Then
                    Call grafik.DrawLine(Pens.Black, 100, 5, 100, 45)
                    Call grafik.DrawLine(Pens.Black, 57, 29, 60, 32)
                    Call grafik.DrawLine(Pens.Black, 50, 32, 60, 32)
                    Call grafik.DrawLine(Pens.Black, 57, 35, 60, 32)
                    Call grafik.DrawString("" & CStr(Zeile), schrift, Brushes.Black, 40, 10)
                    Call grafik.DrawString("" & CStr(Spalte), schrift, Brushes.Black, 65, 25)
                End If

                ' For the last sheet of the first row (sheet 3 when SeitenAnzahlX=3), the whole
                ' bitmap is painted white, erasing earlier output, and only the numbers are
                ' redrawn.
                If seite = Me.SeitenAnzahlX Then
                    Call grafik.FillRectangle(Brushes.White, 0, 0, KnickPositionsGrafik.Size.Width, KnickPositionsGrafik.Size.Height)
                    Call grafik.DrawString("" & CStr(Zeile), schrift, Brushes.Black, 40, 10)
                    Call grafik.DrawString("" & CStr(Spalte), schrift, Brushes.Black, 65, 25)
                End If
            End If
        Next seite

        schrift.Dispose()
        grafik.Dispose()
        Return KnickPositionsGrafik
    End Function

    Public Function DoPrintSeitenPositionImPosterGraphisch(p_SeiteAktuell As Integer) As Bitmap
        Dim grafik As Graphics
        Dim i, seite, j As Integer
        Dim radius As Integer
        Dim mittePositionX As Integer
        Dim mittePositionY As Integer

        ' i and j track the top-left corner of the current cell on the fixed 122 by 102 canvas,
        ' starting at (2, 2).
        PositionsrasterGrafik = New Bitmap(122, 102)
        grafik = Graphics.FromImage(PositionsrasterGrafik)
        i = 2
        j = 2

        ' The canvas is split by the counts minus a gap: with 2 by 2 sheets a cell is 122/2-3 = 58
        ' wide and 102/2-2 = 49 high.
        SeitenLaengeGrafik = CDbl((PositionsrasterGrafik.Size.Width / Me.SeitenAnzahlX) - 3)
        SeitenHoeheGrafik = CDbl((PositionsrasterGrafik.Size.Height / Me.SeitenAnzahlY) - 2)

        ' For 58 by 49 the shorter side gives 49/5 = 9.8, stored as 10.
        radius = Me.getRadius(SeitenLaengeGrafik, SeitenHoeheGrafik)

        For seite = 1 To Me.SeitenAnzahlX * Me.SeitenAnzahlY
            ' Cell centre: 2+58/2 = 31 and 2+49/2 = 26.5, which is stored as 26 because VB rounds
            ' half values to even when converting to Integer.
            mittePositionX = CDbl(i + SeitenLaengeGrafik / 2)
            mittePositionY = CDbl(j + SeitenHoeheGrafik / 2)

            Call setSpalteUndZeile(seite, Spalte, Zeile)

            ' The outline sits one pixel higher than the highlight fill, at (i, j-1).
            Call grafik.DrawRectangle(Pens.Black, New Rectangle(i, j - 1, SeitenLaengeGrafik, SeitenHoeheGrafik))

            If seite = p_SeiteAktuell Then
                'markiere das feld
                Using markierung As New SolidBrush(Color.FromArgb(125, 255, 255, 255))
                    ' Half-transparent white (alpha 125) lightens the current cell.
                    Call grafik.FillRectangle(markierung, New Rectangle(i, j, SeitenLaengeGrafik, SeitenHoeheGrafik))
                End Using

                If Spalte <> Me.SeitenAnzahlX Then
                    ' A short diagonal tick across the right edge shows that the sheet has a
                    ' neighbour to its right.
                    Call grafik.DrawLine(Pens.Black, i + SeitenLaengeGrafik - 3, mittePositionY - 3, i + SeitenLaengeGrafik + 3, mittePositionY + 3)
                End If

                If seite > Me.SeitenAnzahlX Then
                    ' A tick across the top edge shows that the sheet has a neighbour above it.
                    Call grafik.DrawLine(Pens.Black, mittePositionX - 3, j - 3, mittePositionX + 3, j + 3)
                End If
            End If

            Using schrift As New Font("Arial", 8)
                ' The label is placed radius left of the centre and radius+5 above it, so sheet 1
                ' in the 2 by 2 example lands at (21, 11).
                Call grafik.DrawString(CStr(seite), schrift, Brushes.Black, mittePositionX - radius, mittePositionY - radius + 10 - 15)
            End Using

            ' Row-major walk matching setSpalteUndZeile: step one cell right, and after the last
            ' column return i to 2 and move j down one cell height.
            i = i + SeitenLaengeGrafik
            If Spalte = Me.SeitenAnzahlX Then
                j = j + SeitenHoeheGrafik
                i = 2
            End If
        Next

        grafik.Dispose()
        Return PositionsrasterGrafik
    End Function

    ''' <summary>
    ''' Returns a fifth of the shorter cell side, rounded to Integer on return.
    ''' </summary>
    Private Function getRadius(SeitenLaengeGrafik As Integer, SeitenHoeheGrafik As Integer) As Integer
        If SeitenLaengeGrafik < SeitenHoeheGrafik Then
            Return CDbl(SeitenLaengeGrafik / 5)
        Else
            Return CDbl(SeitenHoeheGrafik / 5)
        End If
    End Function

    Private Sub setSpalteUndZeile(i As Integer, ByRef p_Spalte As Integer, ByRef p_Zeile As Integer)
        ' DivRem gives the quotient and puts the remainder in p_Spalte; with SeitenAnzahlX=3,
        ' sheet 5 gives 1 remainder 2, so row 2 and column 2. A remainder of 0 means the last
        ' column: for sheet 6 the quotient 2 gives row 3, which is corrected to row 2, column 3.
        p_Zeile = Math.DivRem(i, Me.SeitenAnzahlX, p_Spalte) + 1
        If p_Spalte = 0 Then
            p_Zeile -= 1
            p_Spalte = Me.SeitenAnzahlX
        End If
    End Sub

End Class
