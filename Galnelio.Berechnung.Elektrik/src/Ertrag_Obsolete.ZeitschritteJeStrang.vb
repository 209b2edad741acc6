' Estimates photovoltaic yield one time step at a time for several string groups that feed one
' shared inverter, through two overloads marked obsolete that follow the same steps. For each time
' step, every wiring entry goes through the same chain: a module temperature, an MPP voltage and
' current, scaling by the wiring counts, the inverter's voltage and current limits, and an
' addition to that entry's own energy sum. The summed DC power then passes a DC power cap, a
' two-pass inverter efficiency lookup and an optional AC limit, and the result is shared back onto
' the strings. Everything collects in one Rueckgabe object that holds one MppTErgebnis per wiring
' entry. The shared Simulation.m_Stop flag is cleared on entry and aborts a run by returning
' Nothing.
Imports Galnelio.Berechnung.Elektrik.Ertragsberechnung.Interface.Zeitschritte

Partial Public Module Ertrag_Obsolete
#Region "Funktionen"
    ''' <summary>
    ''' This overload can switch between the PVModulModell calculation and the diode-parameter
    ''' functions of PVModul through p_JakobsModellVerwenden. The model lists are indexed per wiring
    ''' entry, like the other per-string lists. It returns Nothing when irradiance is missing, when
    ''' a stop is requested or when any exception occurs, so callers must check the result.
    ''' </summary>
    <Obsolete("Diese Funktion bitte nicht mehr verwenden, andere Überladung verwenden")>
    Public Function getErtragZeitschritteMD(p_Temperaturen_Celsius As List(Of List(Of Double)), p_GesamtStrahlung_WproQm As List(Of List(Of Double)), p_DiffusStrahlung_WproQm As List(Of List(Of Double)), p_ReflektierteStrahlung_WproQm As List(Of List(Of Double)), p_generatroInstallation As List(Of Simulation.GeneratroInstallation), p_wiring As List(Of String), p_WR_effectivepowerInputDC_W As Double, p_WR_MaxPowerInputDC_W As Double, p_WR_effectivepowerOutputAC_W As Double, p_WR_efficiencycurves As List(Of String), p_WR_MaxEfficiency_Percent As Double, p_WR_EuroEfficiency_Percent As Double, p_WR_UmppMin As List(Of Double), p_WR_UmppMAX As List(Of Double), p_WR_IdcMax As List(Of Double), p_WR_UStartMin As Double, p_PV_tensionMpp_V As List(Of Double), p_PV_tensionOC_V As List(Of Double), p_PV_currentMpp_A As List(Of Double), p_PV_currentSC_A As List(Of Double), p_PV_temperaturecoefficientTensionMpp_VproK As List(Of Double), p_PV_temperaturecoefficientTensionOC_VproK As List(Of Double), p_PV_temperaturecoefficientcurrentMpp_AproK As List(Of Double), p_PV_temperaturecoefficientcurrentSC_AproK As List(Of Double), p_PV_Celltechnology As List(Of Simulation.Celltechnology), p_tensionlosses1_DC As Double, p_tensionlosses2_DC As Double, p_currentMissMatchFaktor_DC As Double, p_globalEnergylosses_AC As Double, p_ZeitschrittEinheit_Minuten As Double, p_LimitOutputPower_AC As Double, p_CosPhi As Double, p_ErtragsFaktor As List(Of Double), p_JakobsModellVerwenden As Boolean, ByVal p_PVModulModellModulKonstanten As List(Of PVModulModell.PVModulModellModulKonstanten), ByVal p_PVModulModellTechnischeDaten As List(Of PVModulModell.PVModulModellTechnischeDaten), Optional ByVal p_LambertTabelle As List(Of Ertragsberechnung.Zeitschritte.Data.Punkt) = Nothing, Optional ByRef p_DebugString As String = "", Optional p_FuelleDebugString As Boolean = False) As Galnelio.Berechnung.Elektrik.Ertragsberechnung.Interface.Zeitschritte.IErtragRueckgabe
        ' Resets the shared stop flag, so a stop requested before this call does not abort it.
        ' Only a request set while the loops run ends the call.
        Simulation.m_Stop = False
        Dim v_WKL As Galnelio.Data.WechselrichterKurvenListe
        Dim v_WKL_Pmax_W As Double
        Dim v_Stringmenge As Integer
        Dim v_WirkungsgradTemp_prozent As Double
        ' Result object. Its Ertrag_kWh collects the shared AC output in watts per step until the
        ' final conversion, while each MppTErgebnis keeps per-step Umpp, Impp and Pmpp arrays plus
        ' its own energy sum.
        Dim v_Ertrag_rueck As Galnelio.Ertragsberechnung.Zeitschritte.Rueckgabe

        Dim v_ZS As Integer
        Dim v_W As Single
        Dim v_Ac As Double
        Dim v_Ac2 As Double
        Dim v_Pac1 As Double

        '.
        Dim v_Stringmenge_molex As Integer
        ' Both counts come from the wiring text "a;b". The first field multiplies the string
        ' current and the second multiplies the module voltage, so "2;10" with 35 V and 8 A per
        ' module gives 350 V and 16 A. A text without a semicolon throws during parsing, and the
        ' call then returns Nothing.
        Dim v_Stringmenge_Reihenschaltung As Integer
        '.
        Dim v_I_max As Double
        Dim v_factor_n As Double
        Dim v_factor_C0 As Double
        Dim v_Rs_Ohm As Double

        'Zum Bestimemn der Umpp
        Dim v_Umpp_temp_V As Double
        Dim v_Umpp_temp_V_StringLeistung As Double
        Dim v_Umpp_temp_V_WR_Temp As Double
        Dim v_Umpp_V As Double

        Dim v_AnlagenID As Integer

        'Für die Berechnung der Umpp
        Dim v_Umpp1_V As Double

        Dim v_UmppProStringMax_V As Double

        ' Only counts the passes of the efficiency loop below.
        Dim v_SommerzeitModul As Integer

        Dim v_PacMax_W As Double
        Dim v_AnteilFaktor As Double
        Dim v_PVModulModell As Galnelio.Berechnung.Elektrik.PVModulModell.PVModulModellBerechnung
        Dim v_PVModulModellVariablen As Galnelio.Berechnung.Elektrik.PVModulModell.PVModulModellVariablen
        Dim v_StopWatch As Stopwatch

        Try
            v_Ertrag_rueck = New Galnelio.Ertragsberechnung.Zeitschritte.Rueckgabe


            'Holen der Wechselrichterdaten
            v_WKL = New Galnelio.Data.WechselrichterKurvenListe
            ' All efficiency curve strings go into one curve list, which the efficiency lookup
            ' reads for every time step.
            v_WKL.Add(p_WR_efficiencycurves.ToArray)

            ' The DC power cap is scaled by the absolute power factor, so 6000 W at cosφ −0.95
            ' gives 5700 W. A value of zero or less disables the cap further down.
            v_WKL_Pmax_W = p_WR_MaxPowerInputDC_W * Math.Abs(p_CosPhi)

            ' Missing irradiance ends the call with Nothing before any result is filled.
            If (p_GesamtStrahlung_WproQm Is Nothing) Then
                Return Nothing
            Else

                'Die v_Max Strahlungswerte die für einen Tag zur Verfügung stehen gehen. (Zeitschritte des Tages)
                For v_ZS = 0 To p_GesamtStrahlung_WproQm(0).Count - 1
                    ' Per-step totals restart from zero here. The per-entry energy sums in
                    ' MppTErgebnis are never reset and keep growing across steps.
                    v_WirkungsgradTemp_prozent = 0.0
                    v_Ac = 0.0
                    v_Ac2 = 0.0
                    v_PacMax_W = 0.0

                    'Solarmodul
                    'Alle Module des Moduls durcharbeiten
                    'Die v_Max Anzahl der Module des entsprechenden Plans durchlaufen 
                    For v_AnlagenID = 0 To p_wiring.Count - 1

                        ' Each wiring entry is one string group, and its index selects the
                        ' matching item in every per-string parameter list, so all those lists
                        ' must be at least as long as p_wiring. The per-entry values are reset so
                        ' nothing carries over from the previous entry.
                        v_Umpp_V = 0.0
                        v_I_max = 0.0
                        v_Umpp_temp_V_StringLeistung = 0.0
                        v_Umpp1_V = 0.0
                        v_Umpp_temp_V = 0.0

                        ' Result slots are created on the first time step only, sized by this
                        ' entry's irradiance count. From then on MppTErgebnis holds exactly one
                        ' item per wiring entry, in wiring order.
                        If v_Ertrag_rueck.MppTErgebnis.Count < (v_AnlagenID + 1) Then
                            v_Ertrag_rueck.MppTErgebnis.Add(New Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis(p_GesamtStrahlung_WproQm(v_AnlagenID).Count))
                        End If

                        'Initialisierung der Anzahl in Reihe (Zellen je Modul dieses Strings)
                        v_Stringmenge = CInt(p_PV_tensionOC_V(v_AnlagenID) / 0.6)
                        ' The cell count just above is Voc divided by 0.6, rounded by CInt, so
                        ' 37.8 V gives 63. The three diode parameters are reset, so the
                        ' module-model path leaves them at zero.
                        v_factor_n = 0.0
                        v_factor_C0 = 0.0
                        v_Rs_Ohm = 0.0

                        ' Diode factor, temperature coefficient and series resistance are only
                        ' needed by the PVModul path. They build on one another: C0 and Rs both
                        ' take the freshly computed n.
                        If Not p_JakobsModellVerwenden Then
                            'Dioden Faktor berechnen
                            v_factor_n = PVModul.getdiodenfaktor_n(p_PV_Celltechnology(v_AnlagenID), v_Stringmenge, p_PV_tensionOC_V(v_AnlagenID), p_PV_currentSC_A(v_AnlagenID), p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID), p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID), 1.8E-19D, 1.602E-19D, 298.15D, 1.381E-23D)
                            v_factor_C0 = PVModul.gettemperaturkoef_C0(p_PV_Celltechnology(v_AnlagenID), v_Stringmenge, p_PV_tensionOC_V(v_AnlagenID), p_PV_currentSC_A(v_AnlagenID), p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID), p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID), v_factor_n, 1.602E-19D, 298.15D, 1.381E-23D, 1.8E-19D)
                            v_Rs_Ohm = PVModul.getserienwiderstand_Rs(p_PV_Celltechnology(v_AnlagenID), v_Stringmenge, p_PV_tensionOC_V(v_AnlagenID), p_PV_tensionMpp_V(v_AnlagenID), p_PV_currentSC_A(v_AnlagenID), p_PV_currentMpp_A(v_AnlagenID), p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID), p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID), v_factor_n, 1.8E-19D, 1.602E-19D, 298.15D, 1.381E-23D)
                        End If

                        'Bestimmen der Anzahl der Module in Reihe
                        v_Stringmenge_molex = CInt(p_wiring(v_AnlagenID).Split(";")(0))

                        'Bestimmen der Anzahl der Reihen des Strings
                        v_Stringmenge_Reihenschaltung = CInt(p_wiring(v_AnlagenID).Split(";")(1))

                        ' Stop checken, ob der Benutzer 
                        If (Simulation.m_Stop = True) Then
                            ' The stop flag is checked for every entry of every step, so an abort
                            ' takes effect within one entry.
                            Return Nothing
                        End If
                        v_Umpp_temp_V_WR_Temp = 25.0
                        If (Simulation.m_Stop = True) Then
                            Return Nothing
                        End If
                        ' A temperature list without an entry for this time step keeps 25 °C.
                        If (Not p_Temperaturen_Celsius Is Nothing) AndAlso (p_Temperaturen_Celsius(v_AnlagenID).Count > v_ZS) Then
                            v_Umpp_temp_V_WR_Temp = p_Temperaturen_Celsius(v_AnlagenID).Item(v_ZS)
                        Else
                            'Auch wenn ich die Temperaturdaten bei den Löschbeispiel nicht mit in die Simulation gebe, habe ich trotzdem meine 
                            '25 Grad Celsius in meinen Einstellungen. 
                        End If


                        ' Module temperature is computed from this step's irradiance, the ambient
                        ' value chosen above and the entry's installation. It feeds whichever MPP
                        ' calculation runs next.
                        v_Umpp_temp_V_StringLeistung = PVModul.GetModulTemperatur(p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS), v_Umpp_temp_V_WR_Temp, p_generatroInstallation(v_AnlagenID), 1000.0)


                        If p_JakobsModellVerwenden = True Then
                            v_StopWatch = New Stopwatch
                            v_StopWatch.Start()
                            ' A new calculation object is built for every entry and step and given
                            ' irradiance and module temperature. Its MPP voltage and current are
                            ' then scaled by the wiring counts below, just like the PVModul
                            ' results.
                            v_PVModulModellVariablen = New PVModulModell.PVModulModellVariablen(p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS), v_Umpp_temp_V_StringLeistung)
                            v_PVModulModell = New PVModulModell.PVModulModellBerechnung(p_PVModulModellTechnischeDaten(v_AnlagenID), p_PVModulModellModulKonstanten(v_AnlagenID), Nothing)
                            v_PVModulModell.Variablen = v_PVModulModellVariablen
                            v_PVModulModell.BerechneWerte()
                            v_Umpp_V = v_PVModulModell.Ergebnis.SpannungImMpp
                            v_I_max = v_PVModulModell.Ergebnis.StromImMpp
                            v_StopWatch.Stop()


                        Else
                            ' Diode-model MPP voltage at module temperature and irradiance, using
                            ' the n, C0 and Rs found above. The current call that follows takes
                            ' only module temperature, irradiance, the MPP current and its
                            ' coefficient.
                            v_Umpp_V = PVModul.getUmpp2_V_Double(v_Umpp_temp_V_StringLeistung _
                                                      , p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) _
                                                      , p_PV_Celltechnology(v_AnlagenID) _
                                                      , v_Stringmenge _
                                                      , p_PV_tensionOC_V(v_AnlagenID) _
                                                      , p_PV_tensionMpp_V(v_AnlagenID) _
                                                      , p_PV_currentSC_A(v_AnlagenID) _
                                                      , p_PV_currentMpp_A(v_AnlagenID) _
                                                      , p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID) _
                                                      , p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID) _
                                                      , v_factor_n _
                                                      , v_factor_C0 _
                                                      , v_Rs_Ohm _
                                                      , 10000.0, 1.8E-19, 1.602E-19, 298.15, 273.15, 25.0, 1000.0, 1.381E-23)


                            v_I_max = PVModul.getIMpp_A(v_Umpp_temp_V_StringLeistung _
                                                       , p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) _
                                                       , p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID) _
                                                       , p_PV_currentMpp_A(v_AnlagenID) _
                                                       , 25D, 1000D)

                        End If


                        'Solange es noch eine Einstrahlung gibt (Sonne noch scheint) kann es einen Ertrag geben. 
                        If (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) = 0.0) Then

                            'Wenn die Einstrahlung egel ist, also die Sonne untergegangen ist, geht es darum die Temperatur des 
                            'Moduls zu bestimmen als Funktion des Tages. Wenn oben generell ein Wert für die Temperatöur aus den Einstellungen genommen wird
                            'kann es nicht richtig sein, das die Temperaturdaten die richtige Temperatur wiedergeben. Die Temperaturdaten hängen von der Tageszeit 
                            'ab, also muss bei der Funktion GelMoTemp noch als Funktionsparameter GelMoTemp(Temperatur_WR_celsius,GesStrahlung_W_qm,Generatorinstallation,Modulart) 
                            'Bei der Temperatur bei der die Sonne untergegangen ist nach Möglichkeit keinen Ertrag, noch Ertrag  

                            'Wenn die Strahlung egel ist, also die Sonne untergegangen ist, solle nach dem ursprünglichen Plan kein Ertrag vorhanden sein.
                            'Vermutlich wurde aber immer bei Einstrahlung egal die Temperatur bei 25 Grad Celsius im Stadtteilplan hinterlegt, um einen gleich
                            'hohen Ertrag wie bei der ersten Simulation zu bekommen

                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) = 0.0
                            ' With zero irradiance the step's voltage, current and power are all
                            ' set to zero, discarding the MPP values computed above. This entry
                            ' then adds no energy for the step.
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = 0.0
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = 0.0
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Pmpp_W(v_ZS) = 0.0
                        Else
                            'Die Umpp bei den Umständen bestimmt. Die Formel hier ist aus einer Excel Tabelle
                            'Vorher wurden v_Stringmenge_molex &  v_Stringmenge_Reihenschaltung ausgelessen. Wofür ist welche Anzahl wichtig>


                            If v_Umpp_V * v_Stringmenge_Reihenschaltung >= p_WR_UmppMAX(v_AnlagenID) Then
                                ' When the string voltage reaches the inverter maximum, the
                                ' voltage is pinned to that maximum and the current is raised by
                                ' the same ratio, so power is kept. For example, 35 V × 20 = 700 V
                                ' against 600 V turns 8 A into 700·8/600 ≈ 9.33 A per string.
                                v_I_max = v_Umpp_V * v_Stringmenge_Reihenschaltung * v_I_max / p_WR_UmppMAX(v_AnlagenID)
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) = p_WR_UmppMAX(v_AnlagenID)
                                ' Unlike the other branch, this branch applies neither the DC
                                ' voltage losses nor the current mismatch factor.
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = v_I_max * v_Stringmenge_molex
                            Else
                                'Freischaltspannung Stringeben
                                v_Umpp1_V = v_Umpp_V * v_Stringmenge_Reihenschaltung

                                'mal Globalewirkungsgrade
                                v_Umpp_temp_V = v_Umpp1_V * (1 - (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000 * (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000)) * p_tensionlosses1_DC) * (1 - p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000 * (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000) * p_tensionlosses2_DC)
                                'Umpp_temp_V(Variable) selbstständig umwandeln.
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) = Math.Min(v_Umpp_temp_V, p_WR_UmppMAX(v_AnlagenID))
                                'Imp = I_max * I_max -minus MissMatch 
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = v_I_max * v_Stringmenge_molex * (1 - p_currentMissMatchFaktor_DC)

                            End If

                            ' The lower branch above scales the string voltage by (1 −
                            ' (G/1000)²·L1)·(1 − (G/1000)²·L2), caps it at the maximum and removes
                            ' the mismatch share of the current. For example, 549 V at 800 W/m²
                            ' with L1 0.02 and L2 0.01 gives 549·0.9872·0.9936 ≈ 538.5 V. Here the
                            ' current from either branch is limited to the inverter's maximum DC
                            ' current.
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = Math.Min(v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS), p_WR_IdcMax(v_AnlagenID))
                            ' String power is voltage times the limited current. This value is
                            ' overwritten after the inverter step below, so the entry's energy sum
                            ' just after must read it first. For example, 5000 W in 15-minute
                            ' steps with 2 % AC losses and 97 % euro efficiency adds
                            ' 5000·0.98/4/1000·0.97 ≈ 1.19 kWh.
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Pmpp_W(v_ZS) = v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) * v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS)

                            'Zusammengefasst
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Ertrag_kWh += v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Pmpp_W(v_ZS) * (1 - p_globalEnergylosses_AC) / (60 / p_ZeitschrittEinheit_Minuten) / 1000 * p_WR_EuroEfficiency_Percent / 100

                        End If

                    Next v_AnlagenID

                    ' Efficiency starts at 100 % so the first pass of the loop below sees the
                    ' unreduced power.
                    v_WirkungsgradTemp_prozent = 100
                    v_UmppProStringMax_V = 0.0
                    v_Pac1 = 0.0

                    ' Sums every string's power for this step and finds the highest string
                    ' voltage. Both values feed the efficiency lookup and the share split below.
                    For Each v_mpp As Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis In v_Ertrag_rueck.MppTErgebnis
                        v_Pac1 += v_mpp.Pmpp_W(v_ZS)
                        If (v_UmppProStringMax_V < v_mpp.Umpp_V(v_ZS)) Then
                            v_UmppProStringMax_V = v_mpp.Umpp_V(v_ZS)
                        End If
                    Next

                    v_Ac = v_Pac1

                    ' Caps the summed DC power only when the scaled DC maximum is positive. v_Pac1
                    ' keeps the uncapped sum, which is later the divisor for the shares.
                    If (v_WKL_Pmax_W > 0) AndAlso (v_Pac1 > v_WKL_Pmax_W) Then
                        v_Ac = v_WKL_Pmax_W
                    End If

                    v_W = 0.0
                    v_SommerzeitModul = 0

                    ' The loop runs twice. The first pass uses the capped DC power over the rated
                    ' AC power as the load; the second pass uses that power times the first
                    ' efficiency. For example, 4000 W at 5000 W rated gives 80 %, and with 96 %
                    ' efficiency the second pass uses 76.8 %. The stop flag is checked in each
                    ' pass.
                    Do

                        If (Simulation.m_Stop = True) Then
                            Return Nothing
                        End If

                        'Berechnen des Wirks.
                        v_W = CSng(v_Ac * (v_WirkungsgradTemp_prozent / 100) / p_WR_effectivepowerOutputAC_W * 100)

                        ' The lookup takes the load in percent, the highest string voltage, the
                        ' curve list and both efficiencies as fractions. Its result is used as a
                        ' percentage.
                        v_WirkungsgradTemp_prozent = Wechselrichter.getWirkungsgrad_prozent(v_W _
                                                                             , v_UmppProStringMax_V _
                                                                             , v_WKL _
                                                                             , p_WR_EuroEfficiency_Percent / 100 _
                                                                             , p_WR_MaxEfficiency_Percent / 100)

                        ' This counter makes the loop run exactly twice, whatever the efficiency
                        ' values are.
                        v_SommerzeitModul += 1

                    Loop While (v_SommerzeitModul < 2)

                    ' AC output is the capped DC power times the second-pass efficiency. It is
                    ' then limited to the AC limit times |cosφ| when that limit is positive, so
                    ' 4000 W at 96 % gives 3840 W, cut to 3800 W by a 4000 W limit at cosφ 0.95.
                    v_Ac2 = v_Ac * v_WirkungsgradTemp_prozent / 100
                    v_PacMax_W = v_Ac2

                    If (p_LimitOutputPower_AC > 0) Then
                        If p_LimitOutputPower_AC * Math.Abs(p_CosPhi) < v_Ac2 Then
                            v_PacMax_W = p_LimitOutputPower_AC * Math.Abs(p_CosPhi)
                        End If
                    End If

                    ' Splits the output across the strings by each string's share of the summed DC
                    ' power.
                    For v_Zeile1 As Integer = 0 To v_Ertrag_rueck.MppTErgebnis.Count - 1
                        ' Yield factors apply only when exactly one is given per result entry;
                        ' otherwise every entry uses 1.
                        v_AnteilFaktor = 1

                        'Ertragsfaktor aus den Einstellungen übernehmen
                        If (Not p_ErtragsFaktor Is Nothing) AndAlso (p_ErtragsFaktor.Count = v_Ertrag_rueck.MppTErgebnis.Count) Then
                            v_AnteilFaktor = p_ErtragsFaktor.Item(v_Zeile1)
                        End If

                        ' The start condition compares the highest voltage of all strings with
                        ' this entry's minimum MPP voltage, so a low-voltage string still counts
                        ' when another string reaches that minimum. If the summed power is zero,
                        ' nothing is shared and the string's power becomes zero.
                        If (v_UmppProStringMax_V >= p_WR_UmppMin(v_Zeile1)) AndAlso (v_Pac1 > 0) Then
                            'Kalkulation und Einstellung des Ertrags auf die jeweiligen Module verteilt.
                            v_Ertrag_rueck.Ertrag_kWh += v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) / v_Pac1 * v_PacMax_W * v_AnteilFaktor
                            ' The total yield receives the share of the limited AC output, while
                            ' the stored string power receives the share of the DC power before
                            ' efficiency and AC limit. For example, 3000 W and 1000 W strings with
                            ' an output of 3800 W add 2850 W and 950 W. They store 3000 W and 1000
                            ' W when v_Ac is 4000 W.
                            v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) = v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) / v_Pac1 * v_Ac * v_AnteilFaktor
                        Else
                            v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) = 0.0
                        End If
                    Next v_Zeile1

                Next v_ZS
            End If

            'Zusammengefasst
            v_Ertrag_rueck.Ertrag_kWh = v_Ertrag_rueck.Ertrag_kWh * (1 - p_globalEnergylosses_AC) / (60 / CDbl(p_ZeitschrittEinheit_Minuten)) / 1000

            ' The total was summed in watts per step and is converted once just above. For
            ' example, 3800 W over one 60-minute step with 2 % losses gives 3.8·0.98 = 3.724 kWh.
            ' The per-entry sums include the euro efficiency factor, while this total uses the
            ' looked-up efficiency instead.
            Return v_Ertrag_rueck
        Catch ex As Exception
            ' Any exception, such as a short per-string list or bad wiring text, is written to the
            ' console, and the call returns Nothing, the same value as a stop.
            Console.WriteLine(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This overload has no model switch. It always derives diode factor, C0 and Rs and uses the
    ''' PVModul MPP functions, and the rest of its per-step flow matches the overload above.
    ''' </summary>
    <Obsolete("Diese Funktion bitte nicht mehr verwenden, andere Überladung verwenden")>
    Public Function getErtragZeitschritteMD(p_Temperaturen_Celsius As List(Of List(Of Double)), p_GesamtStrahlung_WproQm As List(Of List(Of Double)), p_DiffusStrahlung_WproQm As List(Of List(Of Double)), p_ReflektierteStrahlung_WproQm As List(Of List(Of Double)), p_generatroInstallation As List(Of Simulation.GeneratroInstallation), p_wiring As List(Of String), p_WR_effectivepowerInputDC_W As Double, p_WR_MaxPowerInputDC_W As Double, p_WR_effectivepowerOutputAC_W As Double, p_WR_efficiencycurves As List(Of String), p_WR_MaxEfficiency_Percent As Double, p_WR_EuroEfficiency_Percent As Double, p_WR_UmppMin As List(Of Double), p_WR_UmppMAX As List(Of Double), p_WR_IdcMax As List(Of Double), p_WR_UStartMin As Double, p_PV_tensionMpp_V As List(Of Double), p_PV_tensionOC_V As List(Of Double), p_PV_currentMpp_A As List(Of Double), p_PV_currentSC_A As List(Of Double), p_PV_temperaturecoefficientTensionMpp_VproK As List(Of Double), p_PV_temperaturecoefficientTensionOC_VproK As List(Of Double), p_PV_temperaturecoefficientcurrentMpp_AproK As List(Of Double), p_PV_temperaturecoefficientcurrentSC_AproK As List(Of Double), p_PV_Celltechnology As List(Of Simulation.Celltechnology), p_tensionlosses1_DC As Double, p_tensionlosses2_DC As Double, p_currentMissMatchFaktor_DC As Double, p_globalEnergylosses_AC As Double, p_ZeitschrittEinheit_Minuten As Double, p_LimitOutputPower_AC As Double, p_CosPhi As Double, p_ErtragsFaktor As List(Of Double), Optional ByRef p_DebugString As String = "", Optional p_FuelleDebugString As Boolean = False) As Galnelio.Berechnung.Elektrik.Ertragsberechnung.Interface.Zeitschritte.IErtragRueckgabe
        ' As above, a stop requested before the call is cleared here.
        Simulation.m_Stop = False
        Dim v_WKL As Galnelio.Data.WechselrichterKurvenListe
        Dim v_WKL_Pmax_W As Double
        Dim v_Stringmenge As Integer
        Dim v_WirkungsgradTemp_prozent As Double
        Dim v_Ertrag_rueck As Galnelio.Ertragsberechnung.Zeitschritte.Rueckgabe

        Dim v_ZS As Integer
        Dim v_W As Single
        Dim v_Ac As Double
        Dim v_Ac2 As Double
        Dim v_Pac1 As Double

        '.
        Dim v_Stringmenge_molex As Integer
        Dim v_Stringmenge_Reihenschaltung As Integer
        '.
        Dim v_I_max As Double
        Dim v_factor_n As Double
        Dim v_factor_C0 As Double
        Dim v_Rs_Ohm As Double

        'Zum Bestimemn der Umpp
        Dim v_Umpp_temp_V As Double
        Dim v_Umpp_temp_V_StringLeistung As Double
        Dim v_Umpp_temp_V_WR_Temp As Double
        Dim v_Umpp_V As Double

        Dim v_AnlagenID As Integer

        'Für die Berechnung der Umpp
        Dim v_Umpp1_V As Double

        Dim v_UmppProStringMax_V As Double

        Dim v_SommerzeitModul As Integer

        Dim v_PacMax_W As Double
        Dim v_AnteilFaktor As Double

        Try
            v_Ertrag_rueck = New Galnelio.Ertragsberechnung.Zeitschritte.Rueckgabe


            'Holen der Wechselrichterdaten
            v_WKL = New Galnelio.Data.WechselrichterKurvenListe
            v_WKL.Add(p_WR_efficiencycurves.ToArray)

            ' Same scaled DC cap as in the other overload; zero or less disables it.
            v_WKL_Pmax_W = p_WR_MaxPowerInputDC_W * Math.Abs(p_CosPhi)

            If (p_GesamtStrahlung_WproQm Is Nothing) Then
                Return Nothing
            Else

                'Die v_Max Strahlungswerte die für einen Tag zur Verfügung stehen gehen. (Zeitschritte des Tages)
                For v_ZS = 0 To p_GesamtStrahlung_WproQm(0).Count - 1
                    v_WirkungsgradTemp_prozent = 0.0
                    v_Ac = 0.0
                    v_Ac2 = 0.0
                    v_PacMax_W = 0.0

                    'Solarmodul
                    'Alle Module des Moduls durcharbeiten
                    'Die v_Max Anzahl der Module des entsprechenden Plans durchlaufen 
                    For v_AnlagenID = 0 To p_wiring.Count - 1

                        v_Umpp_V = 0.0
                        v_I_max = 0.0
                        v_Umpp_temp_V_StringLeistung = 0.0
                        v_Umpp1_V = 0.0
                        v_Umpp_temp_V = 0.0

                        If v_Ertrag_rueck.MppTErgebnis.Count < (v_AnlagenID + 1) Then
                            ' Result slots are created on the first step only, one per wiring
                            ' entry.
                            v_Ertrag_rueck.MppTErgebnis.Add(New Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis(p_GesamtStrahlung_WproQm(v_AnlagenID).Count))
                        End If

                        'Initialisierung der Anzahl in Reihe (Zellen je Modul dieses Strings)
                        v_Stringmenge = CInt(p_PV_tensionOC_V(v_AnlagenID) / 0.6)
                        ' The cell count from Voc/0.6 just above feeds all three diode parameters,
                        ' which are computed again for every entry and every step.
                        v_factor_n = 0.0
                        v_factor_C0 = 0.0
                        v_Rs_Ohm = 0.0

                        'Dioden Faktor berechnen
                        v_factor_n = PVModul.getdiodenfaktor_n(p_PV_Celltechnology(v_AnlagenID), v_Stringmenge, p_PV_tensionOC_V(v_AnlagenID), p_PV_currentSC_A(v_AnlagenID), p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID), p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID), 1.8E-19D, 1.602E-19D, 298.15D, 1.381E-23D)
                        v_factor_C0 = PVModul.gettemperaturkoef_C0(p_PV_Celltechnology(v_AnlagenID), v_Stringmenge, p_PV_tensionOC_V(v_AnlagenID), p_PV_currentSC_A(v_AnlagenID), p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID), p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID), v_factor_n, 1.602E-19D, 298.15D, 1.381E-23D, 1.8E-19D)
                        v_Rs_Ohm = PVModul.getserienwiderstand_Rs(p_PV_Celltechnology(v_AnlagenID), v_Stringmenge, p_PV_tensionOC_V(v_AnlagenID), p_PV_tensionMpp_V(v_AnlagenID), p_PV_currentSC_A(v_AnlagenID), p_PV_currentMpp_A(v_AnlagenID), p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID), p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID), v_factor_n, 1.8E-19D, 1.602E-19D, 298.15D, 1.381E-23D)

                        'Bestimmen der Anzahl der Module in Reihe
                        v_Stringmenge_molex = CInt(p_wiring(v_AnlagenID).Split(";")(0))

                        'Bestimmen der Anzahl der Reihen des Strings
                        v_Stringmenge_Reihenschaltung = CInt(p_wiring(v_AnlagenID).Split(";")(1))

                        ' Stop checken, ob der Benutzer 
                        If (Simulation.m_Stop = True) Then
                            Return Nothing
                        End If
                        v_Umpp_temp_V_WR_Temp = 25.0
                        If (Simulation.m_Stop = True) Then
                            Return Nothing
                        End If
                        ' A temperature list without an entry for this time step keeps 25 °C.
                        If (Not p_Temperaturen_Celsius Is Nothing) AndAlso (p_Temperaturen_Celsius(v_AnlagenID).Count > v_ZS) Then
                            v_Umpp_temp_V_WR_Temp = p_Temperaturen_Celsius(v_AnlagenID).Item(v_ZS)
                        End If


                        v_Umpp_temp_V_StringLeistung = PVModul.GetModulTemperatur(p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS), v_Umpp_temp_V_WR_Temp, p_generatroInstallation(v_AnlagenID), 1000.0)

                        ' Always the diode-parameter MPP voltage. The current call below takes no
                        ' n, C0 or Rs.
                        v_Umpp_V = PVModul.getUmpp2_V_Double(v_Umpp_temp_V_StringLeistung _
                                                  , p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) _
                                                  , p_PV_Celltechnology(v_AnlagenID) _
                                                  , v_Stringmenge _
                                                  , p_PV_tensionOC_V(v_AnlagenID) _
                                                  , p_PV_tensionMpp_V(v_AnlagenID) _
                                                  , p_PV_currentSC_A(v_AnlagenID) _
                                                  , p_PV_currentMpp_A(v_AnlagenID) _
                                                  , p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID) _
                                                  , p_PV_temperaturecoefficientTensionMpp_VproK(v_AnlagenID) _
                                                  , v_factor_n _
                                                  , v_factor_C0 _
                                                  , v_Rs_Ohm _
                                                  , 10000.0, 1.8E-19, 1.602E-19, 298.15, 273.15, 25.0, 1000.0, 1.381E-23)

                        v_I_max = PVModul.getIMpp_A(v_Umpp_temp_V_StringLeistung _
                                                   , p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) _
                                                   , p_PV_temperaturecoefficientcurrentMpp_AproK(v_AnlagenID) _
                                                   , p_PV_currentMpp_A(v_AnlagenID) _
                                                   , 25D, 1000D)


                        'Solange es noch eine Einstrahlung gibt (Sonne noch scheint) kann es einen Ertrag geben. 
                        If (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) = 0.0) Then
                            ' Zero irradiance sets the step's outputs to zero, so the entry adds
                            ' no energy.
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) = 0.0
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = 0.0
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = 0.0
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Pmpp_W(v_ZS) = 0.0
                        Else
                            ' At or above the inverter maximum, the voltage is pinned to it and
                            ' the current is raised by the same ratio, keeping power, with no
                            ' mismatch factor applied.
                            If v_Umpp_V * v_Stringmenge_Reihenschaltung >= p_WR_UmppMAX(v_AnlagenID) Then
                                v_I_max = v_Umpp_V * v_Stringmenge_Reihenschaltung * v_I_max / p_WR_UmppMAX(v_AnlagenID)
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) = p_WR_UmppMAX(v_AnlagenID)
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = v_I_max * v_Stringmenge_molex
                            Else
                                'Freischaltspannung Stringeben
                                v_Umpp1_V = v_Umpp_V * v_Stringmenge_Reihenschaltung

                                'mal Globalewirkungsgrade
                                v_Umpp_temp_V = v_Umpp1_V * (1 - (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000 * (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000)) * p_tensionlosses1_DC) * (1 - p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000 * (p_GesamtStrahlung_WproQm(v_AnlagenID).Item(v_ZS) / 1000) * p_tensionlosses2_DC)
                                ' Loss-reduced string voltage, capped at the maximum; the current
                                ' loses its mismatch share.
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) = Math.Min(v_Umpp_temp_V, p_WR_UmppMAX(v_AnlagenID))
                                v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = v_I_max * v_Stringmenge_molex * (1 - p_currentMissMatchFaktor_DC)

                            End If

                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS) = Math.Min(v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS), p_WR_IdcMax(v_AnlagenID))
                            ' Power before the inverter step, used right away for the entry's own
                            ' energy sum and overwritten after the share split.
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Pmpp_W(v_ZS) = v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Umpp_V(v_ZS) * v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Impp_A(v_ZS)

                            'Zusammengefasst
                            v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Ertrag_kWh += v_Ertrag_rueck.MppTErgebnis(v_AnlagenID).Pmpp_W(v_ZS) * (1 - p_globalEnergylosses_AC) / (60 / p_ZeitschrittEinheit_Minuten) / 1000 * p_WR_EuroEfficiency_Percent / 100

                        End If

                    Next v_AnlagenID

                    v_WirkungsgradTemp_prozent = 100
                    v_UmppProStringMax_V = 0.0
                    v_Pac1 = 0.0

                    ' Collects the sum of string powers and the highest string voltage for this
                    ' step.
                    For Each v_mpp As Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis In v_Ertrag_rueck.MppTErgebnis
                        v_Pac1 += v_mpp.Pmpp_W(v_ZS)
                        If (v_UmppProStringMax_V < v_mpp.Umpp_V(v_ZS)) Then
                            v_UmppProStringMax_V = v_mpp.Umpp_V(v_ZS)
                        End If
                    Next

                    v_Ac = v_Pac1

                    ' The summed power is capped only when the scaled DC maximum is positive.
                    If (v_WKL_Pmax_W > 0) AndAlso (v_Pac1 > v_WKL_Pmax_W) Then
                        v_Ac = v_WKL_Pmax_W
                    End If

                    v_W = 0.0
                    v_SommerzeitModul = 0

                    ' Same two-pass efficiency estimate, with a stop check in each pass.
                    Do

                        If (Simulation.m_Stop = True) Then
                            Return Nothing
                        End If

                        'Berechnen des Wirks.
                        v_W = CSng(v_Ac * (v_WirkungsgradTemp_prozent / 100) / p_WR_effectivepowerOutputAC_W * 100)

                        v_WirkungsgradTemp_prozent = Wechselrichter.getWirkungsgrad_prozent(v_W _
                                                                             , v_UmppProStringMax_V _
                                                                             , v_WKL _
                                                                             , p_WR_EuroEfficiency_Percent / 100 _
                                                                             , p_WR_MaxEfficiency_Percent / 100)

                        v_SommerzeitModul += 1

                    Loop While (v_SommerzeitModul < 2)

                    ' Output after efficiency, then limited by the AC limit times |cosφ| when that
                    ' limit is positive.
                    v_Ac2 = v_Ac * v_WirkungsgradTemp_prozent / 100
                    v_PacMax_W = v_Ac2

                    If (p_LimitOutputPower_AC > 0) Then
                        If p_LimitOutputPower_AC * Math.Abs(p_CosPhi) < v_Ac2 Then
                            v_PacMax_W = p_LimitOutputPower_AC * Math.Abs(p_CosPhi)
                        End If
                    End If

                    For v_Zeile1 As Integer = 0 To v_Ertrag_rueck.MppTErgebnis.Count - 1
                        ' Yield factors apply only when their count matches the result entries.
                        v_AnteilFaktor = 1

                        'Ertragsfaktor aus den Einstellungen übernehmen
                        If (Not p_ErtragsFaktor Is Nothing) AndAlso (p_ErtragsFaktor.Count = v_Ertrag_rueck.MppTErgebnis.Count) Then
                            v_AnteilFaktor = p_ErtragsFaktor.Item(v_Zeile1)
                        End If

                        ' The highest voltage across all strings must reach this entry's minimum,
                        ' and summed power must be positive.
                        If (v_UmppProStringMax_V >= p_WR_UmppMin(v_Zeile1)) AndAlso (v_Pac1 > 0) Then
                            'Kalkulation und Einstellung des Ertrags auf die jeweiligen Module verteilt.
                            v_Ertrag_rueck.Ertrag_kWh += v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) / v_Pac1 * v_PacMax_W * v_AnteilFaktor
                            ' Stores the share of the DC power before efficiency and AC limit; the
                            ' total above receives the share of the limited output.
                            v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) = v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) / v_Pac1 * v_Ac * v_AnteilFaktor
                        Else
                            v_Ertrag_rueck.MppTErgebnis(v_Zeile1).Pmpp_W(v_ZS) = 0.0
                        End If
                    Next v_Zeile1

                Next v_ZS
            End If

            'Zusammengefasst
            v_Ertrag_rueck.Ertrag_kWh = v_Ertrag_rueck.Ertrag_kWh * (1 - p_globalEnergylosses_AC) / (60 / CDbl(p_ZeitschrittEinheit_Minuten)) / 1000

            ' The total has been converted from watts per step to kWh just above.
            Return v_Ertrag_rueck
        Catch ex As Exception
            ' Exceptions are logged to the console and turned into Nothing.
            Console.WriteLine(ex.Message & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

#End Region
End Module
