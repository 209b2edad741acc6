' Computes the wiring limits for one inverter and PV module: how many strings in total and per MPP
' tracker, how many modules per string, and how many modules the inverter may take. The voltage
' bounds use the module's open-circuit and MPP voltage at the minimum temperature, and its MPP
' voltage at the maximum temperature. The current bounds use the MPP current at
' getTempFuerIMPPBerechnung(). Results are written to members of the partial class rather than
' returned, so callers must run this before reading them. An optional StringBuilder receives a
' debug summary.
Imports System.Text

Imports Galnelio.Interface.Elektrik
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Typ.Elektrik.Strom
Imports Galnelio.Typ.Elektrik.Leistung
Imports Galnelio.Typ.Allgemein
Imports Galnelio.Typ.ThermischeEigenschaften
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Helper.StringHelper

Partial Public Class TechnischeGrenzen

#Region "Variablen"
    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb
#End Region

#Region "Sputnik MT"
    ''' <summary>
    ''' p_InitialwerteVerwenden is passed unchanged to every getUOC, getUMPP and getIMPP call. When
    ''' p_schreibeDebugstringTechnischMoeglicheVerschaltungen is True, the builder must not be
    ''' Nothing, or AppendLine throws a NullReferenceException.
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungSputnikMT(ByVal p_InitialwerteVerwenden As Boolean,
                                           Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)
        Dim i_SpannungsFaktor As Double
        Dim i_minSpannung As Double

        Me.m_minAnzStrings = 0
        ' Floored, so the strings' total current at getTempFuerIMPPBerechnung() stays within
        ' praefIMaxMpp; for example 30 A / 9.5 A = 3.15 gives 3 strings.
        Me.m_maxAnzStrings = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        ' All four arrays are recreated on every call, one slot per MPP tracker, so earlier
        ' results are discarded.
        Me.m_maxAnzStringsProMPPTracker = New Int32(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        Me.m_minAnzStringsProMPPTracker = New Int32(m_Wechselrichter.ListMPPTracker.Count - 1) {}
        Me.m_maxAnzModuleProString = New Int32(Me.m_Wechselrichter.ListMPPTracker.Count - 1) {}
        Me.m_minAnzModuleProString = New Int32(Me.m_Wechselrichter.ListMPPTracker.Count - 1) {}

        '-----------------------------------------
        For i_MPPTracker = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
            ' Divides UdcMax_V by UOC at m_minTemperaturFuerMpp_grad and floors the result, so the
            ' string's open-circuit voltage stays at or below the limit; for example 1000 V / 45.2
            ' V = 22.12 gives 22. None of the voltage bounds depend on the tracker index, so every
            ' tracker gets the same module limits.
            Me.m_maxAnzModuleProString(i_MPPTracker) = CInt(Math.Floor(m_Wechselrichter.UdcMax_V / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)))

            ' A setting of zero or below falls back to 1, so the bound becomes the module's own
            ' UmaxSystem_V.
            i_SpannungsFaktor = My.Settings.FaktorMaxSystemspannung
            If i_SpannungsFaktor <= 0 Then
                i_SpannungsFaktor = 1
            End If
            ' Math.Min keeps the smallest candidate, so this and the next bound can only lower the
            ' limit from the line above, never raise it.
            Me.m_maxAnzModuleProString(i_MPPTracker) = Math.Min(m_maxAnzModuleProString(i_MPPTracker),
                                                                CInt(Math.Floor(m_PVModul.UmaxSystem_V * i_SpannungsFaktor / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

            ' The third cap compares UmppMax_V with the MPP voltage at the same minimum
            ' temperature.
            Me.m_maxAnzModuleProString(i_MPPTracker) = Math.Min(m_maxAnzModuleProString(i_MPPTracker),
                                                                CInt(Math.Floor(Me.m_Wechselrichter.UmppMax_V / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, Me.m_minTemperaturFuerMpp_grad, Me.m_PVModul))))

            ' The start voltage counts only when it is positive; for example UmppMin_V 200 V and
            ' UStartMin 250 V give 250 V.
            i_minSpannung = m_Wechselrichter.UmppMin_V
            If m_Wechselrichter.UStartMin > 0 Then
                i_minSpannung = Math.Max(m_Wechselrichter.UStartMin, m_Wechselrichter.UmppMin_V)
            End If
            ' Uses the MPP voltage at m_maxTemperatur_grad and rounds up, so the string still
            ' reaches i_minSpannung; for example 250 V / 31 V = 8.06 gives 9 modules.
            Me.m_minAnzModuleProString(i_MPPTracker) = CInt(Math.Ceiling(i_minSpannung / getUMPP(Me.m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

            ' Floors in the same way as m_maxAnzStrings, but against this tracker's own current
            ' limit from WechselrichterController.
            Me.m_maxAnzStringsProMPPTracker(i_MPPTracker) = CInt(Math.Floor(Controller.WechselrichterController.getIdcMax_A(i_MPPTracker, m_Wechselrichter) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))
            ' A zero result, meaning one string's current exceeds the tracker limit, is raised to
            ' 1, so every tracker can take at least one string.
            If Me.m_maxAnzStringsProMPPTracker(i_MPPTracker) = 0 Then
                Me.m_maxAnzStringsProMPPTracker(i_MPPTracker) = 1
            End If

            ' The first tracker must carry at least one string; the others may stay empty.
            If i_MPPTracker = 0 Then
                Me.m_minAnzStringsProMPPTracker(i_MPPTracker) = 1
            Else
                Me.m_minAnzStringsProMPPTracker(i_MPPTracker) = 0
            End If
        Next
        '-----------------------------------------

        Me.m_bezugsleistung = m_Wechselrichter.BezugsleistungLV_W
        ' Precedence: a positive setting wins. Otherwise, when m_IstStrangWechsleichterBeachten is
        ' set, an inverter that is not a string inverter uses getPdcMax_W. Every other case keeps
        ' BezugsleistungLV_W.
        If My.Settings.Bezugsleistung_W > 0 Then
            Me.m_bezugsleistung = My.Settings.Bezugsleistung_W
        ElseIf Me.m_IstStrangWechsleichterBeachten Then
            If m_Wechselrichter.IstStrangWechselrichter Then
                Me.m_bezugsleistung = m_Wechselrichter.BezugsleistungLV_W
            Else
                Me.m_bezugsleistung = m_Wechselrichter.getPdcMax_W
            End If
        End If
        ' Math.Abs makes a negative shift factor scale the power the same way as its positive
        ' value.
        Me.m_bezugsleistung *= Math.Abs(m_VerschiebungsFaktor)

        ' Ceiling for the minimum and Floor for the maximum keep both results inside the
        ' percentage band; for example 5000 * 80 / 100 / 8 = 500.
        Me.m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100.0R / m_PVModul.Impp_A))
        Me.m_maxAnzModuleAmWechselrichter = CInt(Math.Floor(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100.0R / m_PVModul.Impp_A))

        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Technische Grenzen der Verschaltung:")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("VMpp bei " & m_minTemperaturFuerMpp_grad & " Grad = " & getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & " V")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("VOC bei " & m_minTemperaturFuerMpp_grad & " Grad = " & getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & " V")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("IStr bei " & getTempFuerIMPPBerechnung() & " Grad = " & getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()) & " A")
            ' Only tracker 0's module limits are logged, because in this code all trackers share
            ' the same values.
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("m_maxAnzModuleProString(0) = " & m_maxAnzModuleProString(0) & ";")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("m_minAnzModuleProString(0) = " & m_minAnzModuleProString(0) & ";")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("m_maxAnzStrings = " & m_maxAnzStrings & ";")
            For i_MPPTracker = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("MPP-Tracker " & (i_MPPTracker + 1) & ": m_maxAnzStringsProMPPTracker = " & m_maxAnzStringsProMPPTracker(i_MPPTracker) & ";")
            Next
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("m_minAnzModuleAmWechselrichter = " & Me.m_minAnzModuleAmWechselrichter & ";")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("m_maxAnzModuleAmWechselrichter = " & Me.m_maxAnzModuleAmWechselrichter & ";")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("----------")
        End If
    End Sub
#End Region

End Class
