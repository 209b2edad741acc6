Imports System.Globalization

Namespace Global.Galnelio.Data

    ''' <summary>
    ''' Eine Wirkungsgradkurve eines Wechselrichters bei einer Eingangsspannung.
    ''' Die Punkte sind nach Auslastung (Prozent der AC-Nennleistung) sortiert, der Wirkungsgrad in Prozent.
    ''' </summary>
    Public Class WechselrichterKurve
        Public Property UEingang_V As Double
        Public ReadOnly Property Auslastung_prozent As New List(Of Double)
        Public ReadOnly Property Wirkungsgrad_prozent As New List(Of Double)

        ''' <summary>
        ''' Wirkungsgrad in Prozent bei der Auslastung in Prozent: linear zwischen den Punkten,
        ''' unter dem ersten Punkt linear gegen 0 bei 0 % Last, über dem letzten Punkt konstant.
        ''' </summary>
        Public Function getWirkungsgrad_prozent(p_Auslastung_prozent As Double) As Double
            If Auslastung_prozent.Count = 0 OrElse p_Auslastung_prozent <= 0 Then Return 0
            If p_Auslastung_prozent <= Auslastung_prozent(0) Then
                If Auslastung_prozent(0) <= 0 Then Return Wirkungsgrad_prozent(0)
                Return Wirkungsgrad_prozent(0) * p_Auslastung_prozent / Auslastung_prozent(0)
            End If
            For i As Integer = 1 To Auslastung_prozent.Count - 1
                If p_Auslastung_prozent <= Auslastung_prozent(i) Then
                    Dim x0 = Auslastung_prozent(i - 1), x1 = Auslastung_prozent(i)
                    Dim y0 = Wirkungsgrad_prozent(i - 1), y1 = Wirkungsgrad_prozent(i)
                    If x1 = x0 Then Return y1
                    Return y0 + (y1 - y0) * (p_Auslastung_prozent - x0) / (x1 - x0)
                End If
            Next
            Return Wirkungsgrad_prozent(Wirkungsgrad_prozent.Count - 1)
        End Function
    End Class

    ''' <summary>
    ''' Die Wirkungsgradkurven eines Wechselrichters, nach Eingangsspannung sortiert.
    ''' </summary>
    Public Class WechselrichterKurvenListe
        Inherits List(Of WechselrichterKurve)

        ''' <summary>
        ''' Liest Kurven im Format "U;x|y;x|y;..." (Eingangsspannung, dann Punkte Auslastung|Wirkungsgrad),
        ''' Zahlen in der aktuellen Kultur wie vom Aufrufer geschrieben. Auslastung und Wirkungsgrad
        ''' dürfen absolut (bis 1) oder in Prozent stehen. Leere oder unlesbare Kurven werden übersprungen.
        ''' </summary>
        Public Overloads Sub Add(p_Kurven As String())
            If p_Kurven Is Nothing Then Return
            For Each kurveText As String In p_Kurven
                Dim kurve As WechselrichterKurve = LeseKurve(kurveText)
                If kurve IsNot Nothing Then MyBase.Add(kurve)
            Next
            Me.Sort(Function(a, b) a.UEingang_V.CompareTo(b.UEingang_V))
        End Sub

        Private Shared Function LeseZahl(p_Text As String, ByRef p_Wert As Double) As Boolean
            Return Double.TryParse(p_Text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, p_Wert)
        End Function

        Private Shared Function LeseKurve(p_Text As String) As WechselrichterKurve
            If String.IsNullOrWhiteSpace(p_Text) Then Return Nothing
            Dim teile As String() = p_Text.Split(";"c)
            Dim u As Double
            If Not LeseZahl(teile(0), u) Then Return Nothing

            Dim punkte As New List(Of KeyValuePair(Of Double, Double))
            For i As Integer = 1 To teile.Length - 1
                Dim xy As String() = teile(i).Split("|"c)
                Dim x, y As Double
                If xy.Length = 2 AndAlso LeseZahl(xy(0), x) AndAlso LeseZahl(xy(1), y) Then
                    punkte.Add(New KeyValuePair(Of Double, Double)(x, y))
                End If
            Next
            If punkte.Count = 0 Then Return Nothing

            Dim faktorX As Double = If(punkte.Max(Function(p) p.Key) <= 1.5, 100, 1)
            Dim faktorY As Double = If(punkte.Max(Function(p) p.Value) <= 1.5, 100, 1)

            Dim kurve As New WechselrichterKurve With {.UEingang_V = u}
            For Each p In punkte.OrderBy(Function(k) k.Key)
                kurve.Auslastung_prozent.Add(p.Key * faktorX)
                kurve.Wirkungsgrad_prozent.Add(p.Value * faktorY)
            Next
            Return kurve
        End Function
    End Class

End Namespace
