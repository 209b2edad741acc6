Imports System.Text

''' <summary>
''' Ertrag einer Verschaltung (ein Wechselrichter mit seinen MPP-Trackern) aus Häufigkeitstabellen
''' der Einstrahlung: Index der Tabelle = Einstrahlung in W/m² auf die Modulebene, Wert = Anzahl
''' der Zeitschritte in dieser Klasse; dazu je Klasse die mittlere Umgebungstemperatur.
''' </summary>
Public Module Ertrag

    ''' <summary>
    ''' Jahresertrag je MPP-Tracker in kWh (AC, nach Wechselrichter und allen Verlusten).
    ''' Je Einstrahlungsklasse: Modultemperatur, Umpp und Impp je Modul, String- und Trackerwerte mit
    ''' DC-Spannungsverlusten und Mismatch, Grenzen des MPP-Fensters und des DC-Stroms, Summe über
    ''' die Tracker, DC-Leistungsgrenze, Wirkungsgradkurve, AC-Leistungsgrenze (beide mit |cos phi|),
    ''' Aufteilung auf die Tracker nach ihrem DC-Anteil, gewichtet mit der Häufigkeit.
    ''' Die Tabellen der Tracker werden klassenweise gemeinsam betrachtet (gleiche Klasse = gleicher
    ''' Zeitpunkt). Liefert Nothing bei fehlenden Tabellen oder wenn Simulation.m_Stop gesetzt wird.
    ''' </summary>
    ''' <param name="p_Haeufigkeiten">Je Tracker die Häufigkeitstabelle der Einstrahlung.</param>
    ''' <param name="p_Temperaturen_Celsius">Je Tracker die mittlere Umgebungstemperatur je Klasse (Nothing: 25 °C).</param>
    ''' <param name="p_wiring">Je Tracker "Stränge;Module pro Strang", z. B. "2;12".</param>
    ''' <param name="p_WR_IdcMax">Je Tracker der maximale DC-Eingangsstrom.</param>
    ''' <param name="p_globalEnergylosses_AC">Pauschale Systemverluste (0..1), z. B. 0.15.</param>
    ''' <param name="p_ZeitschrittEinheit_Minuten">Dauer eines gezählten Zeitschritts in Minuten.</param>
    Public Function getErtrag_Double(p_Haeufigkeiten As List(Of Integer()),
                                     p_Temperaturen_Celsius As List(Of Double()),
                                     p_generatroInstallation As generatroInstallation,
                                     p_wiring As String(),
                                     p_WR_effectivepowerInputDC_W As Double,
                                     p_WR_MaxPowerInputDC_W As Double,
                                     p_WR_effectivepowerOutputAC_W As Double,
                                     p_WR_efficiencycurves As String(),
                                     p_WR_MaxEfficiency_Percent As Double,
                                     p_WR_EuroEfficiency_Percent As Double,
                                     p_WR_UmppMin As Double,
                                     p_WR_UmppMAX As Double,
                                     p_WR_IdcMax As Double(),
                                     p_PV_tensionMpp_V As Double(),
                                     p_PV_tensionOC_V As Double(),
                                     p_PV_currentMpp_A As Double(),
                                     p_PV_currentSC_A As Double(),
                                     p_PV_temperaturecoefficientTensionMpp_VproK As Double(),
                                     p_PV_temperaturecoefficientTensionOC_VproK As Double(),
                                     p_PV_temperaturecoefficientcurrentMpp_AproK As Double(),
                                     p_PV_temperaturecoefficientcurrentSC_AproK As Double(),
                                     p_PV_Celltechnology As Celltechnology,
                                     p_tensionlosses1_DC As Double,
                                     p_tensionlosses2_DC As Double,
                                     p_currentMissMatchFaktor_DC As Double,
                                     p_globalEnergylosses_AC As Double,
                                     p_ZeitschrittEinheit_Minuten As Double,
                                     p_LimitOutputPower_AC As Double,
                                     p_CosPhi As Double,
                                     ByRef p_DebugString As String,
                                     p_FuelleDebugString As Boolean) As Double()
        ' The stop flag is cleared first, so only a stop requested while this call runs makes it
        ' return Nothing.
        Simulation.m_Stop = False
        ' Each tracker in p_wiring needs a table at the same index. A missing list, an empty
        ' wiring array or too few tables gives Nothing instead of a partial result.
        If p_Haeufigkeiten Is Nothing OrElse p_wiring Is Nothing OrElse p_wiring.Length = 0 OrElse p_Haeufigkeiten.Count < p_wiring.Length Then Return Nothing

        ' The elementary charge and Boltzmann constant in SI units, plus the band-gap value, are
        ' passed unchanged to the PVModul helpers below.
        Const c_q As Double = 1.602E-19, c_k As Double = 1.381E-23, c_Egap As Double = 1.8E-19
        Dim anzahlTracker As Integer = p_wiring.Length
        ' There is one kWh total per tracker, in wiring order. Each starts at zero and is only
        ' ever increased.
        Dim ergebnis_kWh(anzahlTracker - 1) As Double

        ' The efficiency curves are loaded once and reused for every irradiance class.
        Dim kurven As New Global.Galnelio.Data.WechselrichterKurvenListe
        kurven.Add(p_WR_efficiencycurves)

        ' Both caps shrink with the power factor. For example, 10000 W at cos phi 0.95 gives 9500
        ' W. A cap of zero or less is skipped by the "> 0" checks later.
        Dim dcGrenze_W As Double = p_WR_MaxPowerInputDC_W * Math.Abs(p_CosPhi)
        Dim acGrenze_W As Double = p_LimitOutputPower_AC * Math.Abs(p_CosPhi)
        ' For example, 15-minute steps give 0.25 h, which turns W times count into Wh.
        Dim stundenJeSchritt As Double = p_ZeitschrittEinheit_Minuten / 60

        ' Modellwerte je Tracker (unabhängig von Einstrahlung und Temperatur).
        Dim straenge(anzahlTracker - 1) As Integer, moduleProStrang(anzahlTracker - 1) As Integer, zellen(anzahlTracker - 1) As Integer
        Dim n(anzahlTracker - 1) As Double, c0(anzahlTracker - 1) As Double, rs(anzahlTracker - 1) As Double
        Dim anzahlKlassen As Integer = 0
        For j As Integer = 0 To anzahlTracker - 1
            ' "2;12" becomes 2 parallel strings of 12 modules. A missing part or non-numeric text
            ' throws instead of returning Nothing.
            Dim teile As String() = p_wiring(j).Split(";"c)
            straenge(j) = CInt(teile(0))
            moduleProStrang(j) = CInt(teile(1))
            ' The cell count is estimated as Voc / 0.6 V, rounded by CInt and kept at least 1. For
            ' example, 36.6 V gives 61 cells.
            zellen(j) = Math.Max(1, CInt(p_PV_tensionOC_V(j) / 0.6))
            ' The diode factor is computed once per tracker at 298.15 K (25 °C). C0 and Rs below
            ' take it as input, so it must come first.
            n(j) = CDbl(PVModul.getdiodenfaktor_n(p_PV_Celltechnology, zellen(j), CDec(p_PV_tensionOC_V(j)), CDec(p_PV_currentSC_A(j)),
                                                  CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(j)), CDec(p_PV_temperaturecoefficientTensionMpp_VproK(j)),
                                                  CDec(c_Egap), CDec(c_q), 298.15D, CDec(c_k)))
            c0(j) = CDbl(PVModul.gettemperaturkoef_C0(p_PV_Celltechnology, zellen(j), CDec(p_PV_tensionOC_V(j)), CDec(p_PV_currentSC_A(j)),
                                                      CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(j)), CDec(p_PV_temperaturecoefficientTensionMpp_VproK(j)),
                                                      CDec(n(j)), CDec(c_q), 298.15D, CDec(c_k), CDec(c_Egap)))
            ' The series resistance is fitted from the datasheet MPP and
            ' short-circuit/open-circuit values, using the n just computed.
            rs(j) = CDbl(PVModul.getserienwiderstand_Rs(p_PV_Celltechnology, zellen(j), CDec(p_PV_tensionOC_V(j)), CDec(p_PV_tensionMpp_V(j)),
                                                        CDec(p_PV_currentSC_A(j)), CDec(p_PV_currentMpp_A(j)),
                                                        CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(j)), CDec(p_PV_temperaturecoefficientTensionMpp_VproK(j)),
                                                        CDec(n(j)), CDec(c_Egap), CDec(c_q), 298.15D, CDec(c_k)))
            ' This check sits after the parsing, so a bad wiring entry before a null table still
            ' throws.
            If p_Haeufigkeiten(j) Is Nothing Then Return Nothing
            anzahlKlassen = Math.Max(anzahlKlassen, p_Haeufigkeiten(j).Length)
        Next

        ' These per-tracker buffers are reused for every class and reset at the start of each
        ' class.
        Dim leistungTracker_W(anzahlTracker - 1) As Double
        Dim spannungTracker_V(anzahlTracker - 1) As Double

        ' The class index is the irradiance in W/m². Class 0 (no light) is skipped.
        For klasse As Integer = 1 To anzahlKlassen - 1
            If Simulation.m_Stop Then Return Nothing
            Dim g As Double = klasse

            Dim summeDC_W As Double = 0
            Dim maxU_V As Double = 0
            Dim haeufigkeitGesamt As Integer = 0
            For j As Integer = 0 To anzahlTracker - 1
                leistungTracker_W(j) = 0
                spannungTracker_V(j) = 0
                ' Trackers whose table ends before this class contribute nothing.
                Dim haeufigkeit As Integer = If(klasse < p_Haeufigkeiten(j).Length, p_Haeufigkeiten(j)(klasse), 0)
                haeufigkeitGesamt += haeufigkeit
                If haeufigkeit <= 0 Then Continue For

                ' 25 °C ambient is used when there is no temperature list, entry or value for this
                ' class.
                Dim umgebung_C As Double = 25
                If p_Temperaturen_Celsius IsNot Nothing AndAlso j < p_Temperaturen_Celsius.Count AndAlso p_Temperaturen_Celsius(j) IsNot Nothing AndAlso klasse < p_Temperaturen_Celsius(j).Length Then
                    umgebung_C = p_Temperaturen_Celsius(j)(klasse)
                End If
                ' Module temperature is derived from irradiance, ambient temperature and mounting,
                ' relative to 1000 W/m².
                Dim modul_C As Double = PVModul.GetModulTemperatur(g, umgebung_C, p_generatroInstallation, 1000.0)

                ' Module MPP voltage comes from the one-diode parameters at the module temperature
                ' and current irradiance.
                Dim umppModul_V As Double = PVModul.getUmpp2_V_Double(modul_C, g, p_PV_Celltechnology, zellen(j),
                                                                      p_PV_tensionOC_V(j), p_PV_tensionMpp_V(j), p_PV_currentSC_A(j), p_PV_currentMpp_A(j),
                                                                      p_PV_temperaturecoefficientcurrentMpp_AproK(j), p_PV_temperaturecoefficientTensionMpp_VproK(j),
                                                                      n(j), c0(j), rs(j), 10000.0, c_Egap, c_q, 298.15, 273.15, 25.0, 1000.0, c_k)
                ' MPP current scales with irradiance against 1000 W/m² and is corrected by its
                ' temperature coefficient around 25 °C.
                Dim imppModul_A As Double = CDbl(PVModul.getIMpp_A(CDec(modul_C), CDec(g), CDec(p_PV_temperaturecoefficientcurrentMpp_AproK(j)),
                                                                   CDec(p_PV_currentMpp_A(j)), 25D, 1000D))

                ' Spannungsverluste wachsen mit dem Quadrat der relativen Einstrahlung.
                Dim relativ As Double = g / 1000
                ' Example: g = 800 gives a squared ratio of 0.64. With losses of 0.02 and 0.01, 30
                ' V × 12 modules becomes 360 × 0.9872 × 0.9936 ≈ 353.1 V.
                Dim u_V As Double = umppModul_V * moduleProStrang(j) * (1 - relativ * relativ * p_tensionlosses1_DC) * (1 - relativ * relativ * p_tensionlosses2_DC)
                ' Parallel strings add their currents. The mismatch factor (for example 0.02)
                ' removes a fixed share.
                Dim i_A As Double = imppModul_A * straenge(j) * (1 - p_currentMissMatchFaktor_DC)

                ' Über dem MPP-Fenster hält der Wechselrichter die Spannung auf UmppMax (außerhalb des MPP).
                If p_WR_UmppMAX > 0 AndAlso u_V > p_WR_UmppMAX Then u_V = p_WR_UmppMAX
                ' A per-tracker current limit of zero or less, or a missing entry, leaves the
                ' current uncapped.
                If p_WR_IdcMax IsNot Nothing AndAlso j < p_WR_IdcMax.Length AndAlso p_WR_IdcMax(j) > 0 Then i_A = Math.Min(i_A, p_WR_IdcMax(j))

                ' The highest tracker voltage, maxU_V, decides below whether the inverter runs and
                ' which efficiency curve point applies.
                spannungTracker_V(j) = u_V
                leistungTracker_W(j) = u_V * i_A
                summeDC_W += leistungTracker_W(j)
                maxU_V = Math.Max(maxU_V, u_V)
            Next

            ' Unter der minimalen MPP-Spannung speist der Wechselrichter nicht ein.
            If haeufigkeitGesamt = 0 OrElse summeDC_W <= 0 OrElse maxU_V < p_WR_UmppMin Then Continue For

            ' If the MPP check passes, the DC cap is applied to the sum of all trackers, not to
            ' each tracker separately.
            Dim dc_W As Double = summeDC_W
            If dcGrenze_W > 0 AndAlso dc_W > dcGrenze_W Then dc_W = dcGrenze_W

            ' Last und Wirkungsgrad hängen voneinander ab: zwei Durchläufe. Ohne AC-Nennleistung
            ' gilt die DC-Leistung als Bezug.
            Dim bezug_W As Double = If(p_WR_effectivepowerOutputAC_W > 0, p_WR_effectivepowerOutputAC_W, dc_W)
            ' Starting at 100 % makes the first pass estimate the load from DC power alone.
            Dim wirkungsgrad_Prozent As Double = 100
            For iteration As Integer = 0 To 1
                ' Load is the estimated AC output relative to the reference. For example, 5000 W
                ' DC against 10000 W gives 50 %. If the first pass returns 96 %, the second uses
                ' 48 %.
                Dim auslastung_Prozent As Single = CSng(dc_W * wirkungsgrad_Prozent / 100 / bezug_W * 100)
                ' Efficiencies are passed as fractions, and the result comes back in percent. The
                ' value from the second pass is the one kept.
                wirkungsgrad_Prozent = Wechselrichter.getWirkungsgrad_prozent(auslastung_Prozent, maxU_V, kurven, p_WR_EuroEfficiency_Percent / 100, p_WR_MaxEfficiency_Percent / 100)
            Next

            ' The AC cap is applied after conversion, so clipping removes energy from every
            ' tracker in proportion.
            Dim ac_W As Double = dc_W * wirkungsgrad_Prozent / 100
            If acGrenze_W > 0 AndAlso ac_W > acGrenze_W Then ac_W = acGrenze_W

            For j As Integer = 0 To anzahlTracker - 1
                ' Trackers with no power are skipped. This also guarantees the table holds this
                ' class, so the direct index on the next line stays in range.
                If leistungTracker_W(j) <= 0 Then Continue For
                Dim haeufigkeit As Integer = p_Haeufigkeiten(j)(klasse)
                ' Example: trackers with 3000 W and 1000 W DC and 3800 W AC give the first tracker
                ' 2850 W. With 15 % losses that is 2422.5 W. Over 10 steps of 0.25 h this adds
                ' 6.056 kWh.
                ergebnis_kWh(j) += leistungTracker_W(j) / summeDC_W * ac_W * (1 - p_globalEnergylosses_AC) * haeufigkeit * stundenJeSchritt / 1000
            Next
        Next

        ' The text is appended to whatever the caller passed in, one line per tracker, and
        ' returned through ByRef.
        If p_FuelleDebugString Then
            Dim sb As New StringBuilder(p_DebugString)
            For j As Integer = 0 To anzahlTracker - 1
                sb.AppendLine(String.Format("MPPT {0}: {1} Straenge x {2} Module, n={3:0.000}, Rs={4:0.000} Ohm, Ertrag={5:0.0} kWh",
                                            j + 1, straenge(j), moduleProStrang(j), n(j), rs(j), ergebnis_kWh(j)))
            Next
            p_DebugString = sb.ToString()
        End If

        ' The totals are returned in wiring order, even for trackers that produced nothing.
        Return ergebnis_kWh
    End Function

End Module
