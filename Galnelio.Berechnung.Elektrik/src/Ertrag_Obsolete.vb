' Computes the energy yield of a PV system from per-string frequency counts grouped by irradiance,
' with one bin for each W/m² starting at 1. For each bin, it models each string's MPP voltage and
' current from the module data and the temperature. It then applies voltage-window clipping, DC
' losses and current limits, and stores the per-string results in the returned object. Next, the
' string powers are summed and clipped to the inverter's DC limit. The sum is converted to AC with
' a load-dependent efficiency, limited on the AC side, and shared back to the strings in
' proportion to their power to build the total yield. Setting Simulation.m_Stop makes the function
' return Nothing at its check points.
Option Strict On
Option Explicit On
Imports Galnelio.Ertragsberechnung.Surrounding
Imports Galnelio.Typ

Imports Galnelio.Teknik

Partial Public Module Ertrag_Obsolete

#Region "C Ertrag XML Daten V2"

    ''' <summary>
    ''' Zu übergebende Parameter aus der Simulation
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    <Obsolete("Diese Funktion bitte nicht mehr verwenden,nur für testzwecke")>
  Public Function getErtrag_test(ByVal p_Haufigkeiten As List(Of List(Of Integer)),
                                 ByVal p_Temperaturen_Celsius As List(Of List(Of Double)),
                                 ByVal p_generatroInstallation As List(Of Simulation.GeneratroInstallation),
                                 ByVal p_wiring As List(Of String),
                                 ByVal p_WR_effectivepowerInputDC_W As Double,
                                 ByVal p_WR_MaxPowerInputDC_W As Double,
                                 ByVal p_WR_effectivepowerOutputAC_W As Double,
                                 ByVal p_WR_efficiencycurves As List(Of String),
                                 ByVal p_WR_MaxEfficiency_Percent As Double,
                                 ByVal p_WR_EuroEfficiency_Percent As Double,
                                 ByVal p_WR_UmppMin As Double,
                                 ByVal p_WR_UmppMAX As Double,
                                 ByVal p_WR_IdcMax As List(Of Double),
                                 ByVal p_PV_tensionMpp_V As List(Of Double),
                                 ByVal p_PV_tensionOC_V As List(Of Double),
                                 ByVal p_PV_currentMpp_A As List(Of Double),
                                 ByVal p_PV_currentSC_A As List(Of Double),
                                 ByVal p_PV_temperaturecoefficientTensionMpp_VproK As List(Of Double),
                                 ByVal p_PV_temperaturecoefficientTensionOC_VproK As List(Of Double),
                                 ByVal p_PV_temperaturecoefficientcurrentMpp_AproK As List(Of Double),
                                 ByVal p_PV_temperaturecoefficientcurrentSC_AproK As List(Of Double),
                                 ByVal p_PV_Celltechnology As List(Of Simulation.Celltechnology),
                                 ByVal p_tensionlosses1_DC As Double,
                                 ByVal p_tensionlosses2_DC As Double,
                                 ByVal p_currentMissMatchFaktor_DC As Double,
                                 ByVal p_globalEnergylossesStart_AC As Double,
                                 ByVal p_globalEnergylossesEnd_AC As Double,
                                 ByVal p_ZeitschrittEinheit_Minuten As Double,
                                 ByVal p_LimitOutputPower_AC As Double,
                                 ByVal p_CosPhi As Double,
                                 ByVal p_TemperaturUmrechnenAufModulTemperatur As Boolean,
                                 Optional ByRef p_DebugString As String = "",
                                 Optional ByVal p_FuelleDebugString As Boolean = False) As Galnelio.Berechnung.Elektrik.Ertragsberechnung.[Interface].Zeitschritte.IErtragRueckgabe
    '
    'DC-Modul Ertrag Berechnung
    '
    Simulation.m_Stop = False

    Dim empty2Wechselrichterkurvenliste As Galnelio.Data.WechselrichterKurvenListe
    Dim wr_Pdcmptmax_W As Double
    Dim anzModuleinSerieArray(p_wiring.Count - 1) As Double
    Dim annualEnergylosses As Double
    Dim ZellenanzahlJeModul As Integer
    ' Holds one MppTErgebnis per string and the system's total Ertrag_kWh. Each MppTErgebnis has
    ' Umpp, Impp and Pmpp arrays indexed by irradiance bin, plus its own Ertrag_kWh.
    Dim ErtragRueckgabe As New Galnelio.Ertragsberechnung.Zeitschritte.Rueckgabe

    annualEnergylosses = (p_globalEnergylossesEnd_AC - p_globalEnergylossesStart_AC) / 1000
    empty2Wechselrichterkurvenliste = New Galnelio.Data.WechselrichterKurvenListe
    ' The inverter curves are passed as a single list entry built from the given strings.
    ' getWirkungsgrad_prozent receives this list together with the load and the voltage.
    empty2Wechselrichterkurvenliste.Add(p_WR_efficiencycurves.ToArray())
    ' The DC power limit is scaled by the absolute power factor, so cos phi of -0.9 and 0.9 give
    ' the same limit, and 6000 W at 0.9 gives 5400 W. A value of 0 leaves DC power unclipped
    ' further down.
    wr_Pdcmptmax_W = p_WR_MaxPowerInputDC_W * Math.Abs(p_CosPhi)

    ' Without frequency data there is nothing to weigh, so the caller gets Nothing rather than an
    ' empty result.
    If p_Haufigkeiten Is Nothing Then
        Return Nothing
    End If

    Dim auslastung_Prozent As Single
    Dim leistungDC_W As Double
    Dim globalerVerlustfaktor As Double
    Dim einstrahlung_Wm2 As Integer
    Dim summePmpp_W As Double
    Dim zaehler As Integer
    Dim haufigkeitenJeString As List(Of Integer)
    Dim leistungAC_begrenzt_W As Double
    Dim leistungAC_W As Double
    Dim maxUmpp_V As Double
    Dim modulTemperatur_Celsius As Double
    Dim Umpp_String_V As Double
    Dim Umpp_String_Verluste_V As Double
    Dim Impp_Sta_nImpp_Modul_A As Double
    Dim avgUmppProZeitschritt As Double
    Dim Umpp_Modul_V As Double
    Dim wirkungsgrad_Prozent As Double
    Dim anzModuleInSerie As Integer
    Dim anzStringsParallel As Integer
    Dim Diodenfaktorn As Double
    Dim stringIndex As Integer
    Dim Serienwiederstand_Rs As Double
    Dim temperaturkoef_C0 As Double
    Dim zugrundeliegendeTemperatur_Celsius As Double
    Dim ergebnis As Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis
    Dim iteration As Integer
    Dim i As Integer

    ' The loop variable is the irradiance in W/m², and minus one it is the index into every
    ' per-bin list. All frequency lists must therefore be at least as long as the first string's
    ' list. Example: position 499 holds the count for 500 W/m².
    For einstrahlung_Wm2 = 1 To p_Haufigkeiten(0).Count
        Umpp_Modul_V = 0
        Impp_Sta_nImpp_Modul_A = 0
        modulTemperatur_Celsius = 0
        Umpp_String_V = 0
        Umpp_String_Verluste_V = 0
        avgUmppProZeitschritt = 0
        haufigkeitenJeString = New List(Of Integer)
        wirkungsgrad_Prozent = 0
        leistungDC_W = 0
        leistungAC_W = 0
        leistungAC_begrenzt_W = 0
        zaehler = 0

        ' Low-irradiance loss factor, logarithmic in irradiance relative to 10000 W/m². Example
        ' with start 0.01 and end 1.0 at 500 W/m²: 0.01 × ln(0.05) + 1 ≈ 0.970. From 1000 W/m² on,
        ' it is forced to 1.
        globalerVerlustfaktor = p_globalEnergylossesStart_AC * Math.Log(einstrahlung_Wm2 / 10000) + p_globalEnergylossesEnd_AC
        If einstrahlung_Wm2 >= 1000 Then
            globalerVerlustfaktor = 1
        End If

        For stringIndex = 0 To p_wiring.Count - 1
            ' Result objects are created during the first bin only and are sized to the number of
            ' bins, so later bins write into the same arrays.
            If ErtragRueckgabe.MppTErgebnis.Count < stringIndex + 1 Then
                ErtragRueckgabe.MppTErgebnis.Add(New Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis(p_Haufigkeiten(0).Count))
            End If
            ' Rebuilt for each bin, so that position stringIndex holds this string's count for the
            ' current irradiance. The distribution loop at the end reads it by the same index.
            haufigkeitenJeString.Add(p_Haufigkeiten(stringIndex)(einstrahlung_Wm2 - 1))

            ' The cell count comes from this string's open-circuit voltage divided by 0.6. Example:
            ' 36 V gives 60.
            ZellenanzahlJeModul = CInt(p_PV_tensionOC_V(stringIndex) / 0.6)
            Diodenfaktorn = 0
            temperaturkoef_C0 = 0
            Serienwiederstand_Rs = 0

            ' The diode factor comes first because the temperature coefficient and series
            ' resistance calls below both take it as input. The Decimal constants are positional
            ' and their order differs between the three calls, so each call must match its
            ' callee's signature.
            Diodenfaktorn = CDbl(PVModul.getdiodenfaktor_n(p_PV_Celltechnology(stringIndex),
                                                          ZellenanzahlJeModul,
                                                          CDec(p_PV_tensionOC_V(stringIndex)),
                                                          CDec(p_PV_currentSC_A(stringIndex)),
                                                          CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(stringIndex)),
                                                          CDec(p_PV_temperaturecoefficientTensionMpp_VproK(stringIndex)),
                                                          0.00000000000000000018D,
                                                          0.0000000000000000001602D,
                                                          298.15D,
                                                          0.00000000000000000000001381D))

            temperaturkoef_C0 = CDbl(PVModul.gettemperaturkoef_C0(p_PV_Celltechnology(stringIndex),
                                                                 ZellenanzahlJeModul,
                                                                 CDec(p_PV_tensionOC_V(stringIndex)),
                                                                 CDec(p_PV_currentSC_A(stringIndex)),
                                                                 CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(stringIndex)),
                                                                 CDec(p_PV_temperaturecoefficientTensionMpp_VproK(stringIndex)),
                                                                 CDec(Diodenfaktorn),
                                                                 0.0000000000000000001602D,
                                                                 298.15D,
                                                                 0.00000000000000000000001381D,
                                                                 0.00000000000000000018D))

            ' The series resistance call also receives the MPP voltage and MPP current, which the
            ' other two calls do not get.
            Serienwiederstand_Rs = CDbl(PVModul.getserienwiderstand_Rs(p_PV_Celltechnology(stringIndex),
                                                                      ZellenanzahlJeModul,
                                                                      CDec(p_PV_tensionOC_V(stringIndex)),
                                                                      CDec(p_PV_tensionMpp_V(stringIndex)),
                                                                      CDec(p_PV_currentSC_A(stringIndex)),
                                                                      CDec(p_PV_currentMpp_A(stringIndex)),
                                                                      CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(stringIndex)),
                                                                      CDec(p_PV_temperaturecoefficientTensionMpp_VproK(stringIndex)),
                                                                      CDec(Diodenfaktorn),
                                                                      0.00000000000000000018D,
                                                                      0.0000000000000000001602D,
                                                                      298.15D,
                                                                      0.00000000000000000000001381D))

            ' Wiring text has the form "parallel;series", so "2;14" means 2 parallel rows of 14
            ' modules each. A non-numeric part makes CInt throw.
            anzStringsParallel = CInt(p_wiring(stringIndex).Split(";"c)(0))
            anzModuleInSerie = CInt(p_wiring(stringIndex).Split(";"c)(1))

            If Simulation.m_Stop Then
                Return Nothing
            End If

            ' Default temperature used when no value exists for this string and bin.
            zugrundeliegendeTemperatur_Celsius = 25

            If Simulation.m_Stop Then
                Return Nothing
            End If

            ' Temperature data is optional. A null list, or one shorter than the current
            ' irradiance, keeps the 25 °C default.
            If p_Temperaturen_Celsius IsNot Nothing AndAlso p_Temperaturen_Celsius(stringIndex).Count >= einstrahlung_Wm2 Then
                zugrundeliegendeTemperatur_Celsius = p_Temperaturen_Celsius(stringIndex)(einstrahlung_Wm2 - 1)
            End If

            ' When the flag is set, the given temperature is converted to a module temperature
            ' using irradiance, the string's installation and the reference value 1000. Otherwise
            ' it is used as the module temperature directly.
            If p_TemperaturUmrechnenAufModulTemperatur Then
                modulTemperatur_Celsius = PVModul.GetModulTemperatur(einstrahlung_Wm2, zugrundeliegendeTemperatur_Celsius, p_generatroInstallation(stringIndex), 1000.0)
            Else
                modulTemperatur_Celsius = zugrundeliegendeTemperatur_Celsius
            End If

            ' Module MPP voltage from the parameters derived above at the current module
            ' temperature and irradiance. The constants have the same values as the Decimal ones
            ' above, plus the extra arguments 10000, 273.15, 25 and 1000.
            Umpp_Modul_V = PVModul.getUmpp2_V_Double(modulTemperatur_Celsius,
                                                     einstrahlung_Wm2,
                                                     p_PV_Celltechnology(stringIndex),
                                                     ZellenanzahlJeModul,
                                                     p_PV_tensionOC_V(stringIndex),
                                                     p_PV_tensionMpp_V(stringIndex),
                                                     p_PV_currentSC_A(stringIndex),
                                                     p_PV_currentMpp_A(stringIndex),
                                                     p_PV_temperaturecoefficientcurrentMpp_AproK(stringIndex),
                                                     p_PV_temperaturecoefficientTensionMpp_VproK(stringIndex),
                                                     Diodenfaktorn,
                                                     temperaturkoef_C0,
                                                     Serienwiederstand_Rs,
                                                     10000.0,
                                                     1.8E-19,
                                                     1.602E-19,
                                                     298.15,
                                                     273.15,
                                                     25.0,
                                                     1000.0,
                                                     1.381E-23)

            ' Module MPP current is computed in Decimal and converted back. It is based on the
            ' rated MPP current, its temperature coefficient and the reference values 25 and 1000.
            Impp_Sta_nImpp_Modul_A = CDbl(PVModul.getIMpp_A(CDec(modulTemperatur_Celsius),
                                                            CDec(einstrahlung_Wm2),
                                                            CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(stringIndex)),
                                                            CDec(p_PV_currentMpp_A(stringIndex)),
                                                            25D,
                                                            1000D))

            ' A string voltage at or above the maximum is held at UmppMAX and the current is
            ' rescaled so the power stays the same. Example: 30 V x 20 modules = 600 V at 8 A
            ' becomes 500 V at 9.6 A. DC voltage losses and mismatch are not applied in this branch.
            If Umpp_Modul_V * anzModuleInSerie >= p_WR_UmppMAX Then
                Umpp_String_V = p_WR_UmppMAX
                Impp_Sta_nImpp_Modul_A = Umpp_Modul_V * anzModuleInSerie * Impp_Sta_nImpp_Modul_A / p_WR_UmppMAX
                ErtragRueckgabe.MppTErgebnis(stringIndex).Umpp_V(einstrahlung_Wm2 - 1) = p_WR_UmppMAX
                ErtragRueckgabe.MppTErgebnis(stringIndex).Impp_A(einstrahlung_Wm2 - 1) = Impp_Sta_nImpp_Modul_A * anzStringsParallel
            Else
                Umpp_String_V = Umpp_Modul_V * anzModuleInSerie
                ' Both DC voltage losses grow with the square of irradiance relative to 1000 W/m².
                ' Example at 500 W/m² with losses 0.02 and 0: the factor is 1 − 0.25 × 0.02 =
                ' 0.995, so 600 V becomes 597 V. The result is still capped at UmppMAX.
                Umpp_String_Verluste_V = Umpp_String_V * (1 - einstrahlung_Wm2 / 1000 * (einstrahlung_Wm2 / 1000) * p_tensionlosses1_DC) * (1 - einstrahlung_Wm2 / 1000 * (einstrahlung_Wm2 / 1000) * p_tensionlosses2_DC)
                ErtragRueckgabe.MppTErgebnis(stringIndex).Umpp_V(einstrahlung_Wm2 - 1) = Math.Min(Umpp_String_Verluste_V, p_WR_UmppMAX)
                ' Current is multiplied by the parallel count and reduced by the mismatch factor.
                ' For example, 8 A × 2 with a factor of 0.02 gives 15.68 A.
                ErtragRueckgabe.MppTErgebnis(stringIndex).Impp_A(einstrahlung_Wm2 - 1) = Impp_Sta_nImpp_Modul_A * anzStringsParallel * (1 - p_currentMissMatchFaktor_DC)
            End If

            ' After either branch, the current is capped at the inverter's DC current limit, taken
            ' per string from p_WR_IdcMax by the same index.
            ErtragRueckgabe.MppTErgebnis(stringIndex).Impp_A(einstrahlung_Wm2 - 1) = Math.Min(ErtragRueckgabe.MppTErgebnis(stringIndex).Impp_A(einstrahlung_Wm2 - 1), p_WR_IdcMax(stringIndex))
            ErtragRueckgabe.MppTErgebnis(stringIndex).Pmpp_W(einstrahlung_Wm2 - 1) = ErtragRueckgabe.MppTErgebnis(stringIndex).Umpp_V(einstrahlung_Wm2 - 1) * ErtragRueckgabe.MppTErgebnis(stringIndex).Impp_A(einstrahlung_Wm2 - 1)

            ' Per-string yield weighs power by frequency and loss factor, converts time steps to
            ' hours and W to kW, and applies the Euro efficiency rather than the load-dependent
            ' curve. Example: 4000 W × 10 steps × 1.0, with 15-minute steps and 96 %, gives 40000
            ' / 4 / 1000 × 0.96 = 9.6 kWh.
            ErtragRueckgabe.MppTErgebnis(stringIndex).Ertrag_kWh += ErtragRueckgabe.MppTErgebnis(stringIndex).Pmpp_W(einstrahlung_Wm2 - 1) * haufigkeitenJeString(stringIndex) * globalerVerlustfaktor / (60 / p_ZeitschrittEinheit_Minuten) / 1000 * p_WR_EuroEfficiency_Percent / 100
        Next

        ' Starting at 100 % lets the first load estimate use the raw DC power.
        wirkungsgrad_Prozent = 100
        maxUmpp_V = 0
        summePmpp_W = 0

        ' Collects the total DC power of all strings and the highest string voltage for this bin.
        ' The highest voltage feeds the efficiency lookup and decides whether the bin counts
        ' toward the total yield.
        For Each ergebnis In ErtragRueckgabe.MppTErgebnis
            summePmpp_W += ergebnis.Pmpp_W(einstrahlung_Wm2 - 1)
            If maxUmpp_V < ergebnis.Umpp_V(einstrahlung_Wm2 - 1) Then
                maxUmpp_V = ergebnis.Umpp_V(einstrahlung_Wm2 - 1)
            End If
        Next

        leistungDC_W = summePmpp_W
        ' Clipping applies to the sum only. The per-string powers are rescaled to it at the end of
        ' the bin.
        If wr_Pdcmptmax_W > 0 AndAlso summePmpp_W > wr_Pdcmptmax_W Then
            leistungDC_W = wr_Pdcmptmax_W
        End If

        auslastung_Prozent = 0
        ' Two passes are needed because the load depends on AC output, which in turn depends on
        ' efficiency. Example with 4000 W DC and 5000 W rated AC: the first load is 80 %. If the
        ' curve then gives 96 %, the second load is 4000 × 0.96 / 5000 × 100 = 76.8 %, and the
        ' efficiency for that load is the one used.
        For iteration = 0 To 1
            If Simulation.m_Stop Then
                Return Nothing
            End If
            auslastung_Prozent = CSng(leistungDC_W * (wirkungsgrad_Prozent / 100) / p_WR_effectivepowerOutputAC_W * 100)
            wirkungsgrad_Prozent = Wechselrichter.getWirkungsgrad_prozent(auslastung_Prozent, maxUmpp_V, empty2Wechselrichterkurvenliste, p_WR_EuroEfficiency_Percent / 100, p_WR_MaxEfficiency_Percent / 100)
        Next

        leistungAC_W = leistungDC_W * wirkungsgrad_Prozent / 100
        leistungAC_begrenzt_W = leistungAC_W
        ' The AC limit is also scaled by the absolute power factor, so 4000 W at 0.9 caps output
        ' at 3600 W. A limit of 0 disables it.
        If p_LimitOutputPower_AC > 0 AndAlso p_LimitOutputPower_AC * Math.Abs(p_CosPhi) < leistungAC_W Then
            leistungAC_begrenzt_W = p_LimitOutputPower_AC * Math.Abs(p_CosPhi)
        End If

        ' Bins where even the highest string voltage is below the inverter's minimum MPP voltage
        ' add nothing to the total yield, although the per-string yields were already added above.
        ' The sum check also keeps the divisions below from dividing by zero.
        If maxUmpp_V >= p_WR_UmppMin AndAlso summePmpp_W > 0 Then
            For i = 0 To ErtragRueckgabe.MppTErgebnis.Count - 1
                ' Limited AC power is shared out by each string's fraction of DC power and
                ' weighted with that string's frequency and the loss factor. Example: strings at
                ' 3000 W and 1000 W with 3600 W AC receive 2700 W and 900 W.
                ErtragRueckgabe.Ertrag_kWh += ErtragRueckgabe.MppTErgebnis(i).Pmpp_W(einstrahlung_Wm2 - 1) / summePmpp_W * leistungAC_begrenzt_W * haufigkeitenJeString(i) * globalerVerlustfaktor
                ' Stored string power is rescaled to the DC-clipped total, so the stored values
                ' for this bin add up to leistungDC_W.
                ErtragRueckgabe.MppTErgebnis(i).Pmpp_W(einstrahlung_Wm2 - 1) = ErtragRueckgabe.MppTErgebnis(i).Pmpp_W(einstrahlung_Wm2 - 1) / summePmpp_W * leistungDC_W
            Next
        End If
    Next

    ' Unlike the per-string yields, the total is converted only here. The sum of W × steps is
    ' divided by steps per hour and by 1000 to give kWh.
    ErtragRueckgabe.Ertrag_kWh = ErtragRueckgabe.Ertrag_kWh / (60 / p_ZeitschrittEinheit_Minuten) / 1000
    Return ErtragRueckgabe
  End Function

#End Region
End Module
