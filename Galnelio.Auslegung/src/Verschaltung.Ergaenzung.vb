Partial Public Class Verschaltung

    ''' <summary>
    ''' Schlüssel für die Gruppierung der Verschaltungen nach Wechselrichterhersteller.
    ''' </summary>
    Public Function getKey_HerstellerWR() As String
        If Me.Wechselrichter Is Nothing OrElse Me.Wechselrichter.Hersteller Is Nothing Then
            Return String.Empty
        End If
        Return Me.Wechselrichter.Hersteller
    End Function

    ''' <summary>
    ''' Verluste der Verschaltung in kWh: Differenz zwischen ungedämpftem und gedämpftem Energieertrag.
    ''' </summary>
    Public Function CalcGesamtverluste() As Double
        Return m_EnergieErtrag_kWh - m_EnergieErtrag_Gedaempft_kWh
    End Function

End Class
