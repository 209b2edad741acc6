' Computes and holds the wiring limits for connecting one PV module type to one inverter: the
' number of strings, modules per string, strings and modules per MPP tracker, and modules per
' inverter. The constructor stores the design inputs and sets default factors. It then picks one
' variant-specific calculation routine, which fills the limit fields from those inputs. The
' SolarEdge routine first derives a module-count range from the AC reference power, uses that
' range to look up a DC optimiser, and then derives per-tracker limits from the optimiser's data
' and the inverter currents. After construction, the read-only properties expose the results.
Imports Galnelio.Auslegung.Controller
Imports Galnelio.Auslegung.Module.Suche
Imports Galnelio.Auslegung.UebergabeParameter
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.Exceptions

Partial Public Class TechnischeGrenzen
    Protected m_PVModul As IPVModul
    Protected m_Wechselrichter As IWechselrichter
    Protected m_Einstrahlung_W_pro_qm As Double
    Protected m_minTemperaturFuerMpp_grad As Double
    Protected m_maxTemperatur_grad As Double
    Protected m_minTemperaturFuerLeerlauf_grad As Double
    Protected m_minLeistungsverhaeltnis_prozent As Double
    Protected m_maxLeistungsverhaeltnis_prozent As Double
    Protected m_minAnzStrings As Integer
    Protected m_maxAnzStrings As Integer
    ''' <summary>
    ''' These four arrays are indexed by MPP tracker position. The calculation routine resizes them
    ''' to the tracker count, so before it runs they are Nothing.
    ''' </summary>
    Protected m_maxAnzStringsProMPPTracker() As Integer
    Protected m_minAnzStringsProMPPTracker() As Integer
    Protected m_minAnzModuleProString() As Integer
    Protected m_maxAnzModuleProString() As Integer
    Protected m_minAnzModuleAmWechselrichter As Integer
    Protected m_maxAnzModuleAmWechselrichter As Integer
    Protected m_IstStrangWechsleichterBeachten As Boolean
    Protected m_AuslegungsVariante As [Enum].AuslegungsVariante
    Protected m_bezugsleistung As Double
    Protected m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
    ''' <summary>
    ''' Only the absolute value of this factor is used when the reference power is derived, so a
    ''' shift of -0.1 and one of +0.1 give the same reference power.
    ''' </summary>
    Protected m_VerschiebungsFaktor As Double
    ''' <summary>
    ''' Defaults to 1 in the full constructor. The SolarEdge routine lowers it for inverters with
    ''' several trackers.
    ''' </summary>
    Protected m_ReduzierungsFaktorMaxLVProMPPT As Double


    Protected m_MinimaleAuslastungBezogenAufGesamtLeistung As Double
    Protected m_MaximaleAuslastungBezogenAufGesamtLeistung As Double

    Public Const uMppMinFaktor As Double = 0.93 'Selber faktor wie in BA definiert (93%)
    Public Const uSysMaxFaktor As Double = 1.01 'Selber faktor wie in BA definiert (101%)
    Public Const iDCMaxFaktor As Double = 1.05 'Selber faktor wie in BA definiert (105%)

    ''' <summary>
    ''' Leaves every field at its default: objects and arrays are Nothing, numbers are 0. This
    ''' includes the reduction factor and both utilisation shares, which the full constructor would
    ''' set to 1, 0.56 and 0.44.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' All parameters are copied into fields before the dispatch below, because each calculation
    ''' routine reads those fields rather than the parameters. Only the SolarEdge branch receives
    ''' the optimiser list and the lookup delegate. The debug builder is passed ByRef to whichever
    ''' routine runs.
    ''' </summary>
    Public Sub New(ByVal p_PVModul As IPVModul, _
                   ByVal p_Wechselrichter As IWechselrichter, _
                   ByVal p_Einstrahlung_W_pro_qm As Double, _
                   ByVal p_minTemperaturFuerMpp_grad As Double, _
                   ByVal p_maxTemperatur_grad As Double, _
                   ByVal p_minLeistungsverhaeltnis_prozent As Double,
                   ByVal p_maxLeistungsverhaeltnis_prozent As Double, _
                   ByVal p_InitialwerteVerwenden As Boolean, _
                   ByVal p_IstStrangWechsleichterBeachten As Boolean, _
                   ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, _
                   ByVal p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, _
                   ByVal p_VerschiebungsFaktor As Double, _
                   ByVal p_minTemperaturFuerLeerlauf_grad As Double, _
                   ByVal p_listeVonDCOptmierer As List(Of IDCOptimierer),
                   ByVal p_getDCOptimierer As DCOptimierer,
                   Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungan As Boolean = False)

        m_PVModul = p_PVModul
        m_Wechselrichter = p_Wechselrichter
        m_Einstrahlung_W_pro_qm = p_Einstrahlung_W_pro_qm
        m_minTemperaturFuerMpp_grad = p_minTemperaturFuerMpp_grad
        m_maxTemperatur_grad = p_maxTemperatur_grad
        m_minTemperaturFuerLeerlauf_grad = p_minTemperaturFuerLeerlauf_grad
        m_minLeistungsverhaeltnis_prozent = p_minLeistungsverhaeltnis_prozent
        m_maxLeistungsverhaeltnis_prozent = p_maxLeistungsverhaeltnis_prozent
        m_IstStrangWechsleichterBeachten = p_IstStrangWechsleichterBeachten
        m_AuslegungsVariante = p_AuslegungsVariante
        m_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
        m_VerschiebungsFaktor = p_VerschiebungsFaktor
        ' Set before the dispatch so that a routine can overwrite it. Any routine that leaves it
        ' alone reports 1.
        m_ReduzierungsFaktorMaxLVProMPPT = 1
        ' Together with the minimum share set on the next line, the two shares add up to 1.0 (0.44
        ' + 0.56).
        m_MaximaleAuslastungBezogenAufGesamtLeistung = 0.56 '0.56 aus SMA Brochüre Theorie und Praxis 
        m_MinimaleAuslastungBezogenAufGesamtLeistung = 0.44 '0.44 aus SMA Brochüre Theorie und Praxis  " Großer Unterschied: Bei dreiphasigen Einstrangwechselrichtern können pro Eingang 1 bis 1,8kWp angeschlossen werden – bei einphasigen Einstrangwechselrichtern nur bis zu 0,5kWp"
        ' The ElseIf chain runs exactly one routine, the first that matches, so order matters:
        ' IstKACOWRStandard is tested before the Kostal group and before IstKACOWRTL3. A variant
        ' that matches no branch runs no routine, and all limits keep their default values.
        If m_AuslegungsVariante = [Enum].AuslegungsVariante.Standard OrElse m_AuslegungsVariante = [Enum].AuslegungsVariante.DiehlAkoStandard OrElse
           m_AuslegungsVariante = [Enum].AuslegungsVariante.SunGrowStandard OrElse m_AuslegungsVariante = [Enum].AuslegungsVariante.DiehlAkoR3 OrElse
           m_AuslegungsVariante = [Enum].AuslegungsVariante.DeltaStandard Then

            calcTechnischeGrenzenDerVerschaltungAllgemein(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.SputnikMTSerie Then
            calcTechnischeGrenzenDerVerschaltungSputnikMT(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.FroniusStandard Then
            calcTechnischeGrenzenDerVerschaltungFronius(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.SputnikMTSerieSymmetrisch Then
            calcTechnischeGrenzenDerVerschaltungSputnikMTSymetrisch(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.Tripower Then
            calcTechnischeGrenzenDerVerschaltungSMATP(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.SputnikStandard Then
            calcTechnischeGrenzenDerVerschaltungSputnikStandard(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf IstKACOWRStandard(m_AuslegungsVariante) Then
            calcTechnischeGrenzenDerVerschaltungKacoStandart(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.KostalStandard OrElse m_AuslegungsVariante = [Enum].AuslegungsVariante.KostalEPC OrElse
               m_AuslegungsVariante = [Enum].AuslegungsVariante.KostalEPCmitMischen OrElse m_AuslegungsVariante = [Enum].AuslegungsVariante.KostalBA Then
            calcTechnischeGrenzenDerVerschaltungKostalStandart(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf IstKACOWRTL3(m_AuslegungsVariante) Then
            calcTechnischeGrenzenDerVerschaltungKacoTL3(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.PowerOneStandard Then
            calcTechnischeGrenzenDerVerschaltungPowerOneStandard(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.SolarEdgeStandard Then
            ' Unlike the other branches, this one also receives the module and inverter directly,
            ' alongside the optimiser list and the lookup delegate.
            calcTechnischeGrenzenDerVerschaltungSolarEdgeStandard(p_InitialwerteVerwenden, p_listeVonDCOptmierer, p_getDCOptimierer, p_PVModul, p_Wechselrichter, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        ElseIf m_AuslegungsVariante = [Enum].AuslegungsVariante.DiehlAkoR3_M2DXB Then

            calcTechnischeGrenzenDerVerschaltungSolarDiehlAkoR3_M2DXB(p_InitialwerteVerwenden, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungan)
        End If

    End Sub


    ''' <summary>
    ''' Fixes the minimum string count at 1, then sets the per-tracker reduction factor and the
    ''' reference power. It then derives the module-count range on the inverter, which must exist
    ''' before the optimiser lookup because the lookup receives it. Finally it fills the per-tracker
    ''' arrays and, on request, writes the results to the debug text.
    ''' </summary>
    Public Overridable Sub calcTechnischeGrenzenDerVerschaltungSolarEdgeStandard(ByVal p_InitialwerteVerwenden As Boolean, p_listeVonDCOptmierer As List(Of IDCOptimierer), p_getDCOptimierer As DCOptimierer, p_PVModul As IPVModul, p_Wechselrichter As IWechselrichter, Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing, Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)


        m_minAnzStrings = 1 ' festgelegt
        Dim geeigneterOptimierer As IDCOptimierer
        ' Collects the search criteria for the optimiser lookup. The temperature range uses the
        ' MPP minimum temperature, not the open-circuit minimum.
        Dim ueberGabeParamOpt As _
            New UebergabeParamerter_DCOptimierer
        ueberGabeParamOpt.m_PVModul = p_PVModul
        ueberGabeParamOpt.m_Wechselrichter = p_Wechselrichter
        ueberGabeParamOpt.m_listeVonDCOptimierer = p_listeVonDCOptmierer
        ueberGabeParamOpt.m_TempMax = m_maxTemperatur_grad
        ueberGabeParamOpt.m_TempMin = m_minTemperaturFuerMpp_grad
        If m_Wechselrichter.ListMPPTracker.Count > 1 Then
            ' Equals 1.5 × maximum ratio ÷ tracker count. Example: a 120 % maximum with 2 trackers
            ' gives 1.2/2 + 1.2/4 = 0.6 + 0.3 = 0.9. With 3 trackers it gives 0.4 + 0.2 = 0.6.
            m_ReduzierungsFaktorMaxLVProMPPT = (maxLeistungsverhaeltnis_prozent / 100) / (m_Wechselrichter.ListMPPTracker.Count) + (maxLeistungsverhaeltnis_prozent / 100) / (m_Wechselrichter.ListMPPTracker.Count * 2)
        Else
            m_ReduzierungsFaktorMaxLVProMPPT = 1
        End If
        ' The reference power feeds both module-count bounds below, so it must be set first.
        m_bezugsleistung = Verschaltung.getACBezugsleistungFuerLV(Math.Abs(m_VerschiebungsFaktor), True, m_Wechselrichter)

        ' Ceiling keeps the count at or above the minimum ratio, and Floor on the next line keeps
        ' it at or below the maximum. Example: 5000 W reference, 80 %/120 % ratios and a 300 W
        ' module give ceil(4000/300) = 14 and floor(6000/300) = 20. A Pmpp of 0 yields Infinity,
        ' which throws OverflowException when converted to Integer.
        m_minAnzModuleAmWechselrichter = Math.Ceiling(m_bezugsleistung * m_minLeistungsverhaeltnis_prozent / 100 / m_PVModul.Pmpp_W)
        m_maxAnzModuleAmWechselrichter = Math.Floor(m_bezugsleistung * m_maxLeistungsverhaeltnis_prozent / 100 / m_PVModul.Pmpp_W)
        ' These bounds are handed to the lookup, so the optimiser choice depends on the reference
        ' power and the ratio settings.
        ueberGabeParamOpt.m_MinAnzahlModule = m_minAnzModuleAmWechselrichter
        ueberGabeParamOpt.m_MaxAnzahlModule = m_maxAnzModuleAmWechselrichter
        'calcDCOptimierer 
        If p_getDCOptimierer Is Nothing Then
            geeigneterOptimierer = [Module].Suche.getDCOptimierer(ueberGabeParamOpt)
        Else
            geeigneterOptimierer = p_getDCOptimierer(ueberGabeParamOpt)
        End If
        ' Arrays get one slot per tracker. With zero trackers they become empty and the loop below
        ' does not run.
        ReDim m_maxAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzStringsProMPPTracker(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_maxAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
        ReDim m_minAnzModuleProString(m_Wechselrichter.ListMPPTracker.Count - 1)
        Dim anzModuleProStringMaxD3ph As Integer
        Dim anzModuleProStringMaxD1ph As Integer
        For i = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
            ' If no suitable optimiser is found, the module-per-string limits stay 0 and
            ' m_maxAnzStrings is not assigned here. The per-tracker string limit is still
            ' computed.
            If Not geeigneterOptimierer Is Nothing Then
                ' Three-phase inverters use the optimiser's three-phase limits. Any other phase
                ' count uses the single-phase limits.
                If p_Wechselrichter.AnzahlEinspeisePhasen = 3 Then
                    ' Takes the smaller of two limits: the optimiser's count limit and the string
                    ' power limit divided by module power. Example: 11250 W ÷ 400 W = 28.1,
                    ' floored to 28. With an optimiser maximum of 30, the result is 28.
                    anzModuleProStringMaxD3ph = Math.Floor(geeigneterOptimierer.Strangleistung_Max_3Phasig / p_PVModul.Pmpp_W)
                    m_maxAnzModuleProString(i) = Math.Min(geeigneterOptimierer.DCO_pro_Strang_Max_3Phasig, anzModuleProStringMaxD3ph)
                    m_minAnzModuleProString(i) = geeigneterOptimierer.DCO_pro_Strang_Min_3Phasig
                    'Begrenzng der Anzahl der Strings auf den Stromstärken des Wechselrichters
                    m_maxAnzStrings = Math.Floor(WechselrichterController.getIdcMax_A(m_Wechselrichter) / (geeigneterOptimierer.Strangleistung_Max_3Phasig / (m_maxAnzModuleProString(i) * p_PVModul.Umpp_V)))
                Else
                    ' Same derivation as the three-phase branch, using the single-phase string
                    ' power and optimiser count.
                    anzModuleProStringMaxD1ph = Math.Floor(geeigneterOptimierer.Strangleistung_Max_1Phasig / p_PVModul.Pmpp_W)
                    m_maxAnzModuleProString(i) = Math.Min(geeigneterOptimierer.DCO_pro_Strang_Max_1Phasig, anzModuleProStringMaxD1ph)
                    m_minAnzModuleProString(i) = geeigneterOptimierer.DCO_pro_Strang_Min_1Phasig
                    'Begrenzng der Anzahl der Strings auf den Stromstärken des Wechselrichters
                    m_maxAnzStrings = Math.Floor(WechselrichterController.getIdcMax_A(m_Wechselrichter) / (geeigneterOptimierer.Strangleistung_Max_1Phasig / (m_maxAnzModuleProString(i) * p_PVModul.Umpp_V)))
                End If
            End If


            ' Strings per tracker = tracker DC current limit ÷ module MPP current at the
            ' configured irradiance and at the temperature from getTempFuerIMPPBerechnung,
            ' floored. Example: 12 A ÷ 10.5 A = 1.14, giving 1.
            m_maxAnzStringsProMPPTracker(i) = Math.Floor(WechselrichterController.getIdcMax_A(i, m_Wechselrichter) / getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()))
            ' Every tracker gets the same fixed minimum of one string.
            m_minAnzStringsProMPPTracker(i) = m_minAnzStrings
        Next

        ' When the flag is True, the builder must be non-Nothing, because Append is called on it
        ' unconditionally.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen Then
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("Variante mit negativer Leistungsverschiebung" & vbNewLine)
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("U_mppmin bei Tempmin: " & m_minTemperaturFuerMpp_grad & "°C: " & getUMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & "V" & vbNewLine)
            ' The open-circuit voltage is logged at the MPP minimum temperature, the same
            ' temperature used for the line above.
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("U_OCmax bei Tempmin: " & m_minTemperaturFuerMpp_grad & "°C: " & getUOC(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, m_minTemperaturFuerMpp_grad, m_PVModul) & "V" & vbNewLine)
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("I_MPP_Bezugstemp bei Tempmax " & getTempFuerIMPPBerechnung() & "°C: " & getIMPP(m_AuslegungsVariante, p_InitialwerteVerwenden, m_Einstrahlung_W_pro_qm, getTempFuerIMPPBerechnung()) & "A" & vbNewLine)
            ' Only tracker 0 is shown for the module-per-string limits. The loop below lists the
            ' string limit for each tracker.
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("max. Anz. Module pro String: " & m_maxAnzModuleProString(0) & vbNewLine)
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("min. Anz. Module pro String: " & m_minAnzModuleProString(0) & vbNewLine)
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("Max. Anz. Strings: " & m_maxAnzStrings & vbNewLine)
            For i = 0 To m_Wechselrichter.ListMPPTracker.Count - 1
                p_DebugstringTechnischMoeglicheVerschaltungen.Append("max. Anz. Strings für MPPTracker " & i + 1 & ":" & m_maxAnzStringsProMPPTracker(i) & vbNewLine)
            Next
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("min. Anzahl Module am Wechselrichter" & m_minAnzModuleAmWechselrichter & vbNewLine)
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("Max Anzahl Module am Wechselrichter" & m_maxAnzModuleAmWechselrichter & vbNewLine)
            p_DebugstringTechnischMoeglicheVerschaltungen.Append("" & vbNewLine)
        End If
    End Sub

#Region "Properties"
    Public ReadOnly Property AuslegungsVariante() As [Enum].AuslegungsVariante
        Get
            Return m_AuslegungsVariante
        End Get
    End Property

    ''' <summary>
    ''' Get (PVModul). Ausgewähltes PVModul.
    ''' </summary>
    Public ReadOnly Property PVModul() As IPVModul
        Get
            Return m_PVModul
        End Get
    End Property

    ''' <summary>
    ''' Get (Wechselrichter). Ausgewählter Wechselrichter.
    ''' </summary>
    Public ReadOnly Property Wechselrichter() As IWechselrichter
        Get
            Return m_Wechselrichter
        End Get
    End Property

    ''' <summary>
    ''' Get (Einstrahlung_W_pro_qm). Einstrahlung in W pro qm.
    ''' </summary>
    Public ReadOnly Property Einstrahlung_W_pro_qm() As Double
        Get
            Return m_Einstrahlung_W_pro_qm
        End Get
    End Property


    ''' <summary>
    ''' Get (minTemperatur_grad).
    ''' </summary>
    Public ReadOnly Property minTemperatur_grad() As Double
        Get
            ' Returns the MPP minimum temperature. The open-circuit minimum temperature is kept
            ' separately and has no property here.
            Return m_minTemperaturFuerMpp_grad
        End Get
    End Property

    ''' <summary>
    ''' Get (maxTemperatur_grad)
    ''' </summary>
    Public ReadOnly Property maxTemperatur_grad() As Double
        Get
            Return m_maxTemperatur_grad
        End Get
    End Property

    ''' <summary>
    ''' Get (minLeistungsverhaeltnis_prozent)
    ''' </summary>
    Public ReadOnly Property minLeistungsverhaeltnis_prozent() As Double
        Get
            Return m_minLeistungsverhaeltnis_prozent
        End Get
    End Property

    ''' <summary>
    ''' Get (maxLeistungsverhaeltnis_prozent)
    ''' </summary>
    Public ReadOnly Property maxLeistungsverhaeltnis_prozent() As Double
        Get
            Return m_maxLeistungsverhaeltnis_prozent
        End Get
    End Property


    ''' <summary>
    ''' Get (minAnzStrings)
    ''' </summary>
    Public ReadOnly Property minAnzStrings() As Integer
        Get
            Return m_minAnzStrings
        End Get
    End Property

    ''' <summary>
    ''' Get (maxAnzStrings)
    ''' </summary>
    Public ReadOnly Property maxAnzStrings() As Integer
        Get
            Return m_maxAnzStrings
        End Get
    End Property


    ''' <summary>
    ''' Get (maxAnzStringsProMPPTracker()). Die maximale Anzahl der Strings je Tracker.
    ''' </summary>
    Public ReadOnly Property maxAnzStringsProMPPTracker() As Integer()
        Get
            ' Returns the array itself, not a copy, so changing an element changes this object's
            ' limits. The same holds for the other three array properties.
            Return m_maxAnzStringsProMPPTracker
        End Get

    End Property

    ''' <summary>
    ''' Get (minAnzStringsProMPPTracker()). Die minimale Anzahl der Strings je Tracker.
    ''' </summary>
    Public ReadOnly Property minAnzStringsProMPPTracker() As Integer()
        Get
            Return m_minAnzStringsProMPPTracker
        End Get
    End Property

    ''' <summary>
    ''' Get (minAnzModuleProString()). Die minimale Anzahl Module je String.
    ''' </summary>
    Public ReadOnly Property minAnzModuleProString() As Integer()
        Get
            Return m_minAnzModuleProString
        End Get
    End Property

    ''' <summary>
    ''' Get (maxAnzModuleProString()). Maximale Anzahl Module pro String.
    ''' </summary>
    Public ReadOnly Property maxAnzModuleProString() As Integer()
        Get
            Return m_maxAnzModuleProString
        End Get
    End Property

    ''' <summary>
    ''' Get (minAnzModuleAmWechselrichter)
    ''' </summary>
    Public ReadOnly Property minAnzModuleAmWechselrichter() As Integer
        Get
            Return m_minAnzModuleAmWechselrichter
        End Get
    End Property

    ''' <summary>
    ''' Get (maxAnzModuleAmWechselrichter)
    ''' </summary>
    Public ReadOnly Property maxAnzModuleAmWechselrichter() As Integer
        Get
            Return m_maxAnzModuleAmWechselrichter
        End Get
    End Property

    Public ReadOnly Property IstStrangWechsleichterBeachten() As Boolean
        Get
            Return m_IstStrangWechsleichterBeachten
        End Get
    End Property


    Public ReadOnly Property bezugsleistung() As Double
        Get
            ' Zero until a calculation routine assigns it, as it is in the SolarEdge branch.
            Return m_bezugsleistung
        End Get
    End Property
    Public ReadOnly Property MaxAnzahlKnotenpunkteStrangkoppelleitung() As Integer
        Get
            Return m_MaxAnzahlKnotenpunkteStrangkoppelleitung
        End Get
    End Property


    Public ReadOnly Property VerschiebungsFaktor() As Double
        Get
            ' The signed value is returned, although the SolarEdge calculation uses only its
            ' magnitude.
            Return m_VerschiebungsFaktor
        End Get
    End Property
    Public ReadOnly Property ReduzierungsFaktorMaxLVProMPPT() As Double
        Get
            ' Is 1 unless a calculation routine lowered it. In the SolarEdge branch, that happens
            ' when the inverter has more than one tracker.
            Return m_ReduzierungsFaktorMaxLVProMPPT
        End Get
    End Property

    Public ReadOnly Property MaximaleAuslastungBezogenAufGesamtLeistung() As Double
        Get
            ' Fixed at 0.56 by the full constructor and 0 after the parameterless one.
            Return m_MaximaleAuslastungBezogenAufGesamtLeistung
        End Get
    End Property

    Public ReadOnly Property MinimaleAuslastungBezogenAufGesamtLeistung() As Double
        Get
            Return m_MinimaleAuslastungBezogenAufGesamtLeistung
        End Get
    End Property


#End Region
End Class
