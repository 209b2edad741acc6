''' <summary>
''' Zugriff auf die verborgenen Zeichenfolgen, die das Formular 2009 über PrintEngine.String(n) holt.
''' Er führt auf den Stand-in ResourceStrings.StringTable (stubs/ResourceStrings): der entschlüsselt
''' nichts und liefert nur einen neutralen Namen aus der Nummer.
''' </summary>
Partial Public Class PrintEngine
    Public Shared Function [String](ByVal p_Nummer As Integer) As String
        Return ResourceStrings.StringTable.U8IPZoo1I(p_Nummer)
    End Function
End Class
