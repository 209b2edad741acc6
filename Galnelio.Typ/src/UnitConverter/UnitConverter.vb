Namespace UnitConverter
''' <summary>
''' Weight units that Gewichte converts between.
''' </summary>
Public Enum Weight
    Kilogramm
End Enum

''' <summary>
''' Length units that Laengeneinheiten converts between.
''' </summary>
Public Enum Length
    Meter
End Enum

''' <summary>
''' Base of the unit converters: each unit has a factor to the base unit of its kind (factor 1),
''' and a value text may use either decimal separator.
''' </summary>
Public MustInherit Class UnitConverter
    Private ReadOnly m_Faktoren As New Dictionary(Of [Enum], Double)
    Private ReadOnly m_Trenner As New Dictionary(Of Char, Char)

    Protected Sub addUnitToDictionary(ByVal p_Einheit As [Enum], ByVal p_Faktor As Double)
        m_Faktoren(p_Einheit) = p_Faktor
    End Sub

    Protected Sub addSeperatorToDictionary()
        m_Trenner(","c) = "."c
        m_Trenner("."c) = "."c
    End Sub

    ''' <summary>
    ''' Converts a value from one unit to another of the same kind.
    ''' </summary>
    Public Function Convert(ByVal p_Wert As Double, ByVal p_Von As [Enum], ByVal p_Nach As [Enum]) As Double
        Return p_Wert * m_Faktoren(p_Von) / m_Faktoren(p_Nach)
    End Function

    ''' <summary>
    ''' Converts a value text such as "2,5" or "2.5" from one unit to another.
    ''' </summary>
    Public Function Convert(ByVal p_Text As String, ByVal p_Von As [Enum], ByVal p_Nach As [Enum]) As Double
        Dim l_Text As String = p_Text.Trim()
        For Each l_Trenner In m_Trenner
            l_Text = l_Text.Replace(l_Trenner.Key, l_Trenner.Value)
        Next
        Return Convert(Double.Parse(l_Text, Globalization.CultureInfo.InvariantCulture), p_Von, p_Nach)
    End Function
End Class
End Namespace
