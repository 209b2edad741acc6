' Computes time-step PV yield for one inverter with several DC inputs, each fed by one or more
' installations keyed by an integer id. For each time step and each input it derives MPP voltage
' and current per installation, either from the module-model classes or from the single-diode
' PVModul functions, and merges them into that input's voltage, current and power. The inputs are
' then summed, capped by the DC input limit, run through a two-pass efficiency lookup and the AC
' feed-in limit, and the result is shared back to the inputs. Every per-input list must follow the
' index order of p_wiring, and each inner dictionary must hold the installation keys of the
' irradiance dictionary. Nothing is returned when irradiance is missing, when m_Stop is set, or
' when an exception occurs.
Option Explicit On

Imports Galnelio.Typ.Elektrik.PVModul

Public Module Ertrag_Obsolete
    ''' <summary>
    ''' The False argument makes callers get a compiler warning rather than an error.
    ''' </summary>
    <Obsolete("Diese Funktion bitte nicht mehr verwenden, andere Überladung verwenden", False)>
    Public Function getErtragZeitschritteMD(
            p_Temperaturen_Celsius As List(Of Dictionary(Of Integer, List(Of Double))),
            p_GesamtStrahlung_WproQm As List(Of Dictionary(Of Integer, List(Of Double))),
            p_DiffusStrahlung_WproQm As List(Of Dictionary(Of Integer, List(Of Double))),
            p_ReflektierteStrahlung_WproQm As List(Of Dictionary(Of Integer, List(Of Double))),
            p_generatroInstallation As List(Of Dictionary(Of Integer, Simulation.GeneratroInstallation)),
            p_wiring As List(Of Dictionary(Of Integer, String)),
            p_WR_effectivepowerInputDC_W As Double,
            p_WR_MaxPowerInputDC_W As Double,
            p_WR_effectivepowerOutputAC_W As Double,
            p_WR_efficiencycurves As List(Of String),
            p_WR_MaxEfficiency_Percent As Double,
            p_WR_EuroEfficiency_Percent As Double,
            p_WR_UmppMin As List(Of Double),
            p_WR_UmppMAX As List(Of Double),
            p_WR_IdcMax As List(Of Double),
            p_WR_UStartMin As Double,
            p_PV_tensionMpp_V As List(Of Dictionary(Of Integer, Double)),
            p_PV_tensionOC_V As List(Of Dictionary(Of Integer, Double)),
            p_PV_currentMpp_A As List(Of Dictionary(Of Integer, Double)),
            p_PV_currentSC_A As List(Of Dictionary(Of Integer, Double)),
            p_PV_temperaturecoefficientTensionMpp_VproK As List(Of Dictionary(Of Integer, Double)),
            p_PV_temperaturecoefficientTensionOC_VproK As List(Of Dictionary(Of Integer, Double)),
            p_PV_temperaturecoefficientcurrentMpp_AproK As List(Of Dictionary(Of Integer, Double)),
            p_PV_temperaturecoefficientcurrentSC_AproK As List(Of Dictionary(Of Integer, Double)),
            p_PV_Celltechnology As List(Of Dictionary(Of Integer, Simulation.Celltechnology)),
            p_tensionlosses1_DC As Double,
            p_tensionlosses2_DC As Double,
            p_currentMissMatchFaktor_DC As Double,
            p_globalEnergylosses_AC As Double,
            p_ZeitschrittEinheit_Minuten As Double,
            p_LimitOutputPower_AC As Double,
            p_CosPhi As Double,
            p_ErtragsFaktor As List(Of Double),
            p_JakobsModellVerwenden As Boolean,
            p_PVModulModellModulKonstanten As List(Of Dictionary(Of Integer, PVModulModell.PVModulModellModulKonstanten)),
            p_PVModulModellTechnischeDaten As List(Of Dictionary(Of Integer, PVModulModell.PVModulModellTechnischeDaten)),
            Optional p_LambertTabelle As List(Of Punkt) = Nothing,
            Optional ByRef p_DebugString As String = "",
            Optional p_FuelleDebugString As Boolean = False
        ) As Ertragsberechnung.Interface.Zeitschritte.IErtragRueckgabe

        ' Cleared first so that a stop set during an earlier run does not end this one; it is
        ' checked again inside the loops, and when set the function returns Nothing.
        m_Stop = False

        Try

            ' Ertrag_kWh on this object collects watts over all steps and is converted to kWh only
            ' just before the return.
            Dim _Ergebnis As New Galnelio.Ertragsberechnung.Zeitschritte.Rueckgabe
            Dim _WRKurven As New Data.WechselrichterKurvenListe
            _WRKurven.Add(p_WR_efficiencycurves.ToArray)

            'DC MAx Input 0 = default maximale DC Leistung aus Wechselrichterbezeichnung
            Dim _WR_MaxPowerInputDC As Double = p_WR_MaxPowerInputDC_W * Math.Abs(p_CosPhi)

            ' A missing irradiance list ends the calculation with Nothing, the same result as a
            ' cancel or an error.
            If p_GesamtStrahlung_WproQm Is Nothing Then Return Nothing

            'Werte
            Dim _ZRCount As Integer = Integer.MaxValue
            ' Uses the shortest non-empty irradiance series over all inputs and installations as
            ' the step count. With counts 8760, 8784 and 0 the run covers 8760 steps, so longer
            ' series are cut and empty ones are skipped.
            For Each _genInst In p_GesamtStrahlung_WproQm
                For Each _inst In _genInst
                    If _ZRCount > _inst.Value.Count AndAlso _inst.Value.Count > 0 Then
                        _ZRCount = _inst.Value.Count
                    End If
                Next
            Next

            ' Steps run in time order; each step writes index i of every tracker's arrays and adds
            ' to the running yields.
            For i = 0 To _ZRCount - 1

                'temporäre Variablen
                Dim _wirkungsgrad As Double = 0
                ' These hold the step's power at three stages: after the DC input cap, after
                ' inverter efficiency, and after the grid feed-in limit.
                Dim _leistung_W_Start As Double = 0
                Dim _leistung_W As Double = 0
                Dim _leistung_W_InSpeiseZeit As Double = 0

                'DC Eingang
                For j = 0 To p_wiring.Count - 1

                    Dim _Gesamtstrahlung As Double = 0

                    ' Tracker results are created lazily during the first step, one per wiring
                    ' entry and sized to the step count. Later steps rely on index j already
                    ' existing.
                    If _Ergebnis.MppTErgebnis.Count < j + 1 Then
                        _Ergebnis.MppTErgebnis.Add(New Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis(_ZRCount))
                    End If

                    'Stängel dranhängen
                    For Each _insta In p_GesamtStrahlung_WproQm(j)
                        ' The same key indexes every other per-installation dictionary, so each
                        ' one must contain it.
                        Dim _inst = _insta.Key

                        'temporäre Variablen
                        Dim _u_MPP_V As Double = 0
                        Dim _i_MPP_A As Double = 0
                        Dim _pvmoduletemperatur As Double = 0
                        Dim _u_MPP_V_Start As Double = 0
                        Dim _u_MPP_V_Stop As Double = 0
                        ' These are reset for each installation. In the module-model path they
                        ' stay 0 because only the single-diode functions read them.
                        Dim _diodenfaktor_n As Double = 0
                        Dim _temperaturkoef_C0 As Double = 0
                        Dim _serienwiderstand_Rs As Double = 0

                        'serienwiderstand
                        Dim _serienwiderstand_Rs_count = CInt(p_PV_tensionOC_V(j)(_inst) / 0.6)

                        'single diode
                        If Not p_JakobsModellVerwenden Then
                            ' The diode factor is computed first because the temperature
                            ' coefficient and the series resistance below both take it as input.
                            ' The constants appear in a different position in each call, so match
                            ' each callee's parameter order when editing.
                            _diodenfaktor_n = Convert.ToDouble(PVModul.getdiodenfaktor_n(
                                                        p_PV_Celltechnology(j)(_inst),
                                                        _serienwiderstand_Rs_count,
                                                        p_PV_tensionOC_V(j)(_inst),
                                                        p_PV_currentSC_A(j)(_inst),
                                                        p_PV_temperaturecoefficientcurrentMpp_AproK(j)(_inst),
                                                        p_PV_temperaturecoefficientTensionMpp_VproK(j)(_inst),
                                                        18 * 10 ^ -20,
                                                        1.602 * 10 ^ -19,
                                                        298.15,
                                                        1381 * 10 ^ -26
                                                        ))
                            _temperaturkoef_C0 = Convert.ToDouble(PVModul.gettemperaturkoef_C0(
                                                        p_PV_Celltechnology(j)(_inst),
                                                        _serienwiderstand_Rs_count,
                                                        p_PV_tensionOC_V(j)(_inst),
                                                        p_PV_currentSC_A(j)(_inst),
                                                        p_PV_temperaturecoefficientcurrentMpp_AproK(j)(_inst),
                                                        p_PV_temperaturecoefficientTensionMpp_VproK(j)(_inst),
                                                        _diodenfaktor_n,
                                                        1.602 * 10 ^ -19,
                                                        298.15,
                                                        1381 * 10 ^ -26,
                                                        18 * 10 ^ -20))
                            _serienwiderstand_Rs = Convert.ToDouble(PVModul.getserienwiderstand_Rs(
                                                        p_PV_Celltechnology(j)(_inst),
                                                        _serienwiderstand_Rs_count,
                                                        p_PV_tensionOC_V(j)(_inst),
                                                        p_PV_tensionMpp_V(j)(_inst),
                                                        p_PV_currentSC_A(j)(_inst),
                                                        p_PV_currentMpp_A(j)(_inst),
                                                        p_PV_temperaturecoefficientcurrentMpp_AproK(j)(_inst),
                                                        p_PV_temperaturecoefficientTensionMpp_VproK(j)(_inst),
                                                        _diodenfaktor_n,
                                                        18 * 10 ^ -20,
                                                        1.602 * 10 ^ -19,
                                                        298.15,
                                                        1381 * 10 ^ -26
                                                        ))
                        End If

                        'StringConfig auswerten
                        Dim _modcount As Integer = CInt(p_wiring(j)(_inst).Split(";"c)(0))
                        ' The wiring text is split on ';'. For "2;18", _modcount is 2 and _join is
                        ' 18. Voltage is multiplied by _join and current by _modcount further
                        ' down.
                        Dim _join As Integer = CInt(p_wiring(j)(_inst).Split(";"c)(1))

                        'Abbrechen?
                        If m_Stop Then Return Nothing

                        'Umgebungstemperatur, 25 Grad wenn keine Temperaturen vorhanden sind
                        Dim Umgebungstemperatur_grad As Double = 25
                        'Abbrechen?
                        If m_Stop Then Return Nothing

                        ' When temperatures are given they are indexed exactly like irradiance, by
                        ' input, installation and step.
                        If Not p_Temperaturen_Celsius Is Nothing Then Umgebungstemperatur_grad = p_Temperaturen_Celsius(j)(_inst)(i)

                        ' Module temperature is derived from this step's irradiance and ambient
                        ' temperature plus the installation's mounting data, with 1000 passed as a
                        ' reference value.
                        _pvmoduletemperatur = GetModulTemperatur(p_GesamtStrahlung_WproQm(j)(_inst)(i), Umgebungstemperatur_grad, p_generatroInstallation(j)(_inst), 1000)

                        If p_JakobsModellVerwenden Then

                            ' A new calculation object is built for every installation and step.
                            ' Variablen must be assigned before BerechneWerte, because the result
                            ' is read from Ergebnis afterwards.
                            Dim v As New PVModulModell.PVModulModellVariablen(
                            p_GesamtStrahlung_WproQm(j)(_inst)(i),
                            _pvmoduletemperatur)

                            Dim _modellBerechnung As New PVModulModell.PVModulModellBerechnung(
                            p_PVModulModellTechnischeDaten(j)(_inst),
                            p_PVModulModellModulKonstanten(j)(_inst),
                            Nothing)
                            _modellBerechnung.Variablen = v

                            _modellBerechnung.BerechneWerte()

                            _u_MPP_V = _modellBerechnung.Ergebnis.SpannungImMpp
                            _i_MPP_A = _modellBerechnung.Ergebnis.StromImMpp

                        Else
                            ' Single-diode path: the MPP voltage is recalculated from module
                            ' temperature and irradiance using the parameters found above, with 25
                            ' and 1000 passed as reference temperature and irradiance.
                            _u_MPP_V = PVModul.getUmpp2_V_Double(
                            _pvmoduletemperatur,
                            p_GesamtStrahlung_WproQm(j)(_inst)(i),
                            p_PV_Celltechnology(j)(_inst),
                            _serienwiderstand_Rs_count,
                            p_PV_tensionOC_V(j)(_inst),
                            p_PV_tensionMpp_V(j)(_inst),
                            p_PV_currentSC_A(j)(_inst),
                            p_PV_currentMpp_A(j)(_inst),
                            p_PV_temperaturecoefficientcurrentMpp_AproK(j)(_inst),
                            p_PV_temperaturecoefficientTensionMpp_VproK(j)(_inst),
                            _diodenfaktor_n,
                            _temperaturkoef_C0,
                            _serienwiderstand_Rs,
                            10000,
                            1.8E-19,
                            1.602E-19,
                            298.15,
                            273.15,
                            25,
                            1000,
                            1.381E-23
                            )

                            ' The MPP current comes only from temperature, irradiance and the MPP
                            ' current data at 25 and 1000.
                            _i_MPP_A = Convert.ToDouble(PVModul.getIMpp_A(
                                                        _pvmoduletemperatur,
                                                        p_GesamtStrahlung_WproQm(j)(_inst)(i),
                                                        p_PV_temperaturecoefficientcurrentMpp_AproK(j)(_inst),
                                                        p_PV_currentMpp_A(j)(_inst),
                                                        25,
                                                        1000
                                                        ))
                        End If

                        ' Sums irradiance over this input's installations; below, a total of zero
                        ' leaves the step's current and power for this input untouched.
                        _Gesamtstrahlung += p_GesamtStrahlung_WproQm(j)(_inst)(i)

                        'Berechnung Obersetzung in Leistung
                        If p_GesamtStrahlung_WproQm(j)(_inst)(i) = 0 Then
                            ' Without irradiance this installation adds nothing, and what the
                            ' other installations of this input summed for the step stays.

                        Else
                            'zum angleichen, bei nicht erreichter Mindeststartspannung und '0' Leistung kommt die Spannung in die nächste Rechnung...
                            If _u_MPP_V * _join >= p_WR_UmppMAX(j) Then
                                'System mit Leistung X
                                _i_MPP_A = _u_MPP_V * _join * _i_MPP_A / p_WR_UmppMAX(j)

                                ' Clipping branch: string voltage at or above the tracker maximum
                                ' is held at UmppMAX, and current is raised so that power is kept.
                                ' With 35 V × 20 = 700 V against a 600 V limit and 8 A, the
                                ' current becomes 9.33 A. DC voltage losses and the mismatch
                                ' factor are not applied here.
                                _Ergebnis.MppTErgebnis(j).Umpp_V(i) += p_WR_UmppMAX(j)
                                _Ergebnis.MppTErgebnis(j).Impp_A(i) += _i_MPP_A * _modcount

                            Else
                                ' Losses grow with the square of irradiance over 1000. At 800
                                ' W/m², with loss factors 0.02 and 0.01, 600 V × 0.9872 × 0.9936
                                ' gives about 588.5 V.
                                _u_MPP_V_Start = (_u_MPP_V * _join)

                                'Tension losses (stromabhängig!)
                                _u_MPP_V_Stop = _u_MPP_V_Start * (1 - (p_GesamtStrahlung_WproQm(j)(_inst)(i) / 1000 * (p_GesamtStrahlung_WproQm(j)(_inst)(i) / 1000) * p_tensionlosses1_DC)) * (1 - (p_GesamtStrahlung_WproQm(j)(_inst)(i) / 1000 * (p_GesamtStrahlung_WproQm(j)(_inst)(i) / 1000) * p_tensionlosses2_DC))

                                _Ergebnis.MppTErgebnis(j).Umpp_V(i) += Math.Min(_u_MPP_V_Stop, p_WR_UmppMAX(j))
                                _Ergebnis.MppTErgebnis(j).Impp_A(i) += _i_MPP_A * _modcount * (1 - p_currentMissMatchFaktor_DC)
                            End If

                        End If
                    Next
                    ' Voltages were summed per installation, so dividing by the installation count
                    ' averages them. Installations with zero irradiance added 0 V but still count:
                    ' 500 V and a dark installation give 250 V.
                    _Ergebnis.MppTErgebnis(j).Umpp_V(i) = _Ergebnis.MppTErgebnis(j).Umpp_V(i) / p_GesamtStrahlung_WproQm(j).Count
                    If _Gesamtstrahlung > 0 Then
                        ' Current is capped at the input's maximum DC current before power is
                        ' formed. The per-input yield is converted at once, for example 5000 W ×
                        ' 0.98 / 4 (15-minute steps) / 1000 × 0.97 ≈ 1.19 kWh.
                        _Ergebnis.MppTErgebnis(j).Impp_A(i) = Math.Min(_Ergebnis.MppTErgebnis(j).Impp_A(i), p_WR_IdcMax(j))
                        _Ergebnis.MppTErgebnis(j).Pmpp_W(i) = _Ergebnis.MppTErgebnis(j).Umpp_V(i) * _Ergebnis.MppTErgebnis(j).Impp_A(i)

                        'Ertrag DC Bestückung bereinigung: globalEnergylosses_AC
                        _Ergebnis.MppTErgebnis(j).Ertrag_kWh += _Ergebnis.MppTErgebnis(j).Pmpp_W(i) * (1 - p_globalEnergylosses_AC) / (60 / p_ZeitschrittEinheit_Minuten) / 1000 * p_WR_EuroEfficiency_Percent / 100
                    End If
                Next

                'eingang / DC ----------------------------------------------------------------------------------------


                'Wirkungsgrad (Ausgang)
                _wirkungsgrad = 100
                ' The highest tracker voltage of the step drives the efficiency lookup and the
                ' UmppMin check below. The DC input cap applied after the sum is the rated DC
                ' maximum times |cosφ|, and 0 switches it off.
                Dim umpp_max As Double = 0
                Dim _leistung_W_Tmp As Double = 0

                For Each ergeb As Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis In _Ergebnis.MppTErgebnis
                    _leistung_W_Tmp += ergeb.Pmpp_W(i)
                    If umpp_max < ergeb.Umpp_V(i) Then umpp_max = ergeb.Umpp_V(i)
                Next
                'summe
                _leistung_W_Start = _leistung_W_Tmp

                'WR limit
                If _WR_MaxPowerInputDC > 0 AndAlso _leistung_W_Tmp > _WR_MaxPowerInputDC Then _leistung_W_Start = _WR_MaxPowerInputDC

                ' Efficiency depends on load relative to rated AC output, and that load depends on
                ' efficiency. Pass one assumes 100 %, pass two uses the first result. For 5000 W
                ' DC into 5000 W AC, pass one looks up 100 % load, and a result of 96 % makes pass
                ' two look up 96 % load.
                Dim p_WR_Effective_Power As Single = 0
                For _counter As Integer = 0 To 1
                    If m_Stop Then Return Nothing
                    p_WR_Effective_Power = CSng((_leistung_W_Start * (_wirkungsgrad / 100)) / p_WR_effectivepowerOutputAC_W * 100)
                    _wirkungsgrad = Wechselrichter.getWirkungsgrad_prozent(p_WR_Effective_Power, umpp_max, _WRKurven, p_WR_EuroEfficiency_Percent / 100, p_WR_MaxEfficiency_Percent / 100)
                Next

                'Ertrag
                _leistung_W = _leistung_W_Start * _wirkungsgrad / 100

                'InerSpeiseZeit
                _leistung_W_InSpeiseZeit = _leistung_W

                'Netz Einspeiselimit für cos phie, mit <1 ist mehr in der DC seite
                If p_LimitOutputPower_AC > 0 AndAlso p_LimitOutputPower_AC * Math.Abs(p_CosPhi) < _leistung_W Then _leistung_W_InSpeiseZeit = p_LimitOutputPower_AC * Math.Abs(p_CosPhi)

                'eingang / DC ----------------------------------------------------------------------------------------

                'Werte auffüllen
                For j = 0 To _Ergebnis.MppTErgebnis.Count - 1

                    ' Per-input yield factors apply only when the list has exactly one entry per
                    ' tracker; otherwise every tracker uses 1.
                    Dim p_FaktorLeistungNachWR As Double = 1
                    If p_ErtragsFaktor IsNot Nothing AndAlso p_ErtragsFaktor.Count = _Ergebnis.MppTErgebnis.Count Then p_FaktorLeistungNachWR = p_ErtragsFaktor(j)

                    'nicht weiter als UmppMin / MPPT MIN
                    If umpp_max >= p_WR_UmppMin(j) AndAlso _leistung_W_Tmp > 0 Then
                        'Leistung aufteilen auf Straings
                        _Ergebnis.Ertrag_kWh += _Ergebnis.MppTErgebnis(j).Pmpp_W(i) / _leistung_W_Tmp * _leistung_W_InSpeiseZeit * p_FaktorLeistungNachWR
                        ' Each tracker gets its share of the step by its own DC power. With 3000 W
                        ' and 2000 W, 4500 W after the DC cap and 4000 W fed in, tracker 0 adds
                        ' 2400 W to the yield and keeps 2700 W. This line must follow the yield
                        ' line, because that line reads the power before it is overwritten.
                        _Ergebnis.MppTErgebnis(j).Pmpp_W(i) = _Ergebnis.MppTErgebnis(j).Pmpp_W(i) / _leistung_W_Tmp * _leistung_W_Start * p_FaktorLeistungNachWR
                    Else
                        ' When the highest tracker voltage is below this tracker's minimum, or no
                        ' DC power is present, the tracker's step power is zeroed and nothing is
                        ' added to the yield.
                        _Ergebnis.MppTErgebnis(j).Pmpp_W(i) = 0
                    End If
                Next

            Next

            'global_energylosses_AC 

            _Ergebnis.Ertrag_kWh = _Ergebnis.Ertrag_kWh * (1 - p_globalEnergylosses_AC) / (60 / p_ZeitschrittEinheit_Minuten) / 1000
            ' Just before this, the watt sum was turned into kWh using the AC losses and the step
            ' length. For 100000 W summed over 60-minute steps with 0.02 losses, that gives 98
            ' kWh.
            Return _Ergebnis

        Catch e As Exception
            ' Errors are only written to the console, so callers see the same Nothing as for a
            ' cancel or missing irradiance.
            Console.WriteLine(e.Message & vbNewLine & e.StackTrace)
            Return Nothing
        End Try


    End Function

End Module
