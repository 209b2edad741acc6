' Derives the wiring limits for connecting PV modules to an inverter: how many strings overall and
' per MPP tracker, how many modules per string, and how many modules in total. The general routine
' fills all of these per-instance fields from inverter ratings and module voltages and currents at
' limiting temperatures. The Fronius variant must run the general routine first, because that call
' creates the per-tracker arrays, and then overwrites the string counts.
Imports System.Text

Partial Public Class TechnischeGrenzen

    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb

    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungAllgemein(ByVal p_InitialwerteVerwenden As Boolean, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)
        Dim faktorSystemspannung As Double

        m_minAnzStrings = 1
        ' Floored ratio of the inverter's DC current limit to one string's MPP current, so extra
        ' strings that would exceed the limit are dropped.
        m_maxAnzStrings = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        ' The per-tracker arrays are recreated on each call, one slot per MPP tracker, so an
        ' earlier result never carries over.
        m_maxAnzStringsProMPPTracker = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        m_minAnzStringsProMPPTracker = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        m_maxAnzModuleProString = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        m_minAnzModuleProString = New Integer(m_Wechselrichter.ListMPPTracker.Count - 1) {}

        For i As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
            ' Open-circuit voltage is taken at the minimum temperature, where it peaks; for
            ' example, 1000 V / 45 V = 22.2 gives 22 modules.
            m_maxAnzModuleProString(i) = CInt(Math.Floor(CDbl(m_Wechselrichter.UdcMax_V) / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerLeerlauf_grad, m_PVModul)))

            ' A non-positive setting falls back to 1 so the module system-voltage limit is not
            ' driven to zero.
            faktorSystemspannung = CDbl(My.Settings.FaktorMaxSystemspannung)
            If faktorSystemspannung <= 0 Then
                faktorSystemspannung = 1
            End If
            ' Each Math.Min keeps the tightest of the inverter DC limit, the module system-voltage
            ' limit and the MPP upper limit.
            m_maxAnzModuleProString(i) = Math.Min(m_maxAnzModuleProString(i), CInt(Math.Floor(CDbl(m_PVModul.UmaxSystem_V) * faktorSystemspannung / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerLeerlauf_grad, m_PVModul))))
            m_maxAnzModuleProString(i) = Math.Min(m_maxAnzModuleProString(i), CInt(Math.Floor(CDbl(m_Wechselrichter.UmppMax_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

            ' MPP voltage at the maximum temperature is lowest, so Ceiling ensures the string
            ' still reaches the inverter's MPP minimum; for example, 200 V / 30 V = 6.67 gives 7.
            m_minAnzModuleProString(i) = CInt(Math.Ceiling(CDbl(m_Wechselrichter.UmppMin_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

            ' Math.Max with 1.0 keeps at least one string per tracker even if the tracker current
            ' is below the module current; for example, 9 A / 10 A = 0.9 still gives 1.
            m_maxAnzStringsProMPPTracker(i) = CInt(Math.Floor(Math.Max(m_Wechselrichter.getIdcMax_A(i) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()), 1.0)))
            m_minAnzStringsProMPPTracker(i) = 1
        Next

        m_bezugsleistung = berechneBezugsleistung(Math.Abs(m_VerschiebungsFaktor), True, m_Wechselrichter)

        ' Total module count is bounded by the reference power scaled by the percentage ratios;
        ' for example, 5000 W at 80% over 300 W is 13.33, which rounds up to 14, and at 120% it
        ' gives 20.
        m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))
        m_maxAnzModuleAmWechselrichter = CInt(Math.Floor(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))

        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_minTemperaturFuerMpp_grad) & "" & CStr(getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_minTemperaturFuerMpp_grad) & "" & CStr(getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(getTempFuerIMPPBerechnung()) & "" & CStr(getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())) & "")
            ' Only tracker 0's module-per-string limits are written to the debug text.
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_maxAnzModuleProString(0)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_minAnzModuleProString(0)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_maxAnzStrings) & "")

            For tracker As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(tracker + 1) & "" & CStr(m_maxAnzStringsProMPPTracker(tracker)) & "")
            Next

            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_minAnzModuleAmWechselrichter) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_maxAnzModuleAmWechselrichter) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("")
        End If
    End Sub

    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungFronius(ByVal p_InitialwerteVerwenden As Boolean, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)
        calcTechnischeGrenzenDerVerschaltungAllgemein(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungen)

        ' Replaces the general total with a value based on the current limit of the first tracker
        ' only.
        m_maxAnzStrings = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A(0) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        For i As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
            ' Unlike the general routine there is no floor of one, so a tracker whose current
            ' limit is below the string current gets 0; for example, 9 A / 10 A gives 0.
            m_maxAnzStringsProMPPTracker(i) = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A(i) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))
        Next

        ' This text is appended after the general routine's debug output, so the overwritten
        ' string counts appear a second time.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(m_maxAnzStrings) & "")

            For tracker As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & CStr(tracker + 1) & "" & CStr(m_maxAnzStringsProMPPTracker(tracker)) & "")
            Next
        End If
    End Sub
End Class
