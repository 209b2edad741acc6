' Builds and checks photovoltaic wiring (Verschaltung) data for layouts that span several roofs.
' getLVUebergabe turns per-tracker weather and module data into parallel lists for a simulation
' call. findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt searches candidate wirings for
' one that evenly covers the modules still left on each roof. The other functions are yes/no
' checks of string voltage and current against inverter limits, and most return True at once for
' design variants outside the four listed in their guards. calcMaxUmpp feeds CheckLvUmppKostal,
' and AssysemtrischMoeglich gates both symmetric/asymmetric checks; the class keeps no state, so
' calls need no set order.
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Berechnung.Elektrik.Simulation

Namespace MehrereDaecher
Public Class AllgemeineMethoden

    ''' <summary>
    ''' Empty constructor. No method reads or writes instance fields, so every call depends only on
    ''' its arguments.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Returns seven lists, all indexed by MPP tracker and all the same length, AnzahlMppTracker.
    ''' Item1 holds irradiation series, Item2 temperature series, Item3 power temperature
    ''' coefficients, Item4 absolute efficiencies, Item5 area per kW, Item6 generator installations
    ''' and Item7 generator power in kW. The tuple lets the caller pass these as plain values
    ''' instead of calling back into the wiring object.
    ''' </summary>
    Public Function getLVUebergabe(ByVal p_Einstrahlung_kWhproQm As Dictionary(Of String, List(Of Double)), ByVal p_UmgebungsTemperatur_Celsius As Dictionary(Of String, List(Of Double)), ByVal p_generatroInstallation As Dictionary(Of String, GeneratroInstallation), ByVal p_verschaltung As Verschaltung) As Tuple(Of List(Of List(Of Double)), List(Of List(Of Double)), List(Of Double), List(Of Double), List(Of Double), List(Of GeneratroInstallation), List(Of Double))
        '########Übergabe Hintergrundparameter an Funktion da ein Callback von außen fast unmöglich ist#########'

        Dim m_UmgebungsTemperaturen As New List(Of List(Of Double))
        ' Lists 16–23 grow in step, with one entry per tracker and iteration, so index i in every
        ' list refers to the same tracker.
        Dim m_ModuluebergabeparameterModulUebergabeParameter_TK_Pmpp_WProK As List(Of Double)
        Dim m_ModuluebergabeparameterModulUebergabeParameter_ETAabsolut As List(Of Double)

        Dim m_Einstrahlungen As New List(Of List(Of Double))

        Dim m_ModuluebergabeparameterModulUebergabeParameter_ModulFlaeche_Qm As List(Of Double)
        Dim m_ModuluebergabeparameterModulUebergabeParameter_GeneratorInstallation As List(Of GeneratroInstallation)
        Dim m_Moduluebergabeparameterleistung_kW As List(Of Double)
        '########################################'

        m_ModuluebergabeparameterModulUebergabeParameter_TK_Pmpp_WProK = New List(Of Double)
        m_ModuluebergabeparameterModulUebergabeParameter_ETAabsolut = New List(Of Double)
        m_ModuluebergabeparameterModulUebergabeParameter_ModulFlaeche_Qm = New List(Of Double)
        m_ModuluebergabeparameterModulUebergabeParameter_GeneratorInstallation = New List(Of GeneratroInstallation)
        m_Moduluebergabeparameterleistung_kW = New List(Of Double)

        ' Trackers are visited in order 0..AnzahlMppTracker-1, and that order sets the list
        ' positions. If the inverter reports zero trackers, all lists come back empty.
        For i As Integer = 0 To p_verschaltung.Wechselrichter.AnzahlMppTracker - 1 Step 1

            ' The lookup key is orientation and tilt joined by a semicolon, for example "180;30".
            ' Both weather dictionaries must contain exactly this key. Otherwise the Dictionary
            ' indexer below throws KeyNotFoundException.
            Dim m_IndexAusrickatungNeigung As String = p_verschaltung.getAusrichtungAnMPPT(i) & ";" & p_verschaltung.getNeigungAnMPPT(i)
            Dim pvModul As Galnelio.[Interface].Elektrik.IPVModul = p_verschaltung.getPVModulAnMPPT(i)

            '###Filling lists###'
            m_Einstrahlungen.Add(p_Einstrahlung_kWhproQm(m_IndexAusrickatungNeigung))
            ' Trackers on the same orientation and tilt receive the same list instance from the
            ' dictionary, not a copy of it.
            m_UmgebungsTemperaturen.Add(p_UmgebungsTemperatur_Celsius(m_IndexAusrickatungNeigung))

            'Workaround# 29-07-0219#'
            'TK_Pmpp soll negativ sein. Wenn Null, dann negativen Wert berechnen'
            Dim m_TK_Pmpp_WProK As Double = pvModul.TK_Pmpp_WproK '> TK ist negativ also nicht '-' davorsetzen später#'
            ' A stored coefficient of zero is replaced by a value scaled to module power. For
            ' example, Pmpp 400 W gives -0.0042 × 400 = -1.68 W/K, so the sign stays negative.
            If m_TK_Pmpp_WProK = 0 Then
                m_TK_Pmpp_WProK = -0.0042 * pvModul.Pmpp_W
            End If
            Dim eta_stc As Double = pvModul.ETA_STC_absolut
            ' With no stored efficiency, it is derived from power over area at 1000 W/m². For
            ' example, 400 W on 1000 × 1700 mm (1.7 m²) gives 400 / (1000 × 1.7) ≈ 0.235.
            If eta_stc = 0.0 Then
                eta_stc = pvModul.Pmpp_W / (1000 * ((pvModul.Breite_mm * pvModul.Laenge_mm) / 1000000))
            End If
            m_ModuluebergabeparameterModulUebergabeParameter_TK_Pmpp_WProK.Add(m_TK_Pmpp_WProK)
            m_ModuluebergabeparameterModulUebergabeParameter_ETAabsolut.Add(eta_stc)
            ' The value added is area per kilowatt, not bare area. For example, 1.7 m² with 400 W
            ' gives 1.7 / 0.4 = 4.25 m²/kW.
            m_ModuluebergabeparameterModulUebergabeParameter_ModulFlaeche_Qm.Add((pvModul.Breite_mm * pvModul.Laenge_mm / 1000000) / (pvModul.Pmpp_W / 1000))
            '###############'

            m_ModuluebergabeparameterModulUebergabeParameter_GeneratorInstallation.Add(p_generatroInstallation(p_verschaltung.getInterneVerschaltungIndexAnMPPT(i).ToString))
            ' The installation dictionary is keyed by the tracker's internal wiring index as a
            ' string. A missing key throws, just as with the weather lookups.
            m_Moduluebergabeparameterleistung_kW.Add(p_verschaltung.getGeneratorLeistungAnMppt_kW(i))
        Next

        ' The lists are handed over without copies, so the caller owns and may change them.
        Return New Tuple(Of List(Of List(Of Double)), List(Of List(Of Double)), List(Of Double), List(Of Double), List(Of Double), List(Of GeneratroInstallation), List(Of Double))((m_Einstrahlungen), (m_UmgebungsTemperaturen), (m_ModuluebergabeparameterModulUebergabeParameter_TK_Pmpp_WProK), (m_ModuluebergabeparameterModulUebergabeParameter_ETAabsolut), (m_ModuluebergabeparameterModulUebergabeParameter_ModulFlaeche_Qm), (m_ModuluebergabeparameterModulUebergabeParameter_GeneratorInstallation), (m_Moduluebergabeparameterleistung_kW))
    End Function

#Region "Neue Funktionen - Findung symetrische Verschaltung für Anzahl Servicetechniker"

#Region "findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt"

    ''' <summary>
    ''' [05.05.2020]
    ''' </summary>
    ''' <param name="p_ListVerschaltung">Die Ausgangsliste symetrischer Verschaltungsmöglichkeiten</param>
    ''' <param name="p_ModulAnzahlen">Die restanzahl von einem Dach</param>
    ''' <param name="p_AnzahlVorherigerVerschaltung">Die Anzahl der Untermodule in der Verschaltungsmöglichkeit eines Daches</param>
    ''' <param name="p_LeistungsverhhaeltnissVorherigeVeschatung">Sie dient als Referenz. Direkt nach deren Nutzung sollte NOTHING übergeben werden </param>
    ''' <returns>Die nxten symetrischen Verschaltung oder nothing</returns>
    Public Function findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(p_ListVerschaltung As List(Of Verschaltung), p_ListeDachInfo As List(Of DachInfo),
                                                                             p_ModulAnzahlen As List(Of Integer), p_AnzahlVorherigerVerschaltung As Integer, p_LeistungsverhhaeltnissVorherigeVeschatung As Double, p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                                                                             Optional p_VerschiebungsFaktor As Double = 0.0, Optional p_WechselrichterTyp As String = Nothing, Optional p_WechselrichterHersteller As String = Nothing) As Verschaltung

        ' m_bestVerschaltungAnzahl holds the multiplier of the current best candidate. Its value
        ' of -1 means nothing has been chosen yet.
        Dim m_bestVerschaltung As Verschaltung = Nothing
        Dim m_bestVerschaltungAnzahl As Integer = -1
        ' The parameters are copied into locals that the filter lambdas capture. m_ModulAnzahlen
        ' is the same list object as p_ModulAnzahlen, not a copy.
        Dim m_ModulAnzahlen = p_ModulAnzahlen
        Dim m_LeistungsverhhaeltnissVorherigeVeschatung = p_LeistungsverhhaeltnissVorherigeVeschatung
        Dim m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
        Dim m_VerschiebungsFaktor As Double = p_VerschiebungsFaktor
        Dim m_WechselrichterTyp As String = p_WechselrichterTyp
        Dim m_WechselrichterHersteller As String = p_WechselrichterHersteller


        Dim m_TempListVerschaltung As List(Of Verschaltung)

        ' Three passes relax the inverter rule step by step. Pass 1 needs the same inverter type,
        ' pass 2 the same manufacturer and pass 3 accepts any inverter. The loop stops at the
        ' first pass that yields a result, so a closer inverter match always wins over a better
        ' multiplier in a later pass.
        For j As Integer = 1 To 3

            ' Each pass starts again from the full input list. Where(...).ToList builds new lists,
            ' so p_ListVerschaltung itself is never filtered in place.
            m_TempListVerschaltung = p_ListVerschaltung

            ' Roof i in p_ModulAnzahlen is paired with p_ListeDachInfo(i) by position, so the info
            ' list must be at least as long as the count list.
            For i As Integer = 0 To m_ModulAnzahlen.Count - 1

                Dim m_DachID As Integer = p_ListeDachInfo(i).DachID
                ' A fresh local is made on each iteration, and ToList runs the filter at once, so
                ' each lambda sees the roof index of its own iteration.
                Dim m_IndexDach As Integer = i

                ' All three cases share one roof rule. If modules remain, the candidate must place
                ' some modules on the roof and divide the remainder evenly; for example, 12
                ' remaining with 4 per candidate passes, while 12 with 5 fails. If nothing
                ' remains, the candidate must place none. The power ratio must also lie within the
                ' given percentage of the reference.
                Select Case j
                    ' With the default Nothing for p_WechselrichterTyp, VB string equality treats
                    ' it like an empty string, so only inverters with an empty type pass this
                    ' pass.
                    Case 1 '###gleicher Wechselrichtertyp###'
                        If m_TempListVerschaltung IsNot Nothing Then m_TempListVerschaltung = m_TempListVerschaltung.Where(Function(bal) ((m_ModulAnzahlen(m_IndexDach) > 0 AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) > 0 AndAlso m_ModulAnzahlen(m_IndexDach) Mod bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) = 0) OrElse
                                                                                                                                       (m_ModulAnzahlen(m_IndexDach) = 0 AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) = 0)) AndAlso
                                                                                                                                      Math.Abs(m_LeistungsverhhaeltnissVorherigeVeschatung - bal.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)) <= m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent AndAlso
                                                                                                                                      bal.Wechselrichter.Typ = m_WechselrichterTyp).ToList
                    Case 2 '###gleicher Wechselrichterhersteller###'
                        If m_TempListVerschaltung IsNot Nothing Then m_TempListVerschaltung = m_TempListVerschaltung.Where(Function(bal) ((m_ModulAnzahlen(m_IndexDach) > 0 AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) > 0 AndAlso m_ModulAnzahlen(m_IndexDach) Mod bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) = 0) OrElse
                                                                                                                                       (m_ModulAnzahlen(m_IndexDach) = 0 AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) = 0)) AndAlso
                                                                                                                                      Math.Abs(m_LeistungsverhhaeltnissVorherigeVeschatung - bal.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)) <= m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent AndAlso
                                                                                                                                      bal.Wechselrichter.Hersteller = m_WechselrichterHersteller).ToList
                    Case 3 '###beliebiger Wechselrichter###'
                        If m_TempListVerschaltung IsNot Nothing Then m_TempListVerschaltung = m_TempListVerschaltung.Where(Function(bal) ((m_ModulAnzahlen(m_IndexDach) > 0 AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) > 0 AndAlso m_ModulAnzahlen(m_IndexDach) Mod bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) = 0) OrElse
                                                                                                                                       (m_ModulAnzahlen(m_IndexDach) = 0 AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_DachID) = 0)) AndAlso
                                                                                                                                      Math.Abs(m_LeistungsverhhaeltnissVorherigeVeschatung - bal.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor)) <= m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent).ToList

                End Select
                ' Once no candidate survives a roof, the remaining roofs are skipped for this
                ' pass, and the check below moves on to the next pass.
                If m_TempListVerschaltung Is Nothing OrElse m_TempListVerschaltung.Count = 0 Then Exit For
            Next

            ' A null or empty result falls to the Else branch and goes straight to the next pass.
            If m_TempListVerschaltung IsNot Nothing AndAlso m_TempListVerschaltung.Count <> 0 Then

                ' Multiplier check. For each roof where the candidate places modules,
                ' floor(remaining / per-candidate) must come out the same. For example, remaining
                ' [12, 8] against candidate [6, 4] gives 2 and 2, so the multiplier is 2.
                ' Remaining [12, 8] against [3, 4] gives 4 and 2, so the candidate is rejected.
                Dim m_SortedListVerschaltungen As List(Of Verschaltung) = m_TempListVerschaltung.ToList
                For Each b In m_SortedListVerschaltungen

                    Dim m_Mehrzahl As Integer = -1
                    Dim everythingFits As Boolean = True

                    For i As Integer = 0 To m_ModulAnzahlen.Count - 1
                        Dim modulAnzahl As Integer = b.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(i).DachID)
                        If modulAnzahl > 0 Then
                            ' Roofs where the candidate places no modules are skipped, so they
                            ' never set or contradict the multiplier.
                            If m_Mehrzahl < 0 Then
                                m_Mehrzahl = CInt(Math.Floor(m_ModulAnzahlen(i) / modulAnzahl))
                            ElseIf m_Mehrzahl <> CInt(Math.Floor(m_ModulAnzahlen(i) / modulAnzahl)) Then
                                everythingFits = False
                                Exit For
                            End If
                        End If
                    Next
                    If Not everythingFits Then Continue For

                    ' Only multipliers up to p_AnzahlVorherigerVerschaltung count, and among those
                    ' the smallest wins. On a tie the earlier candidate stays because the
                    ' comparison is strict. A candidate with no modules on any roof keeps -1,
                    ' passes this test and beats any positive multiplier.
                    If m_Mehrzahl <= p_AnzahlVorherigerVerschaltung Then
                        If m_bestVerschaltung Is Nothing Then
                            m_bestVerschaltung = b
                            m_bestVerschaltungAnzahl = m_Mehrzahl
                        ElseIf m_bestVerschaltungAnzahl > m_Mehrzahl Then
                            m_bestVerschaltung = b
                            m_bestVerschaltungAnzahl = m_Mehrzahl
                        End If
                    End If
                Next

                ' A pass that finds surviving candidates but none within the multiplier limit goes
                ' on to the next, looser pass.
                If m_bestVerschaltung IsNot Nothing Then Exit For '###we found the best one###'

            Else
                Continue For '###try a second step###'
            End If

        Next

        ' Returns Nothing if p_ListVerschaltung is Nothing or if no pass gives an acceptable
        ' candidate.
        Return m_bestVerschaltung
    End Function

#End Region
    ''' <summary>
    ''' Returns False if any terminal's string MPP voltage at the given minimum temperature breaks
    ''' the inverter's power-ratio-dependent voltage limit. It returns True for other variants, for
    ''' missing or negative curve points, and when the power ratio is at or below the first curve
    ''' point.
    ''' </summary>
    Public Function CheckLvUmppKostal(p_Verschaltung As Verschaltung, p_MinTemperaturGrad As Double, p_EinstrahlungWProQm As Double, p_AuslegungsVariante As Auslegung.[Enum].AuslegungsVariante) As Boolean

        Dim m_Leistungsverhaeltnis As Double
        Dim m_i As Integer
        Dim m_MaxUmpp As Double
        Dim m_StrangUmpp As Decimal
        Dim m_AnzahlZellen As Integer

        ' Only the four variants listed are checked. Every other variant passes without any
        ' calculation.
        If p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalStandard AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalBA AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalEPCmitMischen AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalEPC Then
            Return True
        End If

        'Kennlinie des Wechselrichters muss gepflegt sein
        If p_Verschaltung.Wechselrichter.LvUmppMaxX1 = 0 OrElse p_Verschaltung.Wechselrichter.LvUmppMaxY1 = 0 OrElse
           p_Verschaltung.Wechselrichter.LvUmppMaxX2 = 0 OrElse p_Verschaltung.Wechselrichter.LvUmppMaxY2 = 0 Then
            Return True
        End If
        If p_Verschaltung.Wechselrichter.LvUmppMaxX1 < 0 OrElse p_Verschaltung.Wechselrichter.LvUmppMaxY1 < 0 OrElse
           p_Verschaltung.Wechselrichter.LvUmppMaxX2 < 0 OrElse p_Verschaltung.Wechselrichter.LvUmppMaxY2 < 0 Then
            Return True
        End If

        ' The dynamic power ratio replaces the static one only when a positive peak per m² is set.
        m_Leistungsverhaeltnis = p_Verschaltung.getLeistungsverhaeltnis_prozent(True, True, p_Verschaltung.CosPhi_Eingestellt)
        If p_Verschaltung.LeistungsPeak_WproQm > 0 Then
            m_Leistungsverhaeltnis = p_Verschaltung.getLeistungsverhaeltnisDynamisch_Prozent(True, True, p_Verschaltung.CosPhi_Eingestellt)
        End If

        For m_i = 0 To p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) - 1
            ' The power ratio does not depend on m_i. So when it is at or below X1, every terminal
            ' is skipped and the function returns True.
            If m_Leistungsverhaeltnis <= p_Verschaltung.Wechselrichter.LvUmppMaxX1 Then Continue For

            m_AnzahlZellen = p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.ZellenInReihe
            ' If the cell count is missing, it is estimated from Uoc over 0.6 and rounded up. For
            ' example, Uoc 40 V gives 40 / 0.6 = 66.7, which becomes 67.
            If m_AnzahlZellen <= 0 Then
                m_AnzahlZellen = CInt(Math.Ceiling(p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.Uoc_V / 0.6))
            End If

            ' The module MPP voltage at minimum temperature is multiplied by the number of modules
            ' per string to give the string voltage.
            m_StrangUmpp = Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(CDec(p_MinTemperaturGrad), CDec(p_EinstrahlungWProQm), Celltechnology.kristallin, m_AnzahlZellen,
                                                                              p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.Uoc_V,
                                                                              p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.Umpp_V,
                                                                              p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.Isc_A,
                                                                              p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.Impp_A,
                                                                              p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.TK_Impp_AproK,
                                                                              p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).PVModul.TK_Umpp_VproK,
                                                                              10000D, 0.00000000000000000018D, 0.0000000000000000001602D, 298.15D, 273.15D, 25D, 1000D, 0.00000000000000000000001381D) *
                           p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(m_i).AnzahlModuleProString

            ' At or above X2 the flat limit Y2 applies, and reaching it fails the check. Between
            ' X1 and X2 the interpolated limit from calcMaxUmpp applies, and only going strictly
            ' above it fails.
            If m_Leistungsverhaeltnis >= p_Verschaltung.Wechselrichter.LvUmppMaxX2 Then
                If m_StrangUmpp >= p_Verschaltung.Wechselrichter.LvUmppMaxY2 Then Return False
            Else
                ' calcMaxUmpp uses the static power ratio, not the dynamic one chosen above. For
                ' the mixing variant it returns UmppMax_V instead of an interpolated value.
                m_MaxUmpp = calcMaxUmpp(p_Verschaltung, p_AuslegungsVariante)
                If m_StrangUmpp > m_MaxUmpp Then Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns the maximum MPP voltage allowed at the wiring's static power ratio. For three of the
    ''' variants with all curve points non-zero, this is a straight line through (X1, Y1) and (X2,
    ''' Y2). In every other case it is the inverter's UmppMax_V.
    ''' </summary>
    Public Function calcMaxUmpp(p_Verschaltung As Verschaltung, p_AuslegungsVariante As Auslegung.[Enum].AuslegungsVariante) As Double
        Dim m_LVNebenUmpp As Double
        Dim m_Leistungsverhaeltnis As Double = p_Verschaltung.getLeistungsverhaeltnis_prozent(True, True, p_Verschaltung.CosPhi_Eingestellt)

        If p_AuslegungsVariante = Auslegung.[Enum].AuslegungsVariante.KostalStandard OrElse
           p_AuslegungsVariante = Auslegung.[Enum].AuslegungsVariante.KostalBA OrElse
           p_AuslegungsVariante = Auslegung.[Enum].AuslegungsVariante.KostalEPC Then

            If p_Verschaltung.Wechselrichter.LvUmppMaxX1 <> 0 AndAlso p_Verschaltung.Wechselrichter.LvUmppMaxY1 <> 0 AndAlso
               p_Verschaltung.Wechselrichter.LvUmppMaxX2 <> 0 AndAlso p_Verschaltung.Wechselrichter.LvUmppMaxY2 <> 0 Then
                'Interpolation
                'Umpp = m * Leistungsverhaeltnis + b'
                Dim m As Double = (p_Verschaltung.Wechselrichter.LvUmppMaxY2 - p_Verschaltung.Wechselrichter.LvUmppMaxY1) / (p_Verschaltung.Wechselrichter.LvUmppMaxX2 - p_Verschaltung.Wechselrichter.LvUmppMaxX1)
                ' For example, X1 = 100, Y1 = 800, X2 = 150, Y2 = 600 gives m = -200 / 50 = -4 and
                ' b = 800 + 400 = 1200. A ratio of 125 then gives 700 V. The line is not clamped,
                ' so ratios outside X1..X2 extrapolate.
                Dim b As Double = p_Verschaltung.Wechselrichter.LvUmppMaxY1 - m * p_Verschaltung.Wechselrichter.LvUmppMaxX1

                m_LVNebenUmpp = m * m_Leistungsverhaeltnis + b
                Return m_LVNebenUmpp
            End If
        End If

        Return p_Verschaltung.Wechselrichter.UmppMax_V
    End Function

    ''' <summary>
    ''' True only if the inverter has at least two trackers and trackers 0 and 1 both have positive
    ''' symmetric and asymmetric current and voltage limits. Other trackers are not examined.
    ''' </summary>
    Public Function AssysemtrischMoeglich(p_Verschaltung As Verschaltung) As Boolean
        ' Checking the count first keeps the index accesses to trackers 0 and 1 below in range.
        If p_Verschaltung.Wechselrichter.ListMPPTracker.Count <= 1 Then Return False

        If p_Verschaltung.Wechselrichter.ListMPPTracker(0).ImppMaxAssymetrisch_A <= 0 Then Return False
        If p_Verschaltung.Wechselrichter.ListMPPTracker(0).ImppMaxSymetrisch_A <= 0 Then Return False
        If p_Verschaltung.Wechselrichter.ListMPPTracker(0).UmppMinAssymetrisch_V <= 0 Then Return False
        If p_Verschaltung.Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V <= 0 Then Return False

        If p_Verschaltung.Wechselrichter.ListMPPTracker(1).ImppMaxAssymetrisch_A <= 0 Then Return False
        If p_Verschaltung.Wechselrichter.ListMPPTracker(1).ImppMaxSymetrisch_A <= 0 Then Return False
        If p_Verschaltung.Wechselrichter.ListMPPTracker(1).UmppMinAssymetrisch_V <= 0 Then Return False
        If p_Verschaltung.Wechselrichter.ListMPPTracker(1).UmppMinSymetrisch_V <= 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' [24.07.2020] Special Verschaltung für Kostal asymetrisch
    ''' </summary>
    ''' <param name="p_Verschaltung">Ausgangsverschaltung (asymetrisch/symetrisch)</param>
    ''' <param name="p_MaxTemperaturGrad">Max Temperatur (Grad Celsius)</param>
    ''' <param name="p_EinstrahlungWProQm">Einstrahlung (Watt pro Quadratmeter) </param>
    ''' <param name="p_AuslegungsVariante">KostalStandard, KostalEPC, KostalEPCmitMischen, KostalBA</param>
    Public Function IsKostalVerschaltungSymetrisch(p_Verschaltung As Verschaltung, p_MaxTemperaturGrad As Double, p_EinstrahlungWProQm As Double, p_AuslegungsVariante As Auslegung.[Enum].AuslegungsVariante) As Boolean

        Dim l_StrangImppV1 As Decimal
        Dim l_StrangImppV2 As Decimal
        Dim l_StrangUmppV1 As Decimal

        Dim l_AnzahlZellenV1 As Integer

        If p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalStandard AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalBA AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalEPCmitMischen AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalEPC Then
            ' Variants outside the four listed, wirings without usable asymmetric limits, wirings
            ' without exactly two terminals, and terminals missing a module all return True.
            Return True
        End If

        If Not AssysemtrischMoeglich(p_Verschaltung) Then Return True

        If p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) = 2 Then
            If p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul Is Nothing Then Return True
            If p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul Is Nothing Then Return True

            ' Called Impp here, but the value is the temperature-corrected short-circuit current
            ' of one string times the string count.
            l_StrangImppV1 = Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm),
                                                                               p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.TK_Isc_AproK,
                                                                               p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Isc_A, 25D, 1000D) *
                             p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlStrings

            l_StrangImppV2 = Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm),
                                                                               p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.TK_Isc_AproK,
                                                                               p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Isc_A, 25D, 1000D) *
                             p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).AnzahlStrings

            l_AnzahlZellenV1 = p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.ZellenInReihe
            If l_AnzahlZellenV1 <= 0 Then
                l_AnzahlZellenV1 = CInt(Math.Ceiling(p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Uoc_V / 0.6))
            End If

            ' The voltage uses the maximum temperature and TK_Uoc_VproK as its coefficient, and it
            ' is computed for terminal 0 only.
            l_StrangUmppV1 = Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), Celltechnology.kristallin, l_AnzahlZellenV1,
                                                                                p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Uoc_V,
                                                                                p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Umpp_V,
                                                                                p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Isc_A,
                                                                                p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Impp_A,
                                                                                p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.TK_Impp_AproK,
                                                                                p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.TK_Uoc_VproK,
                                                                                10000D, 0.00000000000000000018D, 0.0000000000000000001602D, 298.15D, 273.15D, 25D, 1000D, 0.00000000000000000000001381D) *
                             p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlModuleProString

            ' Returns True as soon as any of these three conditions holds. It returns False only
            ' when all three fail.
            If l_StrangImppV2 > p_Verschaltung.Wechselrichter.ListMPPTracker(1).ImppMaxAssymetrisch_A Then Return True
            If l_StrangImppV1 <= p_Verschaltung.Wechselrichter.ListMPPTracker(1).ImppMaxSymetrisch_A Then Return True
            If l_StrangUmppV1 < p_Verschaltung.Wechselrichter.ListMPPTracker(0).UmppMinAssymetrisch_V Then Return True

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' [06.08.2020] Special Verschaltung für Kostal asymetrisch
    ''' </summary>
    ''' <param name="p_Verschaltung">Ausgangsverschaltung (asymetrisch/symetrisch)</param>
    ''' <param name="p_MaxTemperaturGrad">Max Temperatur (Grad Celsius)</param>
    ''' <param name="p_EinstrahlungWProQm">Einstrahlung (Watt pro Quadratmeter) </param>
    ''' <param name="p_AuslegungsVariante">KostalStandard, KostalEPC, KostalEPCmitMischen, KostalBA ...</param>
    Public Function CheckKostalVerschaltungSymetrischAssymetrisch(p_Verschaltung As Verschaltung, p_MaxTemperaturGrad As Double, p_EinstrahlungWProQm As Double, p_AuslegungsVariante As Auslegung.[Enum].AuslegungsVariante) As Boolean

        ' Only two-terminal wirings are evaluated. The same guards as in
        ' IsKostalVerschaltungSymetrisch make every other case return True.
        Dim l_StrangImppV1 As Decimal
        Dim l_StrangImppV2 As Decimal

        Dim l_StrangUmppV1 As Decimal
        Dim l_StrangUmppV2 As Decimal

        Dim l_AnzahlZellenV1 As Integer
        Dim l_AnzahlZellenV2 As Integer

        If p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalStandard AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalBA AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalEPCmitMischen AndAlso
           p_AuslegungsVariante <> Auslegung.[Enum].AuslegungsVariante.KostalEPC Then
            Return True
        End If

        If Not AssysemtrischMoeglich(p_Verschaltung) Then Return True
        If p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) <> 2 Then Return True
        If p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul Is Nothing Then Return True
        If p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul Is Nothing Then Return True

        ' Currents are short-circuit current at maximum temperature times the string count on each
        ' terminal.
        l_StrangImppV1 = Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm),
                                                                           p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.TK_Isc_AproK,
                                                                           p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Isc_A, 25D, 1000D) *
                         p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlStrings

        l_StrangImppV2 = Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm),
                                                                           p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.TK_Isc_AproK,
                                                                           p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Isc_A, 25D, 1000D) *
                         p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).AnzahlStrings

        l_AnzahlZellenV1 = p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.ZellenInReihe
        If l_AnzahlZellenV1 <= 0 Then
            l_AnzahlZellenV1 = CInt(Math.Ceiling(p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Uoc_V / 0.6))
        End If

        ' Voltages at maximum temperature times modules per string give the lowest string MPP
        ' voltage used for the minimum-voltage limits.
        l_StrangUmppV1 = Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), Celltechnology.kristallin, l_AnzahlZellenV1,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Uoc_V,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Umpp_V,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Isc_A,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.Impp_A,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.TK_Impp_AproK,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul.TK_Uoc_VproK,
                                                                            10000D, 0.00000000000000000018D, 0.0000000000000000001602D, 298.15D, 273.15D, 25D, 1000D, 0.00000000000000000000001381D) *
                         p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlModuleProString

        l_AnzahlZellenV2 = p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.ZellenInReihe
        If l_AnzahlZellenV2 <= 0 Then
            l_AnzahlZellenV2 = CInt(Math.Ceiling(p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Uoc_V / 0.6))
        End If

        l_StrangUmppV2 = Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(CDec(p_MaxTemperaturGrad), CDec(p_EinstrahlungWProQm), Celltechnology.kristallin, l_AnzahlZellenV2,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Uoc_V,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Umpp_V,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Isc_A,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.Impp_A,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.TK_Impp_AproK,
                                                                            p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).PVModul.TK_Uoc_VproK,
                                                                            10000D, 0.00000000000000000018D, 0.0000000000000000001602D, 298.15D, 273.15D, 25D, 1000D, 0.00000000000000000000001381D) *
                         p_Verschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(1).AnzahlModuleProString

        'Symetrische Grenzen eingehalten
        If l_StrangUmppV2 >= p_Verschaltung.Wechselrichter.ListMPPTracker(1).UmppMinSymetrisch_V AndAlso
           l_StrangImppV2 <= p_Verschaltung.Wechselrichter.ListMPPTracker(1).ImppMaxSymetrisch_A AndAlso
           l_StrangImppV1 <= p_Verschaltung.Wechselrichter.ListMPPTracker(0).ImppMaxSymetrisch_A AndAlso
           l_StrangUmppV1 >= p_Verschaltung.Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V Then
            Return True
        End If

        'Asymetrische Grenzen
        If l_StrangImppV2 > p_Verschaltung.Wechselrichter.ListMPPTracker(1).ImppMaxAssymetrisch_A Then Return False
        ' Each tracker is compared with its own limits: terminal 0 with tracker 0 and terminal 1
        ' with tracker 1.
        If l_StrangImppV1 > p_Verschaltung.Wechselrichter.ListMPPTracker(0).ImppMaxAssymetrisch_A Then Return False
        If l_StrangUmppV1 < p_Verschaltung.Wechselrichter.ListMPPTracker(0).UmppMinAssymetrisch_V Then Return False
        If l_StrangUmppV2 < p_Verschaltung.Wechselrichter.ListMPPTracker(1).UmppMinAssymetrisch_V Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Prüft je MPP-Tracker, ob die MPP-Spannung der Stränge bei der minimalen Temperatur unter der maximalen MPP-Spannung
    ''' des Wechselrichters bleibt. Tracker ohne Module werden übersprungen.
    ''' </summary>
    Public Function CheckMppSpannung(p_Verschaltung As Verschaltung, p_MinTemperaturGrad As Double, p_EinstrahlungWProQm As Double, p_AuslegungsVariante As Auslegung.[Enum].AuslegungsVariante) As Boolean
        Dim l_Modul As Galnelio.Interface.Elektrik.IPVModul
        Dim l_StrangUmpp As Double

        ' A missing wiring or inverter fails the check rather than passing it.
        If p_Verschaltung Is Nothing OrElse p_Verschaltung.Wechselrichter Is Nothing Then Return False

        For l_MPPT As Integer = 0 To p_Verschaltung.Wechselrichter.AnzahlMppTracker - 1
            l_Modul = p_Verschaltung.getPVModulAnMPPT(l_MPPT)
            If l_Modul Is Nothing Then Continue For
            ' String voltage is the module MPP voltage at minimum temperature times the modules
            ' per string on this tracker. For example, 34 V × 20 = 680 V, which fails if UmppMax_V
            ' is 650.
            l_StrangUmpp = CDbl(l_Modul.getUmpp_V(CDec(p_MinTemperaturGrad), CDec(p_EinstrahlungWProQm))) * p_Verschaltung.getAnzahlModuleProStrangAnMPPT(l_MPPT)
            If l_StrangUmpp > CDbl(p_Verschaltung.Wechselrichter.UmppMax_V) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' True, wenn der Wechselrichter der Verschaltung ein SMA Sunny Highpower ist; dessen Tracker werden gegen den
    ''' Kurzschlussstrom statt gegen den maximalen Eingangsstrom geprüft.
    ''' </summary>
    Public Function IstVerschaltungFuerSMAsunnyHighPowerZulaessig(p_Verschaltung As Verschaltung) As Boolean
        ' Null manufacturer, family or type values become empty strings, so the string calls below
        ' cannot hit Nothing.
        If p_Verschaltung Is Nothing OrElse p_Verschaltung.Wechselrichter Is Nothing Then Return False
        Dim l_Hersteller As String = If(p_Verschaltung.Wechselrichter.Hersteller, String.Empty).ToUpperInvariant
        ' Family and type are joined, upper-cased and stripped of spaces, so "High Power" and
        ' "HighPower" both match.
        Dim l_Familie As String = (If(p_Verschaltung.Wechselrichter.ProductFamilyName, String.Empty) & " " & If(p_Verschaltung.Wechselrichter.Typ, String.Empty)).ToUpperInvariant.Replace(" ", String.Empty)
        Return l_Hersteller.Contains("SMA") AndAlso l_Familie.Contains("HIGHPOWER")
    End Function

    ''' <summary>
    ''' [06.08.2020] Gibt die Auslegungsvariante für übergebenen Artikelnummer zurück
    ''' </summary>
    Public Function getAuselgungsVariante(p_AuslegungsVariantenDic As Dictionary(Of String, Auslegung.[Enum].AuslegungsVariante), p_Artikelnummer As String) As Auslegung.[Enum].AuslegungsVariante
        ' A missing dictionary or unknown article number falls back to Standard. When the
        ' dictionary exists, a Nothing article number makes ContainsKey throw
        ' ArgumentNullException.
        If p_AuslegungsVariantenDic Is Nothing Then Return Auslegung.[Enum].AuslegungsVariante.Standard
        If Not p_AuslegungsVariantenDic.ContainsKey(p_Artikelnummer) Then Return Auslegung.[Enum].AuslegungsVariante.Standard

        Return p_AuslegungsVariantenDic(p_Artikelnummer)

    End Function

#End Region

End Class
End Namespace
