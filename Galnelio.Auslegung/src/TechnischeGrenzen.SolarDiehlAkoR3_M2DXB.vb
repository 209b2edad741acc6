' Works out, for one inverter type, the allowed ranges for modules per string, strings per MPP
' tracker, strings at the inverter and modules at the inverter, and stores them in fields of
' TechnischeGrenzen. The main routine divides the inverter's voltage and current limits by module
' voltages (Uoc, Umpp) and current (Impp). It gets those values from the private helpers below,
' which pass module data to Berechnung.Elektrik.PVModul. Upper bounds are truncated and lower
' bounds rounded up, so every bound is a whole count on the safe side. m_Wechselrichter,
' m_PVModul, the temperatures and the irradiance must be set before the call.
Imports System.Text
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Typ
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Helper
Imports Galnelio.Berechnung

Partial Public Class TechnischeGrenzen

    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb

    ''' <summary>
    ''' Ermittelt die technischen Grenzen der Verschaltung eines Moduls mit einem Wechselrichter vom Typ Solardiehl Ako R3 M2DXB.
    ''' </summary>
    ''' <param name="p_InitialwerteVerwenden">
    ''' Kennzeichen, ob die Initialwerte des Moduls für die Bemessung verwendet werden.
    ''' </param>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungSolarDiehlAkoR3_M2DXB(ByVal p_InitialwerteVerwenden As Boolean, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)

        Dim minSpannung As Double

        ' Reset so that no minimum total string count left from an earlier call applies here.
        m_minAnzStrings = 0

        ' Initialisiere die Arrays. 
        ReDim m_maxAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
        ' ReDim without Preserve discards all earlier limits, and all four arrays are indexed by
        ' tracker position, so the loop below must fill entry i for every tracker.
        ReDim m_minAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_maxAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)

        ' Maximale Anzahl von Strings am Wechselrichter.
        m_maxAnzStrings = CInt(Math.Truncate(m_Wechselrichter.getIdcMax_A / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

        ' Tracker i gets its own limits, but the voltage limits use the same module values for
        ' every tracker.
        For i As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1

            ' Maximale Anzahl von Modulen je String auf Basis der Leerlaufspannung.
            m_maxAnzModuleProString(i) = CInt(Math.Truncate(CDbl(m_Wechselrichter.UdcMax_V) / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)))
            ' Uoc at the lowest temperature is checked against both the inverter DC maximum and
            ' the module system voltage, and the smaller count wins, e.g. min(1000/45, 1500/45) =
            ' min(22, 33) = 22.
            m_maxAnzModuleProString(i) = Math.Min(m_maxAnzModuleProString(i), CInt(Math.Truncate(CDbl(m_PVModul.UmaxSystem_V) / getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

            ' Maximale Anzahl von Modulen je String auf Basis der MPP-Spannung.
            m_maxAnzModuleProString(i) = Math.Min(m_maxAnzModuleProString(i), CInt(Math.Truncate(CDbl(m_Wechselrichter.UmppMax_V) / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

            ' Minimale Spannung am MPP Tracker.
            minSpannung = 240 * Math.Sqrt(2) * 1.042 + CDbl(2 * CDec(My.Settings.Spannungsabfall_mV) / 1000)
            ' Only the tracker at index 1 uses the fixed 150 V. Index 0 and any tracker after
            ' index 1 keep the value computed above.
            If i = 1 Then
                minSpannung = 150
            End If

            ' Umpp at the highest temperature gives the lowest string voltage, and rounding up
            ' keeps the string above minSpannung, e.g. 150 / 31 = 4.84 gives 5 modules.
            m_minAnzModuleProString(i) = CInt(Math.Ceiling(minSpannung / getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

            ' Maximale Anzahl von Strings je MPP Tracker.
            m_maxAnzStringsProMPPTracker(i) = CInt(Math.Truncate(Controller.WechselrichterController.getIdcMax_A(i, m_Wechselrichter) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

            ' The first tracker must carry at least two strings, while every other tracker may
            ' stay empty.
            If i = 0 Then
                m_minAnzStringsProMPPTracker(i) = 2
            Else
                m_minAnzStringsProMPPTracker(i) = 0
            End If

        Next

        ' The absolute value makes a negative displacement factor give the same reference power as
        ' a positive one.
        m_bezugsleistung = berechneBezugsleistung(Math.Abs(m_VerschiebungsFaktor), True, m_Wechselrichter)

        ' The minimum is rounded up and the maximum truncated, e.g. 10000 W at 80 % and 120 % with
        ' 300 W modules gives ceiling(26.67) = 27 and truncate(40) = 40.
        m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))
        m_maxAnzModuleAmWechselrichter = CInt(Math.Truncate(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))

        ' The builder is only touched when this flag is set, so callers that set it must pass a
        ' StringBuilder.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Technische Grenzen der Verschaltung:")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Umpp (Tmin: " & m_minTemperaturFuerMpp_grad.ToString & " °C): " & getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul).ToString & " V")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Uoc (Tmin: " & m_minTemperaturFuerMpp_grad.ToString & " °C): " & getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul).ToString & " V")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Impp (T: " & getTempFuerIMPPBerechnung().ToString & " °C): " & getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()).ToString & " A")
            ' Only tracker 0's module counts are printed, although the lower bound for index 1 is
            ' computed from a different voltage.
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Max. Anzahl von Modulen je String: " & m_maxAnzModuleProString(0).ToString & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Min. Anzahl von Modulen je String: " & m_minAnzModuleProString(0).ToString & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Max. Anzahl von Strings am Wechselrichter: " & m_maxAnzStrings.ToString & ".")

            For i As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Max. Anzahl von Strings an MPP Tracker " & (i + 1).ToString & ": " & m_maxAnzStringsProMPPTracker(i).ToString & ".")
            Next

            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Min. Anzahl von Modulen am Wechselrichter: " & m_minAnzModuleAmWechselrichter.ToString & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Max. Anzahl von Modulen am Wechselrichter: " & m_maxAnzModuleAmWechselrichter.ToString & ".")
            p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("----------")
        End If

    End Sub

    ''' <summary>
    ''' A non-negative current coefficient takes the highest temperature and a negative one takes
    ''' the lowest, i.e. the end of the range toward which the coefficient raises the current. This
    ''' is used for both string-count limits and the debug line.
    ''' </summary>
    Private Function getTempFuerIMPPBerechnung() As Double

        If m_PVModul.TK_Impp_AproK >= 0 Then
            Return m_maxTemperatur_grad
        Else
            Return m_minTemperaturFuerMpp_grad
        End If

    End Function

    ''' <summary>
    ''' Ermittelt die Leerlaufspannung Uoc eines Moduls.
    ''' </summary>
    ''' <param name="p_InitialwerteVerwenden">
    ''' Kennzeichen, ob die Initialwerte des Moduls verwendet werden.
    ''' </param>
    ''' <param name="p_Einstrahlung_W_pro_qm">
    ''' Einstrahlung in W/qm, welche in die Berechnung einzufließen hat. 
    ''' </param>
    ''' <param name="p_Temperatur"></param>
    ''' <returns>Leerlaufspannung Uoc eines Moduls in Volt.</returns>
    Private Function getUOC(ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, ByVal p_InitialwerteVerwenden As Boolean, ByVal p_Einstrahlung_W_pro_qm As Double, ByVal p_Temperatur As Double, ByVal p_PVModul As IPVModul) As Double

        Dim uoc_V As Double
        Dim tkUoc As Double
        Dim anzahlZellen As Integer

        uoc_V = CDbl(m_PVModul.Uoc_V)
        tkUoc = CDbl(m_PVModul.TK_Uoc_VproK)

        ' For Tripower, each initial value replaces its datasheet value on its own, Uoc only if
        ' positive and the coefficient only if nonzero.
        If p_AuslegungsVariante = [Enum].AuslegungsVariante.Tripower Then

            If p_InitialwerteVerwenden Then
                If m_PVModul.Uoc_Initial_V > 0 Then
                    uoc_V = CDbl(m_PVModul.Uoc_Initial_V)
                End If
                If m_PVModul.TK_Initial_Uoc_VproK <> 0 Then
                    tkUoc = CDbl(m_PVModul.TK_Initial_Uoc_VproK)
                End If
            End If

        ElseIf p_AuslegungsVariante = [Enum].AuslegungsVariante.SputnikMTSerie OrElse p_AuslegungsVariante = [Enum].AuslegungsVariante.SputnikStandard OrElse p_AuslegungsVariante = [Enum].AuslegungsVariante.SputnikMTSerieSymmetrisch Then

            ' For the Sputnik variants, the initial Uoc and coefficient are taken only together,
            ' when both are nonzero. Otherwise both datasheet values stay.
            If p_InitialwerteVerwenden Then
                If m_PVModul.Uoc_Initial_V <> 0 AndAlso m_PVModul.TK_Initial_Uoc_VproK <> 0 Then
                    uoc_V = CDbl(m_PVModul.Uoc_Initial_V)
                    tkUoc = CDbl(m_PVModul.TK_Initial_Uoc_VproK)
                End If
            End If

        End If

        ' Ist die Anzahl der Zellen nicht bekannt, wird sie aus der Leerlaufspannung abgeschätzt.
        anzahlZellen = p_PVModul.ZellenInReihe
        ' A missing or non-positive cell count is estimated from the datasheet Uoc, e.g. 36 V /
        ' 0.6 gives 60 cells.
        If anzahlZellen <= 0 Then
            anzahlZellen = CInt(Math.Ceiling(CDbl(p_PVModul.Uoc_V) / 0.6))
        End If

        ' The reference values are passed by position, so their order must match the parameter
        ' list of PVModul.getUoc_V.
        Return CDbl(Global.Galnelio.Berechnung.Elektrik.PVModul.getUoc_V(CDec(p_Temperatur), CDec(p_Einstrahlung_W_pro_qm), getZellTechnologie(p_PVModul.Zellenmaterial), anzahlZellen, CDec(uoc_V), p_PVModul.Umpp_V, p_PVModul.Isc_A, p_PVModul.Impp_A, p_PVModul.TK_Impp_AproK, p_PVModul.TK_Umpp_VproK, CDec(tkUoc), 10000D, 0.00000000000000000018D, 0.0000000000000000001602D, 298.15D, 273.15D, 25D, 1000D, 0.00000000000000000000001381D))

    End Function

    ''' <summary>
    ''' Builds Isc from the module's datasheet Isc and its temperature coefficient, passing both to
    ''' PVModul.getIsc_A with fixed reference constants.
    ''' </summary>
    Private Function getISC(ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, ByVal p_InitialwerteVerwenden As Boolean, ByVal p_Einstrahlung_W_pro_qm As Double, ByVal p_Temperatur As Double) As Double

        Dim isc As Double
        Dim tkIsc As Double

        tkIsc = CDbl(m_PVModul.TK_Isc_AproK)
        isc = CDbl(m_PVModul.Isc_A)

        Return CDbl(Global.Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(CDec(p_Temperatur), CDec(p_Einstrahlung_W_pro_qm), CDec(tkIsc), CDec(isc), 25D, 1000D))

    End Function

    ''' <summary>
    ''' Builds Impp from the datasheet Impp and its coefficient for the given temperature and
    ''' irradiance. Both the inverter-wide and the per-tracker string limits divide by this value.
    ''' </summary>
    Private Function getIMPP(ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, ByVal p_InitialwerteVerwenden As Boolean, ByVal p_Einstrahlung_W_pro_qm As Double, ByVal p_Temperatur As Double) As Double

        Dim impp As Double
        Dim tkImpp As Double

        impp = CDbl(m_PVModul.Impp_A)
        tkImpp = CDbl(m_PVModul.TK_Impp_AproK)

        Return CDbl(Global.Galnelio.Berechnung.Elektrik.PVModul.getIMpp_A(CDec(p_Temperatur), CDec(p_Einstrahlung_W_pro_qm), CDec(tkImpp), CDec(impp), 25D, 1000D))

    End Function

End Class
