' Works out the wiring limits for connecting PV modules symmetrically to the current inverter: how
' many strings it can take, how many modules per string on each MPP tracker, and how many modules
' in total. Current limits come from IMPP at the temperature given by getTempFuerIMPPBerechnung.
' Voltage limits come from UOC and UMPP at the minimum and maximum temperatures. The total module
' range comes from a reference power and the configured power ratios. All results are written to
' member fields for later steps to read.
Imports Galnelio.Helper
Partial Public Class TechnischeGrenzen
#Region "Modell"
#End Region

#Region "Berechnungsvariablen"

  ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb

#End Region

#Region "Berechnung der Technischen Möglichkeiten "


  ''' <summary>
  ''' Recomputes every limit field on each call. p_InitialwerteVerwenden is passed through to every
  ''' getUOC, getUMPP and getIMPP call. When the debug flag is True, the StringBuilder must be
  ''' supplied.
  ''' </summary>
  Public Overridable Sub calcTechnischeGrenzenDerVerschaltungSputnikMTSymetrisch(ByVal p_InitialwerteVerwenden As Boolean,
                                              Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing,
                                              Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)

    m_minAnzStrings = 1
    ' Whole strings of IMPP that fit under the inverter's total DC input current, for example 30 A
    ' / 9.5 A = 3.16, floored to 3.
    m_maxAnzStrings = CInt(Math.Floor(m_Wechselrichter.getIdcMax_A / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))

    ' The four arrays are sized to the number of trackers and indexed by tracker position. ReDim
    ' drops the values from any earlier call.
    ReDim m_maxAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
    ReDim m_minAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
    ReDim m_maxAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
    ReDim m_minAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)

    'neu mMPPTracker -> unterschiedliche Anzahl Module pro String
    For mpptcounter As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
      ' First upper bound: the inverter's maximum DC voltage divided by the module open-circuit
      ' voltage at the minimum temperature, for example 1000 V / 45.2 V = 22.1, giving 22 modules.
      m_maxAnzModuleProString(mpptcounter) = CInt(Math.Floor(CDbl(m_Wechselrichter.UdcMax_V) /
                             getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)))

      ' A setting of zero or less falls back to 1, so the module system-voltage bound below cannot
      ' collapse to zero or go negative.
      Dim spannungsFaktor As Double = CDbl(My.Settings.FaktorMaxSystemspannung)
      If spannungsFaktor <= 0 Then
        spannungsFaktor = 1
      End If

      ' Keeps the smaller of the current bound and the module's own maximum system voltage, scaled
      ' by the factor.
      m_maxAnzModuleProString(mpptcounter) = Math.Min(m_maxAnzModuleProString(mpptcounter), CInt(Math.Floor(CDbl(m_PVModul.UmaxSystem_V) * spannungsFaktor /
                             getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))
      ' Tightens the bound a third time so that the string's MPP voltage at the minimum
      ' temperature stays within the inverter's maximum MPP voltage.
      m_maxAnzModuleProString(mpptcounter) = Math.Min(m_maxAnzModuleProString(mpptcounter), CInt(Math.Floor(CDbl(m_Wechselrichter.UmppMax_V) /
                             getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul))))

      ' The lower voltage limit is the smaller of the start voltage and UmppMin when a start
      ' voltage is set, and otherwise UmppMin. The minimum module count rounds this limit divided
      ' by UMPP at the maximum temperature upward.
      Dim minSpannung As Double = CDbl(m_Wechselrichter.UmppMin_V)
      If m_Wechselrichter.UStartMin > 0 Then
        minSpannung = CDbl(Math.Min(m_Wechselrichter.UStartMin, m_Wechselrichter.UmppMin_V))
      End If

      'm_minAnzModuleProString checken  neu mehrere Trackers
      m_minAnzModuleProString(mpptcounter) = CInt(Math.Ceiling(minSpannung /
                             getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_maxTemperatur_grad, m_PVModul)))

      ' Same current rule as the whole-inverter limit, but using the input current limit of this
      ' one tracker.
      m_maxAnzStringsProMPPTracker(mpptcounter) = CInt(Math.Floor(Controller.WechselrichterController.getIdcMax_A(mpptcounter, m_Wechselrichter) /
                             getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())))
      ' When IMPP is larger than the tracker's current limit, the floor gives 0. Forcing it to 1
      ' lets each tracker still take one string.
      If m_maxAnzStringsProMPPTracker(mpptcounter) = 0 Then
        m_maxAnzStringsProMPPTracker(mpptcounter) = 1
      End If
      m_minAnzStringsProMPPTracker(mpptcounter) = 1
    Next

    ' Defaults to the maximum DC power, which remains the value when neither branch below applies.
    m_bezugsleistung = CDbl(m_Wechselrichter.getPdcMax_W)

    ' A positive configured reference power overrides everything. Otherwise, if string inverters
    ' are to be considered, string inverters use their nominal AC power.
    If My.Settings.Bezugsleistung_W > 0 Then
      m_bezugsleistung = CDbl(My.Settings.Bezugsleistung_W)
    ElseIf m_IstStrangWechsleichterBeachten Then
      If Not m_Wechselrichter.istStrangWechselrichter Then
        m_bezugsleistung = CDbl(m_Wechselrichter.getPdcMax_W)
      Else
        m_bezugsleistung = CDbl(m_Wechselrichter.PacNenn_VA)
      End If
    End If

    ' Only the magnitude of the shift factor counts, so a negative factor scales the same way as a
    ' positive one.
    m_bezugsleistung *= Math.Abs(m_VerschiebungsFaktor)

    ' For example, with 10000 W, 80 % and 400 W modules: 10000 × 0.8 / 400 = 20 modules minimum.
    ' The maximum, using 120 %, floors to 30.
    m_minAnzModuleAmWechselrichter = CInt(Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))
    m_maxAnzModuleAmWechselrichter = CInt(Math.Floor(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100 / CDbl(m_PVModul.Pmpp_W)))

    ' The per-string values written here come from index 0, so they describe only the first
    ' tracker.
    If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Keine Variablen bekannt: Berechnung abgebrochen.")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Bezugsleistung Wechselrichter: " & CStr(m_minTemperaturFuerMpp_grad) & " " &
                                                               CStr(getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)) & " W")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Bezugsleistung Wechselrichter: " & CStr(m_minTemperaturFuerMpp_grad) & " " &
                                                               CStr(getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul)) & " W")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(getTempFuerIMPPBerechnung()) & " " &
                                                               CStr(getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung())) & "")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Anzahl Module Je String: " & CStr(m_maxAnzModuleProString(0)) & "")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_minAnzModuleProString(0)) & "")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_maxAnzStrings) & "")

      ' Writes one line per tracker, giving its 1-based number followed directly by its maximum
      ' string count.
      For mpptcounter As Integer = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
        p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(mpptcounter + 1) & "" & CStr(m_maxAnzStringsProMPPTracker(mpptcounter)) & "")
      Next

      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Anzahl Module Je String: " & CStr(m_minAnzModuleAmWechselrichter) & "")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("" & CStr(m_maxAnzModuleAmWechselrichter) & "")
      p_DebugstringTechnischMoeglicheVerschaltungen.AppendLine("Standartauslegung Anzahl Module Je String")
    End If

  End Sub

#End Region 'Berechnung der Technischen Möglichkeiten 

End Class
