Imports System.ComponentModel

''' <summary>
''' Hilfsfunktionen fuer Enum-Werte.
''' </summary>
Public NotInheritable Class EnumHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Der Text des Description-Attributs eines Enum-Wertes, ohne Attribut sein Name.
    ''' </summary>
    Public Shared Function GetDescription(ByVal p_Wert As [Enum]) As String
        Dim l_Feld As Reflection.FieldInfo = p_Wert.GetType().GetField(p_Wert.ToString())
        If l_Feld IsNot Nothing Then
            Dim l_Attribute() As Object = l_Feld.GetCustomAttributes(GetType(DescriptionAttribute), False)
            If l_Attribute.Length > 0 Then
                Return DirectCast(l_Attribute(0), DescriptionAttribute).Description
            End If
        End If
        Return p_Wert.ToString()
    End Function

End Class
