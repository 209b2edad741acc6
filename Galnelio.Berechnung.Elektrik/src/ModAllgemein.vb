''' <summary>
''' Allgemeine Rechenhilfen.
''' </summary>
Public Module ModAllgemein

    ''' <summary>
    ''' Wert bei einer Temperatur aus dem Wert bei der Bezugstemperatur und dem absoluten
    ''' Temperaturkoeffizienten: Wert + TK·(T - T_Bezug).
    ''' </summary>
    Public Function getTemperaturabhaenigenWert(p_Wert As Double, p_TK_ProK As Double, p_Temperatur_C As Double, p_Bezugstemperatur_C As Double) As Double
        Return p_Wert + p_TK_ProK * (p_Temperatur_C - p_Bezugstemperatur_C)
    End Function

End Module

''' <summary>
''' Umrechnung des Verschiebungsfaktors.
''' </summary>
Public Module CosPhiHelper

    ''' <summary>
    ''' Wirkleistungsanteil der Scheinleistung, |cos phi|; das Vorzeichen (induktiv/kapazitiv) zählt
    ''' nicht. Ein Wert außerhalb von 0 bis 1 (oder 0) gilt als 1.
    ''' </summary>
    Public Function lambdaWinkel(p_VerschiebungsFaktor As Double) As Double
        Dim betrag As Double = Math.Abs(p_VerschiebungsFaktor)
        If betrag = 0 OrElse betrag > 1 Then Return 1
        Return betrag
    End Function

End Module

''' <summary>
''' Aufteilung der Dächer auf die MPP-Tracker eines Wechselrichters.
''' </summary>
Public Module DachMpptVerteilung

    ''' <summary>
    ''' Alle Zuordnungen eines Dachindex zu jedem MPP-Tracker, je Zuordnung die Dachindizes der
    ''' Tracker mit ";" getrennt, z. B. für 2 Tracker und 2 Dächer "0;0", "0;1", "1;0", "1;1".
    ''' </summary>
    Public Function getDachMPPTVerteilung(p_AnzahlMPPTracker As Integer, p_AnzahlDaecher As Integer) As List(Of String)
        Dim verteilungen As New List(Of String)
        If p_AnzahlMPPTracker <= 0 OrElse p_AnzahlDaecher <= 0 Then Return verteilungen
        Dim index(p_AnzahlMPPTracker - 1) As Integer
        Do
            verteilungen.Add(String.Join(";", index))
            Dim stelle As Integer = p_AnzahlMPPTracker - 1
            Do While stelle >= 0
                index(stelle) += 1
                If index(stelle) < p_AnzahlDaecher Then Exit Do
                index(stelle) = 0
                stelle -= 1
            Loop
            If stelle < 0 Then Exit Do
        Loop
        Return verteilungen
    End Function

End Module

''' <summary>
''' Leistungsverhältnis zwischen Generator und Wechselrichter aus einer Simulation.
''' </summary>
Public Module Leistungsverhaeltnis

    ''' <summary>
    ''' Höchste DC-Leistung des Generators in W über alle Zeitschritte: je Tracker
    ''' P = Leistung·E·(1 + TK/P_Modul·(T_Modul - 25 °C)), mit E als Einstrahlung je Stunde in
    ''' kWh/m² (also kW/m²), P_Modul = eta_STC·1000 W/m²·Modulfläche und der Modultemperatur aus
    ''' Umgebungstemperatur und Montageart. Die Tracker werden je Zeitschritt summiert.
    ''' </summary>
    ''' <param name="p_Einstrahlung_kWhproQm">Je Tracker die Einstrahlung je Zeitschritt (Stunde).</param>
    ''' <param name="p_UmgebungsTemperatur_C">Je Tracker die Umgebungstemperatur je Zeitschritt.</param>
    ''' <param name="p_TK_Pmpp_WproK">Je Tracker der Temperaturkoeffizient der Modulleistung in W/K.</param>
    ''' <param name="p_ETA_STC_Absolut">Je Tracker der Modulwirkungsgrad bei STC.</param>
    ''' <param name="p_ModulFlaeche_Qm">Je Tracker die Fläche eines Moduls in m².</param>
    ''' <param name="p_GeneratorInstallation">Je Tracker die Montageart.</param>
    ''' <param name="p_Leistung_kW">Je Tracker die Generatorleistung bei STC in kW.</param>
    Public Function getMaxLeistungAnGenerator(p_Einstrahlung_kWhproQm As List(Of List(Of Double)),
                                              p_UmgebungsTemperatur_C As List(Of List(Of Double)),
                                              p_TK_Pmpp_WproK As List(Of Double),
                                              p_ETA_STC_Absolut As List(Of Double),
                                              p_ModulFlaeche_Qm As List(Of Double),
                                              p_GeneratorInstallation As List(Of generatroInstallation),
                                              p_Leistung_kW As List(Of Double)) As Double
        If p_Einstrahlung_kWhproQm Is Nothing OrElse p_Einstrahlung_kWhproQm.Count = 0 Then Return 0
        Dim anzahlTracker As Integer = p_Einstrahlung_kWhproQm.Count
        Dim anzahlSchritte As Integer = p_Einstrahlung_kWhproQm.Min(Function(l) l.Count)
        Dim maximum As Double = 0

        For t As Integer = 0 To anzahlSchritte - 1
            Dim summe As Double = 0
            For j As Integer = 0 To anzahlTracker - 1
                Dim e As Double = p_Einstrahlung_kWhproQm(j)(t)
                If e <= 0 Then Continue For
                Dim modulleistung_W As Double = p_ETA_STC_Absolut(j) * 1000 * p_ModulFlaeche_Qm(j)
                Dim tk_ProK As Double = If(modulleistung_W > 0, p_TK_Pmpp_WproK(j) / modulleistung_W, 0)
                Dim umgebung As Double = If(t < p_UmgebungsTemperatur_C(j).Count, p_UmgebungsTemperatur_C(j)(t), 25)
                Dim modulTemperatur As Double = PVModul.GetModulTemperatur(e * 1000, umgebung, p_GeneratorInstallation(j), 1000)
                summe += p_Leistung_kW(j) * 1000 * e * (1 + tk_ProK * (modulTemperatur - 25))
            Next
            maximum = Math.Max(maximum, summe)
        Next
        Return maximum
    End Function

End Module
