Namespace Controller

    ''' <summary>
    ''' Prüfungen eines DC-Optimierers gegen PV-Modul und Wechselrichter.
    ''' </summary>
    Public Class DCOptimiererController

        ''' <summary>
        ''' Ein Optimierer passt, wenn er die Leistung des Moduls aufnimmt, die Leerlaufspannung des Moduls bei der minimalen
        ''' Temperatur unter seiner maximalen Eingangsspannung bleibt, der Kurzschlussstrom bei der maximalen Temperatur unter
        ''' seinem maximalen Eingangsstrom bleibt und die MPP-Spannung bei der maximalen Temperatur in seinem MPP-Bereich liegt.
        ''' Ohne Optimierer, Modul oder Wechselrichter passt er nicht.
        ''' </summary>
        Public Shared Function IstKompatibel(ByVal p_DCOptimierer As Galnelio.Interface.Elektrik.IDCOptimierer,
                                             ByVal p_PVModul As Galnelio.Interface.Elektrik.IPVModul,
                                             ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter,
                                             ByVal p_MinTemperatur_grad As Decimal,
                                             ByVal p_MaxTemperatur_grad As Decimal) As Boolean
            If p_DCOptimierer Is Nothing OrElse p_PVModul Is Nothing OrElse p_Wechselrichter Is Nothing Then Return False

            If p_DCOptimierer.Eingangleistung_DC_Watt > 0 AndAlso CDbl(p_PVModul.Pmpp_W) > p_DCOptimierer.Eingangleistung_DC_Watt Then Return False
            If p_DCOptimierer.Eingangspannung_Max_Volt > 0 AndAlso CDbl(p_PVModul.getUoc_V(p_MinTemperatur_grad, 1000D)) > p_DCOptimierer.Eingangspannung_Max_Volt Then Return False
            ' Eingangstrom_Max_Volt holds the optimizer's maximum input current (A).
            If p_DCOptimierer.Eingangstrom_Max_Volt > 0 AndAlso CDbl(p_PVModul.getIsc_A(p_MaxTemperatur_grad, 1000D)) > p_DCOptimierer.Eingangstrom_Max_Volt Then Return False
            If p_DCOptimierer.Betriebsbereich_Mpp_Min_Volt > 0 AndAlso CDbl(p_PVModul.getUmpp_V(p_MaxTemperatur_grad, 1000D)) < p_DCOptimierer.Betriebsbereich_Mpp_Min_Volt Then Return False
            If p_DCOptimierer.MinPacWechselrichter > 0 AndAlso CDbl(p_Wechselrichter.PacNenn_VA) < p_DCOptimierer.MinPacWechselrichter Then Return False

            Return True
        End Function

    End Class

End Namespace
