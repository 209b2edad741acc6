Namespace Lastprofil

    ''' <summary>
    ''' Lastgang der Verbraucher in W je Zeitschritt, getrennt nach Verbraucherart.
    ''' </summary>
    Public Class Lastprofil_Data
        Private ReadOnly m_Lastgaenge As New Dictionary(Of VerbraucherArt, List(Of Double))

        Public Sub New()
        End Sub

        ''' <summary>Setzt den Lastgang einer Verbraucherart (W je Zeitschritt).</summary>
        Public Sub setLastgang_W(p_Art As VerbraucherArt, p_Lastgang_W As List(Of Double))
            m_Lastgaenge(p_Art) = p_Lastgang_W
        End Sub

        ''' <summary>Lastgang einer Verbraucherart; leer, wenn keiner gesetzt ist.</summary>
        Public Function getLastgang_W(p_Art As VerbraucherArt) As List(Of Double)
            Dim lastgang As List(Of Double) = Nothing
            If m_Lastgaenge.TryGetValue(p_Art, lastgang) AndAlso lastgang IsNot Nothing Then Return lastgang
            Return New List(Of Double)
        End Function

        ''' <summary>Summe aller Verbraucherarten je Zeitschritt, so lang wie der längste Lastgang.</summary>
        Public Function getGesamtLastgang_W() As List(Of Double)
            Dim laenge As Integer = If(m_Lastgaenge.Count = 0, 0, m_Lastgaenge.Values.Max(Function(l) If(l Is Nothing, 0, l.Count)))
            Dim summe As New List(Of Double)(New Double(laenge - 1) {})
            For Each lastgang In m_Lastgaenge.Values
                If lastgang Is Nothing Then Continue For
                For t As Integer = 0 To lastgang.Count - 1
                    summe(t) += lastgang(t)
                Next
            Next
            Return summe
        End Function
    End Class

End Namespace
