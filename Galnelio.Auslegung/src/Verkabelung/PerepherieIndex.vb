Namespace Verkabelung

    ''' <summary>
    ''' Index eines Peripheriegeräts (Anfang oder Ende einer Kabelstrecke), wie ihn StreckeList als StartIndex/EndIndex führt.
    ''' </summary>
    Public Class PerepherieIndex
        Private m_Wert As Integer

        Public Sub New(ByVal p_Wert As Integer)
            m_Wert = p_Wert
        End Sub

        Public Function getWert() As Integer
            Return m_Wert
        End Function
    End Class

End Namespace
