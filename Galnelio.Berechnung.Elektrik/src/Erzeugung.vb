''' <summary>Kenndaten eines PV-Moduls für die Abschätzung des Erzeugungslastgangs.</summary>
Public Class PvModulTechnischeDaten
    Public Property Flaeche_Qm As Double
    Public Property LeistungMPP_W As Double
    ''' <summary>Relativer Temperaturkoeffizient der Leistung (1/K, negativ).</summary>
    Public Property LeistungsKoeefizientPVModul_EinsProKelvin As Double
    Public Property WirkungsgradSTC_Absolut As Double
End Class

''' <summary>Ein Dach mit Modulanzahl und Wetterreihen (W/m² bzw. °C je Zeitschritt).</summary>
Public Class DachDaten
    Public ReadOnly Property PvModul As PvModulTechnischeDaten
    ''' <summary>
    ''' Multiplies the per-module power, so a value of 0 makes the roof contribute nothing.
    ''' </summary>
    Public ReadOnly Property Anazahl As Integer
    Public ReadOnly Property Einstrahlung_WproQm As List(Of Double)
    ''' <summary>
    ''' May be Nothing or shorter than the irradiance series, and missing steps fall back to 25 °C
    ''' ambient.
    ''' </summary>
    Public ReadOnly Property Temperatur_C As List(Of Double)
    Public ReadOnly Property Installation As generatroInstallation
    Public ReadOnly Property DachID As Integer

    Public Sub New(p_PvModul As PvModulTechnischeDaten, p_Anzahl As Integer, p_Einstrahlung_WproQm As List(Of Double),
                   p_Temperatur_C As List(Of Double), p_Installation As generatroInstallation, p_DachID As Integer)
        PvModul = p_PvModul
        Anazahl = p_Anzahl
        Einstrahlung_WproQm = p_Einstrahlung_WproQm
        Temperatur_C = p_Temperatur_C
        Installation = p_Installation
        DachID = p_DachID
    End Sub
End Class

''' <summary>
''' Erzeugungslastgang (W je Zeitschritt) mehrerer Dächer: Modulanzahl · Fläche · eta_STC · G ·
''' (1 + TK·(T_Modul - 25 °C)) · Systemfaktor, summiert; optional auf eine Einspeisegrenze begrenzt.
''' </summary>
Public Class ErzeugungslasgangAbschaetzung
    Private ReadOnly m_Daecher As List(Of DachDaten)
    Private ReadOnly m_Systemfaktor As Double
    Private ReadOnly m_MaximaleLeistung_W As Double
    Private ReadOnly m_ZeitschrittEinheitMinuten As Double
    ''' <summary>
    ''' Replaced by a new list on every Simuliere call.
    ''' </summary>
    Private m_Ergebnis As List(Of Double)

    ''' <param name="p_Systemfaktor">Anteil nach allen Verlusten (z. B. 0.8).</param>
    ''' <param name="p_MaximaleLeistung_W">Obergrenze der Leistung; 0 = keine.</param>
    Public Sub New(p_Daecher As List(Of DachDaten), p_Systemfaktor As Double, p_MaximaleLeistung_W As Double, p_ZeitschrittEinheitMinuten As Double)
        m_Daecher = p_Daecher
        m_Systemfaktor = p_Systemfaktor
        m_MaximaleLeistung_W = p_MaximaleLeistung_W
        m_ZeitschrittEinheitMinuten = p_ZeitschrittEinheitMinuten
    End Sub

    Public Sub Simuliere()
        Dim ergebnis As New List(Of Double)
        ' Without roofs, the result is an empty list rather than Nothing.
        If m_Daecher Is Nothing OrElse m_Daecher.Count = 0 Then
            m_Ergebnis = ergebnis
            Return
        End If
        ' The step count is the shortest irradiance series. For example, 8760 and 8784 values give
        ' 8760 steps, and a roof with Nothing irradiance gives none at all.
        Dim anzahl As Integer = m_Daecher.Min(Function(d) If(d.Einstrahlung_WproQm Is Nothing, 0, d.Einstrahlung_WproQm.Count))
        For t As Integer = 0 To anzahl - 1
            Dim summe As Double = 0
            For Each dach As DachDaten In m_Daecher
                Dim g As Double = dach.Einstrahlung_WproQm(t)
                ' Non-positive irradiance adds no power and skips the temperature calculation.
                If g <= 0 Then Continue For
                Dim umgebung As Double = If(dach.Temperatur_C IsNot Nothing AndAlso t < dach.Temperatur_C.Count, dach.Temperatur_C(t), 25)
                Dim modul As Double = PVModul.GetModulTemperatur(g, umgebung, dach.Installation, 1000)
                ' Worked example: 10 modules × 1.7 m² × 0.2 × 800 W/m² = 2720 W. With a
                ' coefficient of -0.004 and a module temperature of 45 °C, the factor is 0.92,
                ' giving 2502.4 W, and × 0.8 gives 2001.92 W.
                summe += dach.Anazahl * dach.PvModul.Flaeche_Qm * dach.PvModul.WirkungsgradSTC_Absolut * g *
                         (1 + dach.PvModul.LeistungsKoeefizientPVModul_EinsProKelvin * (modul - 25)) * m_Systemfaktor
            Next
            ' A strongly negative temperature term could make the sum negative, so it is clamped
            ' to 0.
            summe = Math.Max(0, summe)
            ' Caps each step only when a positive limit is set. With a limit of 1500, the 2001.92
            ' W above becomes 1500 W.
            If m_MaximaleLeistung_W > 0 Then summe = Math.Min(summe, m_MaximaleLeistung_W)
            ergebnis.Add(summe)
        Next
        m_Ergebnis = ergebnis
    End Sub

    ''' <summary>Erzeugung je Zeitschritt in W; Nothing, bis Simuliere gelaufen ist.</summary>
    Public Function GetErgebnis() As List(Of Double)
        ' Returns the stored list itself, so changes by the caller show up here.
        Return m_Ergebnis
    End Function
End Class
