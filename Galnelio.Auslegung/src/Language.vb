''' <summary>
''' Namen der XML-Elemente einer gespeicherten Kombinationsliste und der Zugang zu den Meldungstexten.
''' </summary>
Public Module Language

    Public Const strElementNameKombinationsliste As String = "Kombinationsliste"
    Public Const strElementNameKombinationsergebnis As String = "Kombinationsergebnis"
    Public Const strArrayModulanzahlMehrereDaecher As String = "ModulanzahlMehrereDaecher"

    ''' <summary>
    ''' Meldungstexte nach ihrer Nummer; sie stehen in derselben Tabelle wie die übrigen Texte der Auslegung.
    ''' </summary>
    Public Class Language_Dictionary_Message
        Public Shared Function GetValue(ByVal p_ID As Integer) As String
            Return r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(p_ID)
        End Function
    End Class

End Module
