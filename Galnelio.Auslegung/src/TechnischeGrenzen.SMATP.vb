' Computes the wiring limits for an inverter with several MPP trackers: the total string count
' from the DC current limit, modules per string and strings per tracker for each tracker, and the
' module count range from the rated AC power scaled by the power factor. All results go into
' shared fields of the partial class. The per-tracker arrays are reallocated on every call and
' sized to the tracker list, so they always match the current inverter. A summary can optionally
' be appended to the caller's StringBuilder.
Imports Galnelio.[Interface].Allgemein
Imports Galnelio.Auslegung.[Enum]

Partial Public Class TechnischeGrenzen

#Region "member"

    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb
#End Region
    ''' <summary>
    ''' Berechnet die technischen Grenzen der Verschaltung für SMA Wechselrichter mit mehreren MPP-Trackern.
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungSMATP(ByVal p_InitialwerteVerwenden As Boolean, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)

        Dim i As Integer
        Dim Mpp_max_normalnullgradU As Double

        ' The inverter-wide minimum is always reset to zero, and only the per-tracker minimums
        ' below require a string.
        m_minAnzStrings = 0

        ' Fix truncates, so the count never exceeds the current limit; for example 30 A / 8.4 A =
        ' 3.57 gives 3 strings.
        m_maxAnzStrings = CInt(Fix(m_Wechselrichter.getIdcMax_A / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        ' ReDim without Preserve discards the results of any earlier call. Each array holds one
        ' entry per tracker.
        ReDim m_maxAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_maxAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)

        For i = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
            'Die maximalen Module je String
            m_maxAnzModuleProString(i) = CInt(Fix(CDbl(m_Wechselrichter.UmppMax_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)))

            ' A non-positive factor falls back to 1, so the module's system voltage is then used
            ' unscaled.
            Mpp_max_normalnullgradU = CDbl(My.Settings.FaktorMaxSystemspannung)
            If Mpp_max_normalnullgradU <= 0 Then
                Mpp_max_normalnullgradU = 1
            End If

            ' Keeps the smaller of the tracker limit and the module system-voltage limit. For
            ' example, 1000 V × 1.0 / 35 V = 28.57 gives 28; if the MPP limit gave 22, then 22
            ' stays.
            m_maxAnzModuleProString(i) = Math.Min(m_maxAnzModuleProString(i), CInt(Fix(CDbl(m_PVModul.UmaxSystem_V) * Mpp_max_normalnullgradU / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))
            ' The maximum input voltage is met by the open-circuit voltage at the lowest temperature.
            m_maxAnzModuleProString(i) = Math.Min(m_maxAnzModuleProString(i), CInt(Fix(CDbl(m_Wechselrichter.UdcMax_V) / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerLeerlauf_grad, m_PVModul))))

            'Die minimalen Module je String
            m_minAnzModuleProString(i) = CInt(Math.Ceiling(CDbl(m_Wechselrichter.UmppMin_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

            ' Only the first tracker must carry at least one string; the other trackers may stay
            ' empty.
            If i <> 0 Then
                m_minAnzStringsProMPPTracker(i) = 0
            Else
                m_minAnzStringsProMPPTracker(i) = 1
            End If

            'Die maximale Anzahl Strings im Strompfad
            m_maxAnzStringsProMPPTracker(i) = CInt(Fix(m_Wechselrichter.getIdcMax_A(i) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))
        Next

        'Bei SMA WR mit Strangkoppelleitung wird die Anzahl Strings am zweiten Mpptracker begrenzt
        If m_maxAnzStringsProMPPTracker IsNot Nothing AndAlso m_maxAnzStringsProMPPTracker.Length > 1 Then
            ' The second tracker is capped at one string. Then, unless the node limit is -1 (no
            ' limit), it may be capped further by that limit.
            m_maxAnzStringsProMPPTracker(1) = Math.Min(m_maxAnzStringsProMPPTracker(1), 1)

            If m_MaxAnzahlKnotenpunkteStrangkoppelleitung <> -1 AndAlso m_maxAnzStringsProMPPTracker(1) > m_MaxAnzahlKnotenpunkteStrangkoppelleitung Then
                m_maxAnzStringsProMPPTracker(1) = m_MaxAnzahlKnotenpunkteStrangkoppelleitung
            End If
        End If

        ' The rated AC power, reduced by the absolute power factor, is the reference for the
        ' module count range; for example 5000 VA × |0.9| = 4500.
        m_bezugsleistung = CDbl(m_Wechselrichter.PacNenn_VA)

        'Festlegen der Bezugsleistungen in Abhängigkeit des Leistungsfaktors
        m_bezugsleistung = m_bezugsleistung * Math.Abs(m_VerschiebungsFaktor)

        ' Ceiling rounds up so the minimum power ratio is reached: 4500 × 80 / 100 / 250 W = 14.4
        ' gives 15 modules.
        m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))
        ' Fix rounds down so the maximum ratio is not exceeded: 4500 × 120 / 100 / 250 W = 21.6
        ' gives 21 modules.
        m_maxAnzModuleAmWechselrichter = CInt(Fix(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))

        ' When the flag is set, the builder must be passed in, because its default is Nothing and
        ' it is used without a check.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Technische Grenzen der Verschaltung:")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Mpp_min mittlere Spannung bei (" & m_minTemperaturFuerMpp_grad & ") = " & getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & " V")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Mpp_max mittlere Spannung bei (" & m_minTemperaturFuerMpp_grad & ") = " & getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & " V")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Mpp_max mittlerer Strom bei (" & getTempFuerIMPPBerechnung() & ") = " & getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()) & " A")
            ' Only the first tracker's modules-per-string limits are reported here, while string
            ' counts are listed for every tracker below.
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Maximal Anzahl Module in Reihe pro String: " & m_maxAnzModuleProString(0) & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Minimal Anzahl Module in Reihe pro String Min_Voc: " & m_minAnzModuleProString(0) & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Maximal Anzahl Strings: " & m_maxAnzStrings & ".")

            ' Trackers are numbered from 1 in the output, though the arrays are indexed from 0.
            For i = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Maximal Anzahl Strings  MPPTracker '" & i + 1 & "'wenn MPP_Max = " & m_maxAnzStringsProMPPTracker(i) & ".")
            Next

            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Minimal Anzahl Module am Wechselrichter: " & m_minAnzModuleAmWechselrichter & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Maximal Anzahl Module am Wechselrichter: " & m_maxAnzModuleAmWechselrichter & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Ende technische Grenzen der Verschaltung.")
        End If
    End Sub

End Class
