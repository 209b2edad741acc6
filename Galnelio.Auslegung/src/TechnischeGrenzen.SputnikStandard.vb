Partial Public Class TechnischeGrenzen

    ' Attribute
#Region "Attribute"

    ' Die Einstrahlung beeinflusst den Wirkungsgrad und beeinflusst damit die Einspeiseleistung.

    ' Die Mindesttemperatur spiegelt die Temperatur für Phasen mit niedrigen Temperaturen wieder. Es wird so sichergestellt, dass der
    ' Wechselrichter in jeder Situation voll ausgelastet werden kann.
    ' Da die meisten Wechselrichter einen bestimmten MPP-Bereich aufweisen, wird die Mindesttemperatur identisch zu diesem 
    ' Mindest-MPP Bereich ausgelegt.

    ' Die Maximaltemperatur spiegelt die Temperatur für Phasen mit hohen Temperaturen wieder. Es wird so sichergestellt, dass 
    ' die Gesamtleistung nicht zu groß wird, da es sonst zu einem Abschalten des Wechselrichters kommen kann. Die Maximaltemperatur
    ' sollte mit äußerst geringer Wahrscheinlichkeit überschritten werden.


    ' Die Ausgabe der Stringanzahl erfolgt als Array. 
    ' Das liegt daran, dass ein Wechselrichter mehrere MPP-Tracker hat, die unterschiedlich beschaltet sein können.


    ' Die Ausgabe der Modulanzahl erfolgt als Array. Das liegt daran, dass pro MPP-Tracker Gruppen von unterschiedlicher Größe
    ' vorhanden sein können. Beispiel: MPP1: 2 Strangs zu 6 Module; MPP2: 1 Strangs zu 8 Modulen; Summe 20 Module.


    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb


#End Region

    ' Assoziationen
#Region "Assoziationen"

#End Region

    ' Funktionen
#Region "Funktionen"

    ''' <summary>
    ''' Fills all limits from the current inverter, module and temperature fields. When
    ''' p_schreibeDebugstringTechnischMoeglicheVerschaltungen is True, a StringBuilder must be
    ''' passed, because Append is called on it directly.
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungSputnikStandard(ByVal p_InitialwerteVerwenden As Boolean, _
                                              Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing, _
                                              Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)

        Dim MPPT_index As Integer
        Dim debugIndex As Integer

        Dim spannungsFaktor As Double
        Dim minSpannung_V As Double


        '####################################################
        '######          A N Z A H L  S T R I N G S  ########
        ' Die Minimalanzahl an Strings ist mindestens 1.
        m_minAnzStrings = 1
        ' Maximale Anzahl an Strings anhand des maximalen Eingangsstromes des Wechselrichters.
        m_maxAnzStrings = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        ' The arrays are recreated on every call with one slot per MPP tracker. Index i always
        ' refers to ListMPPTracker item i.
        m_maxAnzStringsProMPPTracker = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        m_minAnzStringsProMPPTracker = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        m_maxAnzModuleProString = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        m_minAnzModuleProString = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}


        '####################################################
        '######          M P P - T R A C K E R  #############
        For MPPT_index = 0 To m_Wechselrichter.ListMPPTracker.Count - 1

            ' Maximale Anzahl an Modulen pro String. Hier wird die niedrige Temperatur berücksichtigt.
            m_maxAnzModuleProString(MPPT_index) = CInt(Math.Floor(CDbl(m_Wechselrichter.UdcMax_V) / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)))

            ' A factor of zero or less is treated as 1, so the module system voltage still
            ' applies unscaled instead of giving zero or negative module counts.
            spannungsFaktor = CDbl(My.Settings.FaktorMaxSystemspannung)
            If spannungsFaktor <= 0 Then
                spannungsFaktor = 1
            End If

            ' The smallest of three limits wins: the inverter input voltage and the module
            ' system voltage (both against open-circuit voltage), and the maximum MPP voltage
            ' (against MPP voltage). All use the low temperature, where module voltages are
            ' highest. Example: 1000 V / 45.3 V = 22.07, floored to 22 modules.
            m_maxAnzModuleProString(MPPT_index) = Math.Min(m_maxAnzModuleProString(MPPT_index), CInt(Math.Floor(CDbl(m_PVModul.UmaxSystem_V) * spannungsFaktor / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))
            m_maxAnzModuleProString(MPPT_index) = Math.Min(m_maxAnzModuleProString(MPPT_index), CInt(Math.Floor(CDbl(m_Wechselrichter.UmppMax_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

            ' Minimale Anzahl an Modulen pro String. Hier wird die hohe Temperatur berücksichtigt.
            minSpannung_V = CDbl(m_Wechselrichter.UmppMin_V)
            ' The start voltage only counts when it is positive. Otherwise the minimum MPP
            ' voltage alone sets the lower limit.
            If m_Wechselrichter.UStartMin > 0D Then
                minSpannung_V = CDbl(Math.Max(m_Wechselrichter.UStartMin, m_Wechselrichter.UmppMin_V))
            End If

            ' Ceiling makes the string voltage at the high temperature still reach
            ' minSpannung_V. Example: 200 V / 30.5 V = 6.56, so 7 modules.
            m_minAnzModuleProString(MPPT_index) = CInt(Math.Ceiling(minSpannung_V / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

            ' Maximale Anzahl an Strings pro MPP-Tracker anhand des maximalen Eingangsstromes des Trackers.
            m_maxAnzStringsProMPPTracker(MPPT_index) = CInt(Math.Floor(Controller.WechselrichterController.getIdcMax_A(MPPT_index, m_Wechselrichter) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

            If m_maxAnzStringsProMPPTracker(MPPT_index) = 0 Then
                m_maxAnzStringsProMPPTracker(MPPT_index) = 0
            End If

            ' Only the first tracker must carry a string, matching m_minAnzStrings = 1. The
            ' other trackers may stay empty.
            If MPPT_index = 0 Then
                m_minAnzStringsProMPPTracker(MPPT_index) = 1
            Else
                m_minAnzStringsProMPPTracker(MPPT_index) = 0
            End If

        Next


        '####################################################
        '######          B E Z U G S L E I S T U N G  #######
        m_bezugsleistung = CDbl(m_Wechselrichter.PacNenn_VA)

        ' Order of precedence: a positive preset value, then nominal or maximum input power
        ' depending on the inverter type (only if m_IstStrangWechsleichterBeachten is set),
        ' otherwise nominal power. m_VerschiebungsFaktor scales the result in every case.
        If My.Settings.Bezugsleistung_W > 0D Then
            ' Eine vorgegebene Bezugsleistung wird bevorzugt verwendet.
            m_bezugsleistung = CDbl(My.Settings.Bezugsleistung_W)
        ElseIf m_IstStrangWechsleichterBeachten Then
            If m_Wechselrichter.IstStrangwechselrichter Then
                m_bezugsleistung = CDbl(m_Wechselrichter.PacNenn_VA)
            Else
                m_bezugsleistung = CDbl(m_Wechselrichter.getPdcMax_W)
            End If
        End If

        ' Der Temperaturverschiebungsfaktor erzeugt wahrscheinlich minimale Anpassungen der möglichen Module am Wechselrichter.
        m_bezugsleistung *= m_VerschiebungsFaktor


        '####################################################
        '######          A N Z A H L  M O D U L E  a m  #####
        ' Kleinst mögliche Anzahl an Modulen am Wechselrichter
        m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))
        ' Anhand der reinen Leistungstechnik: maximal mögliche Anzahl der Module am Wechselrichter
        m_maxAnzModuleAmWechselrichter = CInt(Math.Floor(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))


        '####################################################
        '######          D E B U G S T R I N G  #############
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_minTemperaturFuerMpp_grad & "" & getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_minTemperaturFuerMpp_grad & "" & getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & getTempFuerIMPPBerechnung() & "" & getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()) & "")
            ' Only tracker 0 is written for the module limits, so this needs at least one MPP
            ' tracker.
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_maxAnzModuleProString(0) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_minAnzModuleProString(0) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_maxAnzStrings & "")

            ' Per-tracker string limits are numbered from 1 in the text.
            For debugIndex = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & (debugIndex + 1) & "" & m_maxAnzStringsProMPPTracker(debugIndex) & "")
            Next

            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_minAnzModuleAmWechselrichter & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & m_maxAnzModuleAmWechselrichter & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("")
        End If

    End Sub

#End Region

End Class
