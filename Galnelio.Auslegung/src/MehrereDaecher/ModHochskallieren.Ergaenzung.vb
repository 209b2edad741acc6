Namespace MehrereDaecher

    Partial Public Module ModHochskallieren

        ''' <summary>
        ''' Anzahl der Wechselrichter einer Kombination (Summe über die Verschaltungen mal ihrer Häufigkeit).
        ''' </summary>
        Private Function getAnzahlWechselrichter(ByVal p_Kombination As Object) As Integer
            Dim l_Kombination As Kombination.Data = TryCast(p_Kombination, Kombination.Data)
            If l_Kombination Is Nothing Then Return 0
            Return l_Kombination.getAnzahlWechselrichter()
        End Function

        ''' <summary>
        ''' Nummeriert die Kombinationen der Liste in ihrer Reihenfolge (1, 2, ...) und gibt jeder als Namen ihre Nummer
        ''' und ihre Wechselrichter.
        ''' </summary>
        Private Sub SetID_and_Name_kombination(ByVal p_Kombinationen As Kombination.DataList)
            If p_Kombinationen Is Nothing OrElse p_Kombinationen.getKombinationen Is Nothing Then Exit Sub
            Dim l_Nummer As Integer = 0
            For Each l_Kombination As Kombination.Data In p_Kombinationen.getKombinationen
                If l_Kombination Is Nothing Then Continue For
                l_Nummer += 1
                l_Kombination.SetzeNummerUndName(l_Nummer)
            Next
        End Sub

    End Module

End Namespace
