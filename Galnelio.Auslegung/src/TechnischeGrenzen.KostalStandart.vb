Option Strict On
Imports Galnelio.Berechnung.Eingang.Auslegung
Imports Galnelio.Auslegung.Enum
Partial Public Class TechnischeGrenzen
#Region "PRIVATE"

#End Region
#Region "PROTECTED"

    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb

    ''' <summary>
    ''' Every per-tracker array must already hold one entry per element of
    ''' m_Wechselrichter.ListMPPTracker. The builder must not be Nothing whenever
    ''' p_schreibeDebugstringTechnischMoeglicheVerschaltungen is True. Module counts round up: a
    ''' reference power of 5000 at 85% with a 300 Pmpp module gives 4250 / 300 = 14.17, so 15.
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungKostalStandart(
                                                    ByVal p_InitialwerteVerwenden As Boolean,
                                                        Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As Text.StringBuilder = Nothing,
                                            Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)
        'Berechnung der minimalen Anzahl Module am Wechselrichter
        Me.m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(Me.m_bezugsleistung * Me.m_minLeistungsverhaeltnis_prozent / 100 / m_PVModul.Pmpp_W))
        'Berechnung der maximalen Anzahl Module am Wechselrichter
        Me.m_maxAnzModuleAmWechselrichter = CInt(Math.Ceiling(Me.m_bezugsleistung * Me.m_maxLeistungsverhaeltnis_prozent / 100 / m_PVModul.Pmpp_W))
        ' Trackers with a MinAnzahlStrings of zero or less get a string minimum of 0 and are
        ' skipped. This keeps the divisions by MinAnzahlStrings below from ever using zero or a
        ' negative count. Their module-per-string entries keep whatever they held before.
        For mppTrackerOhneStringWechselrichterzaehler = 0 To (m_Wechselrichter.ListMPPTracker.Count - 1)
            'schrittweises Abschalten der MPPTracker
            If m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).MinAnzahlStrings <= 0 Then
                Me.m_minAnzStringsProMPPTracker(mppTrackerOhneStringWechselrichterzaehler) = 0
                Continue For
            End If

            'Berechen der minimalen Anzahl an Modulen pro String anhand der maximalen Spannung bei minimaler Temperatur, die für Leerlauf auftreten kann
            'el2math:funktionsname = "U_mpp_max"
            'el2math:variable(Name="U_mpp_max") = "null"
            'el2math:variable(Name="U_leerlauf_max") = "null"
            'el2math:variable(Name="U_leerlauf_max_inclWR") = "null"
            m_minAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) = CInt(Math.Ceiling(Me.m_bezugsleistung / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).MinAnzahlStrings() / getUOC(Me.m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, Me.m_minTemperaturFuerLeerlauf_grad, m_PVModul)))
            'Wenn kein WR am Wechselrichter vorhanden ist, dann auslegung nur anhand der Strings vornehmen
            If Me.m_IstStrangWechsleichterBeachten = True Then
                'Berechen der minimalen Anzahl an Modulen pro String anhand der maximalen Spannung bei minimaler Temperatur, die für Leerlauf auftreten kann
                'el2math:funktionsname = "U_mpp_max"
                'el2math:variable(Name="U_mpp_max") = "null"
                'el2math:variable(Name="U_leerlauf_max") = "null"
                m_minAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) = CInt(Math.Ceiling(m_bezugsleistung / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).MinAnzahlStrings() / getUMPP(Me.m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, Me.m_maxTemperatur_grad, m_PVModul)))
            End If

            'Berechnen, ob die Anzahl an Strings in Abhängigkeit der Leistung gewählt werden kann
            'Hier wird berechnet die maximale Anzahl an Strings des MPP Trackers in Abhängigkeit der Leistung allein betrachtet
            'Darf die Leistung ein Potential von 2/3 (zum 1. Gatter) bzw. 4/3 (zum 2. Gatter) des Wechselrichters nicht übertreffen, dann kann die Modulanzahl nicht über die Stringanzahl geregelt werden
            'Daher Voraussetzung, dass die Leistung des PV-Moduls größer als 2/3 des Wechselrichters [(PV-Modul) / (WR)] [2/3 / 1 >= m_paar vom Modul / bezugsleistung_PVWR]
            'Wobei hier jedender Wechselrichter Ihr eigenes Gatter hat. Mit einer Eigenen Startleistung und Abschaltleistung (bei Netzbetrieb als VDE-Norm festgelegt)
            'Bei SolarEdge zB. gibt es noch einen Puffer bei der Startleistung. (reicht nicht für 100% Abdeckung mit 2 Strings auf einem MPP-Tracker)

            'Wenn Kostalversion, wird unabhängig von der Leistung eine 2er Verschaltung zugelassen.
            If IstKostalVariante(Me.m_AuslegungsVariante) = True Then
                ' For Kostal inverters the minimum is 1 string whatever the power. On the other
                ' branch the entry is set only when both module counts pass the check; otherwise
                ' it keeps its earlier value.
                m_minAnzStringsProMPPTracker(mppTrackerOhneStringWechselrichterzaehler) = 1
            Else
                'Wenn bei höherer Temperatur UND dann wenn bei geringerer Temperatur die Anzahl an Modulen die Bedingung nicht einhält, dann auslegung Anzahl Strings in Abhängigkeit der Leistung
                If Me.m_minAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) >= (Me.m_PVModul.Pmpp_W / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).AnzahlAnschlussklemmen) _
                        And Me.m_maxAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) >= (Me.m_PVModul.Pmpp_W / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).AnzahlAnschlussklemmen) Then
                    'dann auslegung der Anzahl der Strings in Abhängigkeit der Leistung
                    'Abweichung der Auslegung von der Vorgabe : Das eigentliche Verhältnis von Modul Pmpp zur Leistung des Wechselrichters sollte 2/3 (1 Gatter) bzw. 4/3 (2 Gatter) sein. D.h. ich muss 3 Module bei 1. Gatter bzw. 3 Module bei 2 Gatter anschließen. Einen Wechselrichter auszulegen mit 4 statt 3 Modulen, führt zu einem größeren Einspeisefehler kann aber immer noch nach DIN VDE 0126-1-1 im Bezug auf die Mittelleistung eines 10-Minütigen Mittelwerts ausgelegt sein. (Auslegung von 1,5% bei 4,45kw Anlagen)
                    m_minAnzStringsProMPPTracker(mppTrackerOhneStringWechselrichterzaehler) = 1
                End If
            End If
        Next
        'Berechnung der maximalen Anzahl Strings
        Me.m_maxAnzStrings = CInt(Math.Ceiling(m_Wechselrichter.getIdcMax_A * 0.99 / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))
        ' Unlike the first loop, no tracker is skipped here. Ceiling rounds the string limit up:
        ' 20 * 0.99 / 9 = 2.2 gives 3. The module cap below uses Math.Min, so it can only lower
        ' m_maxAnzModuleProString.
        For mppTrackerOhneStringWechselrichterzaehler = 0 To (m_Wechselrichter.ListMPPTracker.Count - 1)
            'Prüfen ob Wechselrichter maximale Anzahl an String erreichen würde
            'Berechnung der maximalen Anzahl Strings / MPPTracker
            'Wir multiplizieren mit 99% da 1% Toleranz angegeben wird.
            Me.m_maxAnzStringsProMPPTracker(mppTrackerOhneStringWechselrichterzaehler) = CInt(Math.Ceiling(Controller.WechselrichterController.getPdcMax_W(mppTrackerOhneStringWechselrichterzaehler, m_Wechselrichter) * 0.99 / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

            'Wenn bei geringerer Temperatur die Anzahl an Modulen die Bedingung einhält, dann auslegung der MaximalenAnzahlMoudle bei geringer Temperatur (bei voller Sonneneinstrahlung kann eine maximale Moduleranazahl vorliegen)
            If Me.m_minAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) <= (Me.m_PVModul.Pmpp_W / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).AnzahlAnschlussklemmen) _
                    And Me.m_maxAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) <= (Me.m_PVModul.Pmpp_W / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).AnzahlAnschlussklemmen) Then
                If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                    ' The header line is written once, and only if tracker 0 itself meets the cap
                    ' condition. When tracker 0 does not, later trackers write their lines without
                    ' a header.
                    If mppTrackerOhneStringWechselrichterzaehler = 0 Then
                        ' The value printed is the maximum power ratio in percent rounded up, not
                        ' a module count.
                        p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine(My.Resources.Ausgabetexte.technischeGrenzen_technischMoeglicheAnzahlModuleAmWechselrichter & vbTab & CInt(Math.Ceiling(m_maxLeistungsverhaeltnis_prozent)) & vbTab)
                    End If
                    ' This always reports tracker 0's entry, whichever tracker is being checked.
                    ' The value is written before the cap below can lower it.
                    p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine(My.Resources.Ausgabetexte.technischeGrenzen_verringertung_modulanzahl_trotz_moeglicher_maximalModuleAnzahl & vbTab & m_maxAnzModuleProString(0) & vbTab)
                End If
                'wenn kein Wechselrichter am Wechselrichter angeschlossen ist, dann Berechnung nur anhand der Strings vornehmen
                If Me.m_IstStrangWechsleichterBeachten = True Then
                    'dann Module im String auf Maximal Möglich trotzdem beschränken.
                    'Abweichung der Auslegung von der Vorgabe : Es wird die Größe der Anlage verringert, d.h. es wird der Puffer von 2/3 (1 Gatter) bzw 4/3 (2 Gatter) auf 0,95 bis 1,05 von angeschlossenem Moduloutput zu Wechselrichtereingangsleistung verkleinert. Somit wird die Anlage bis zu 30% kleiner. (ohne Anpassung der Dimensionierung der Trafos und Kabeldurschnitte)
                    m_maxAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler) = CInt(Math.Min(m_maxAnzModuleProString(mppTrackerOhneStringWechselrichterzaehler), Math.Ceiling(Me.m_PVModul.Pmpp_W / m_Wechselrichter.ListMPPTracker(mppTrackerOhneStringWechselrichterzaehler).AnzahlAnschlussklemmen)))
                End If
            End If
        Next
        ' This line is written once per call, after both loops, whenever the flag is set,
        ' independent of any tracker condition.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine(My.Resources.Ausgabetexte.technischeGrenzen_bezugsparameter & vbTab & m_Wechselrichter.BezugsleistungLV_W() & vbTab &
                                                                         " bei einer Temperatur von" & vbTab & Me.m_minTemperaturFuerLeerlauf_grad & vbTab &
                                                                         getUOC(Me.m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, Me.m_minTemperaturFuerLeerlauf_grad, m_PVModul) & vbTab)
        End If
    End Sub
#End Region
#Region "PUBLIC"
#End Region
End Class
