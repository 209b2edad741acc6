' Works out the technical wiring limits for one inverter and PV module pairing, and stores them in
' member fields that the rest of the partial class reads. Voltage limits set the minimum and
' maximum modules per string. Current limits set the maximum strings in total and per MPP tracker.
' A reference power and the percentage power ratios set the minimum and maximum modules at the
' inverter. The per-tracker arrays are rebuilt on each call, so this must run before those fields
' are read.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Wetter
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Helper

Partial Public Class TechnischeGrenzen

#Region "globale Variablen"

#End Region

#Region "Konstanten"

#End Region

#Region "Kaco NT3"
    ''' <summary>
    ''' p_InitialwerteVerwenden is passed unchanged to every voltage and current getter. Optionally,
    ''' a summary of the results is appended to the caller's StringBuilder.
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungKacoTL3(p_InitialwerteVerwenden As Boolean,
                                                                      Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing,
                                                                      Optional p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)

        Dim MPPTracker As Integer
        Dim i As Integer
        Dim faktorUSys As Double

        '//Berechnung der technischen Grenzen
        '##############################################################################
        m_minAnzStrings = 0

        '//Max-Grenze für maximalen Strang
        '--------------------------------------------------------------
        m_maxAnzStrings = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A * iDCMaxFaktor / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        ' ReDim throws away the previous contents and sizes each array to the tracker count. With
        ' no trackers, the arrays are empty and the loop below does not run.
        ReDim m_maxAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_maxAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)

        ' For each tracker, the maximum modules per string is the inverter's DC voltage limit
        ' times the factor, divided by the open-circuit voltage at the minimum temperature,
        ' rounded down. For example, 1000 V / 45 V gives 22. The minimum is the lowest MPP voltage
        ' divided by the MPP voltage at the maximum temperature, rounded up: 200 / 30 gives 7.
        ' Strings per tracker use that tracker's current limit divided by the MPP current.
        For MPPTracker = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
            '//Max Anzahl an Module pro String
            '--------------------------------------------------------------------------------------
            m_maxAnzModuleProString(MPPTracker) = CInt(Math.Floor(CDbl(m_Wechselrichter.UdcMax_V) * uSysMaxFaktor / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)))
            ' The module's own system voltage limit uses the same factor.
            faktorUSys = uSysMaxFaktor
            ' The tighter of the two voltage limits wins. For example, 600 V / 45 V gives 13, so
            ' the result is min(22, 13) = 13.
            m_maxAnzModuleProString(MPPTracker) = Math.Min(m_maxAnzModuleProString(MPPTracker), CInt(Math.Floor(CDbl(m_PVModul.UmaxSystem_V) * faktorUSys / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

            '//Bestimme die minimalen Moduleanzahlen pro String..
            'Rechnung: Eingangsspannung / (Spannung pro Modul)
            '---------------------------------------------------
            m_minAnzModuleProString(MPPTracker) = CInt(Math.Ceiling(CDbl(m_Wechselrichter.UmppMin_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

            '//Max. Anzahl an parallelen PV-Strängen pro MPP-Tracker
            '----------------------------------------------------------------------------
            m_maxAnzStringsProMPPTracker(MPPTracker) = CInt(Math.Floor(Controller.WechselrichterController.getIdcMax_A(MPPTracker, m_Wechselrichter) * iDCMaxFaktor / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

            '//min Anzahl an parallelen Strings pro MPP Tracker
            '----------------------------------------------------------------
            If MPPTracker = 0 Then
                ' The first tracker must carry at least one string.
                m_minAnzStringsProMPPTracker(MPPTracker) = 1
            Else
                ' Other trackers may stay empty.
                m_minAnzStringsProMPPTracker(MPPTracker) = 0
            End If
        Next

        ' Reference power is chosen in this order: a positive setting wins. Otherwise, when the
        ' flag is set, a string inverter uses its AC nominal power and any other uses its DC
        ' nominal power. In all remaining cases, the AC nominal power is kept.
        m_bezugsleistung = CDbl(m_Wechselrichter.PacNenn_VA)
        If My.Settings.Bezugsleistung_W > 0D Then
            m_bezugsleistung = CDbl(My.Settings.Bezugsleistung_W)
        ElseIf m_IstStrangWechsleichterBeachten = True Then
            If m_Wechselrichter.IstStrangWechselrichter Then
                m_bezugsleistung = CDbl(m_Wechselrichter.PacNenn_VA)
            Else
                m_bezugsleistung = CDbl(m_Wechselrichter.PdcNenn_W)
            End If
        End If
        ' Only the size of the factor counts, not its sign. A factor of zero makes both module
        ' totals zero.
        m_bezugsleistung *= Math.Abs(m_VerschiebungsFaktor)

        ' Rounding up here and down on the next line keeps the totals inside the power-ratio band.
        ' For example, 10000 W at 80 % with 400 W modules needs ceil(20) = 20 modules, and at 120
        ' % allows floor(30) = 30.
        m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100.0 / CDbl(m_PVModul.Pmpp_W)))
        m_maxAnzModuleAmWechselrichter = CInt(Math.Floor(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100.0 / CDbl(m_PVModul.Pmpp_W)))

        ' When this flag is true, the caller must also pass a StringBuilder.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_minTemperaturFuerMpp_grad) & "" & CStr(getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_minTemperaturFuerMpp_grad) & "" & CStr(getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(getTempFuerIMPPBerechnung()) & "" & CStr(getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())) & "")
            ' Only the first tracker's module counts are reported; the loop above computes the
            ' same counts for every tracker.
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("PV Module pro String: " & CStr(m_maxAnzModuleProString(0)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_minAnzModuleProString(0)) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Pv Module pro Strang: " & CStr(m_maxAnzStrings) & "")
            For i = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                ' Trackers are numbered from 1 in this output.
                p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Stränge pro MPP-Tracker (Max): " & CStr(i + 1) & "" & CStr(m_maxAnzStringsProMPPTracker(i)) & "")
            Next
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("PV Module am Wechselrichter (Min): " & CStr(m_minAnzModuleAmWechselrichter) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_maxAnzModuleAmWechselrichter) & "")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("")
        End If
    End Sub

#End Region

End Class
