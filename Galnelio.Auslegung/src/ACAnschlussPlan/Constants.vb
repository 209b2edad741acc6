Namespace ACAnschlussPlan

    ''' <summary>
    ''' Namen der XML-Elemente und -Attribute eines Wechselrichters im AC-Anschlussplan.
    ''' </summary>
    Public Module Constants
        ''' <summary>Kindelement mit den Daten der Basisklasse Item (so liest es auch ItemUnterverteilung).</summary>
        Public Const c_Item As String = "MyBase"
        Public Const c_ItemWR As String = "Wechselrichter"
        Public Const c_TTyp As String = "Typ"
        Public Const c_ItemWR_Dachname As String = "Dachname"
        Public Const c_ItemWR_Unterverteilung As String = "Unterverteilung"
        Public Const c_ItemWR_AnPhase1 As String = "AnPhase1"
        Public Const c_ItemWR_AnPhase2 As String = "AnPhase2"
        Public Const c_ItemWR_AnPhase3 As String = "AnPhase3"
    End Module

    ''' <summary>
    ''' Vergleich zweier Listen Element für Element mit Equals; Nothing gleicht nur Nothing.
    ''' </summary>
    Public NotInheritable Class Compare
        Private Sub New()
        End Sub

        Public Overloads Shared Function Equals(Of T)(ByVal p_A As IList(Of T), ByVal p_B As IList(Of T)) As Boolean
            If p_A Is Nothing OrElse p_B Is Nothing Then Return p_A Is Nothing AndAlso p_B Is Nothing
            If p_A.Count <> p_B.Count Then Return False
            For i As Integer = 0 To p_A.Count - 1
                If Not Object.Equals(p_A(i), p_B(i)) Then Return False
            Next
            Return True
        End Function
    End Class

End Namespace
