' Builds every technically possible wiring of one inverter to several roofs and keeps only the
' ones whose power and module counts fit. Berechne first creates one TechnischeGrenzen per roof,
' at the same index as the roof in m_ListeDachinfo. It then takes one of two paths. For an
' inverter with one MPP tracker, EinTrackerWechselrichter tries each roof on its own. For several
' trackers, VerschalteMultiMPP walks each roof-to-tracker distribution tracker by tracker,
' extending partial wirings stored under prefix keys. Accepted wirings go through addItem into
' m_Ergebnis, which Ergebnis exposes. When all three weather and installation dictionaries are
' supplied, the power checks use the simulated peak instead of nominal module power.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Typ.Elektrik
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung.Elektrik.Simulation
Imports Galnelio.Auslegung.Anschlussklemme
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.[Module]
Imports Galnelio.Auslegung.Controller
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Interface.Artikel
Imports Galnelio.Helper
Imports Galnelio.Berechnung.Elektrik.Leistungsverhaeltnis

Namespace MehrereDaecher
''' <summary>
''' Klasse um aus einer Richtung der Verschaltung aus dem LV Rechner die technisch moeglichen Verschaltungen an zu legen
''' </summary>
Public Class TechnischMoeglicheVerschaltungThread

#Region "Attribute"
    ''' <summary>
    ''' Roof list; its order defines the index shared with m_Verschaltungsgrenzen and with the roof
    ''' indices in each distribution string.
    ''' </summary>
    Private ReadOnly m_ListeDachinfo As List(Of DachInfo)
    Private ReadOnly m_Wechselrichter As IWechselrichter
    Private ReadOnly m_EinstrahlungWProQm As Double
    Private ReadOnly m_MinTemperaturGradFuerMpp As Double
    Private ReadOnly m_MinTemperaturGradFuerLeerlauf As Double
    Private ReadOnly m_MaxTemperaturGrad As Double
    Private ReadOnly m_MinLeistungsverhaeltnisProzent As Double
    Private ReadOnly m_MaxLeistungsverhaeltnisProzent As Double
    Private ReadOnly m_InitialwerteVerwenden As Boolean
    ''' <summary>
    ''' Filled by SetVerschaltungsGrenzen with one entry per roof, index-aligned with
    ''' m_ListeDachinfo; both calculation paths rely on that alignment.
    ''' </summary>
    Dim m_Verschaltungsgrenzen As List(Of TechnischeGrenzen)
    Private ReadOnly m_AuslegungCancel As AuslegungCancel
    Private ReadOnly m_IstStrangWechsleichterBeachten As Boolean
    ''' <summary>
    ''' Keyed by inverter article number; a missing dictionary or a missing entry means
    ''' AuslegungsVariante.Standard.
    ''' </summary>
    Private ReadOnly m_AuselgungsVariante As Dictionary(Of String, AuslegungsVariante)
    Private ReadOnly m_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung)
    Private ReadOnly m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
    Private ReadOnly m_VerschiebungsFaktor As Double
    Private ReadOnly m_ListeVonDcOptmierer As List(Of IDCOptimierer)
    Private ReadOnly m_GetDcOptimierer As Suche.DCOptimierer
    ''' <summary>
    ''' Accumulates accepted wirings across a Berechne run and is never cleared, so a second
    ''' Berechne call appends to the earlier results.
    ''' </summary>
    Dim m_Ergebnis As List(Of Verschaltung)
    ''' <summary>
    ''' This and the next two dictionaries enable the simulation path only when all three are
    ''' non-null.
    ''' </summary>
    Private ReadOnly m_EinstrahlungKWhproQm As Dictionary(Of String, List(Of Double))
    Private ReadOnly m_UmgebungsTemperaturCelsius As Dictionary(Of String, List(Of Double))
    Private ReadOnly m_GeneratroInstallation As Dictionary(Of String, GeneratroInstallation)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Initialisierung der TechnischMoeglichVerschaltung Klasse
    ''' </summary>
    Public Sub New(p_ListeDachinfo As List(Of DachInfo), _
                   p_Wechselrichter As IWechselrichter, _
                   p_EinstrahlungWProQm As Double, _
                   p_MinTemperaturGradFuerMpp As Double, _
                   p_MaxTemperaturGrad As Double, _
                   p_MinLeistungsverhaeltnisProzent As Double, _
                   p_MaxLeistungsverhaeltnisProzent As Double, _
                   p_InitialwerteVerwenden As Boolean, _
                   p_AuslegungCancel As AuslegungCancel, _
                   p_IstStrangWechsleichterBeachten As Boolean, _
                   p_AuselgungsVariante As Dictionary(Of String, AuslegungsVariante), _
                   p_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung), _
                   p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, _
                   p_VerschiebungsFaktor As Double, _
                   p_MinTemperaturGradFuerLeerlauf As Double, _
                   p_ListeVonDCOptmierer As List(Of IDCOptimierer), _
                   p_GetDCOptimierer As Suche.DCOptimierer, _
                   p_EinstrahlungKWhproQm As Dictionary(Of String, List(Of Double)), _
                   p_UmgebungsTemperaturCelsius As Dictionary(Of String, List(Of Double)), _
                   p_GeneratroInstallation As Dictionary(Of String, GeneratroInstallation))
        ' Parameters are stored positionally, and p_MinTemperaturGradFuerLeerlauf comes after
        ' p_VerschiebungsFaktor, not next to the other temperatures, so callers must follow this
        ' exact order.
        m_ListeDachinfo = p_ListeDachinfo
        m_Wechselrichter = p_Wechselrichter
        m_EinstrahlungWProQm = p_EinstrahlungWProQm
        m_MinTemperaturGradFuerMpp = p_MinTemperaturGradFuerMpp
        m_MinTemperaturGradFuerLeerlauf = p_MinTemperaturGradFuerLeerlauf
        m_MaxTemperaturGrad = p_MaxTemperaturGrad
        m_MinLeistungsverhaeltnisProzent = p_MinLeistungsverhaeltnisProzent
        m_MaxLeistungsverhaeltnisProzent = p_MaxLeistungsverhaeltnisProzent
        m_InitialwerteVerwenden = p_InitialwerteVerwenden
        m_AuslegungCancel = p_AuslegungCancel
        m_IstStrangWechsleichterBeachten = p_IstStrangWechsleichterBeachten
        m_AuselgungsVariante = p_AuselgungsVariante
        m_ListeVonStrangkoppelleitung = p_ListeVonStrangkoppelleitung
        m_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
        m_VerschiebungsFaktor = p_VerschiebungsFaktor
        m_ListeVonDcOptmierer = p_ListeVonDCOptmierer
        m_GetDcOptimierer = p_GetDCOptimierer
        m_EinstrahlungKWhproQm = p_EinstrahlungKWhproQm
        m_UmgebungsTemperaturCelsius = p_UmgebungsTemperaturCelsius
        m_GeneratroInstallation = p_GeneratroInstallation
        ' Results and limits start empty; only Berechne fills them.
        m_Ergebnis = New List(Of Verschaltung)
        m_Verschaltungsgrenzen = New List(Of TechnischeGrenzen)
    End Sub
#End Region

#Region "Berechnung"
    ''' <summary>
    ''' Routine zur Spezialberechnung bei mehreren Daechern
    ''' </summary>
    Public Sub Berechne()
        ' Limits must exist before either path runs, because both index m_Verschaltungsgrenzen by
        ' roof.
        SetVerschaltungsGrenzen()
        ' A single tracker cannot split roofs across inputs, so each roof is wired alone; any
        ' other tracker count goes through the distribution search.
        If m_Wechselrichter.AnzahlMppTracker = 1 Then
            EinTrackerWechselrichter()
        Else
            VerschalteMultiMPP()
        End If
    End Sub
    ''' <summary>
    ''' berechnet aus den angegebenen Generatoren und dem Wechelrichter die maximale Verschaltungsgrenze
    ''' </summary>
    Private Sub SetVerschaltungsGrenzen()
        ' The variant is chosen once from the inverter's article number and passed to every roof's
        ' limits, so all entries carry the same variant.
        Dim c_Variante As AuslegungsVariante = AuslegungsVariante.Standard
        If m_AuselgungsVariante IsNot Nothing AndAlso m_AuselgungsVariante.ContainsKey(m_Wechselrichter.Artikelnummer) Then
            c_Variante = m_AuselgungsVariante(m_Wechselrichter.Artikelnummer)
        End If
        ' If cancelled here, the limits list stays empty; EinTrackerWechselrichter then loops zero
        ' times, and VerschalteMultiMPP checks cancellation again before it reads element 0.
        If m_AuslegungCancel.Cancel() Then
            Exit Sub
        End If
        ' One limits object per roof, differing only in the roof's PV module, since the inverter
        ' and every other parameter are shared.
        For Each c_Daecher In m_ListeDachinfo
            Dim c_VerschaltungsGrenze As New TechnischeGrenzen( _
                c_Daecher.IPVModul, _
                m_Wechselrichter, _
                m_EinstrahlungWProQm, _
                m_MinTemperaturGradFuerMpp, _
                m_MaxTemperaturGrad, _
                m_MinLeistungsverhaeltnisProzent, _
                m_MaxLeistungsverhaeltnisProzent, _
                m_InitialwerteVerwenden, _
                m_IstStrangWechsleichterBeachten, _
                c_Variante, _
                m_MaxAnzahlKnotenpunkteStrangkoppelleitung, _
                m_VerschiebungsFaktor, _
                m_MinTemperaturGradFuerLeerlauf, _
                m_ListeVonDcOptmierer, _
                m_GetDcOptimierer, _
                Nothing, _
                False)
            ' Appended in roof order, which keeps index c_Index or c_DachIndex pointing at the
            ' matching roof.
            m_Verschaltungsgrenzen.Add(c_VerschaltungsGrenze)
        Next
    End Sub
    ''' <summary>
    ''' Fuer einen WR Ohne MPPTracker die Moeglichen Anlagengroessen ermitteln um die StringZahl unabhaenig einzustellen
    ''' </summary>
    Private Sub EinTrackerWechselrichter()
        ' Loops over roofs, module counts per string and string counts, both from max down to min,
        ' and builds one single-tracker wiring per combination.
        Dim c_SimulationMoeglich As Boolean
        Dim c_Index, c_ModulAnzahlImString, c_StringAnzahl As Integer
        Dim c_VerschaltungEintracking As Verschaltung
        Dim c_AllgemeineMethoden As AllgemeineMethoden
        Dim c_MaxLeistungAnGenerator As Double
        Dim c_ErgebnisTuple As Tuple(Of List(Of List(Of Double)), List(Of List(Of Double)), List(Of Double), List(Of Double), List(Of Double), List(Of GeneratroInstallation), List(Of Double))

        For c_Index = 0 To m_Verschaltungsgrenzen.Count - 1
            ' Roofs whose minimum modules per string exceed the maximum have no valid string
            ' length and are skipped entirely.
            If m_Verschaltungsgrenzen(c_Index).minAnzModuleProString(0) <= m_Verschaltungsgrenzen(c_Index).maxAnzModuleProString(0) Then
                ' Simulation is used only when irradiation, temperature and installation data are
                ' all present.
                c_SimulationMoeglich = m_EinstrahlungKWhproQm IsNot Nothing AndAlso m_UmgebungsTemperaturCelsius IsNot Nothing AndAlso m_GeneratroInstallation IsNot Nothing
                For c_ModulAnzahlImString = m_Verschaltungsgrenzen(c_Index).maxAnzModuleProString(0) To m_Verschaltungsgrenzen(c_Index).minAnzModuleProString(0) Step -1
                    If m_AuslegungCancel.Cancel() Then
                        Exit Sub
                    End If
                    ' For DiehlAkoR3 only even, nonzero string counts are tried; for example, with
                    ' max 5 and min 0, only 4 and 2 remain. The variant is read from the first
                    ' roof's limits, which hold the same variant for all roofs.
                    For c_StringAnzahl = m_Verschaltungsgrenzen(c_Index).maxAnzStrings To m_Verschaltungsgrenzen(c_Index).minAnzStrings Step -1
                        If m_Verschaltungsgrenzen(0).AuslegungsVariante = AuslegungsVariante.DiehlAkoR3 Then
                            If c_StringAnzahl = 0 OrElse c_StringAnzahl Mod 2 <> 0 Then
                                Continue For
                            End If
                        End If
                        If m_AuslegungCancel.Cancel() Then
                            Exit Sub
                        End If
                        ' With simulation, the total module range at the inverter is not
                        ' pre-checked, because the simulated peak decides below. Without it, for
                        ' example, 2 strings of 9 modules (18 modules) pass only if 18 lies
                        ' between the inverter's min and max module counts.
                        If c_SimulationMoeglich OrElse (c_StringAnzahl * c_ModulAnzahlImString >= m_Verschaltungsgrenzen(c_Index).minAnzModuleAmWechselrichter AndAlso c_StringAnzahl * c_ModulAnzahlImString <= m_Verschaltungsgrenzen(c_Index).maxAnzModuleAmWechselrichter) Then
                            c_VerschaltungEintracking = New Verschaltung
                            c_VerschaltungEintracking.PVModul = m_ListeDachinfo(c_Index).IPVModul
                            c_VerschaltungEintracking.Wechselrichter = m_Wechselrichter
                            c_VerschaltungEintracking.CosPhi_Eingestellt = m_VerschiebungsFaktor
                            ' Creates the terminal list only if the new Verschaltung does not
                            ' already carry one.
                            If c_VerschaltungEintracking.ArrAnschlussklemmen Is Nothing Then
                                c_VerschaltungEintracking.ArrAnschlussklemmen = New DataList()
                            End If
                            ' Places all strings of this roof on tracker 0, with the roof's ID,
                            ' tilt, azimuth and module, so the wiring describes one roof on the
                            ' single input.
                            c_VerschaltungEintracking.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(m_Wechselrichter), 0, c_ModulAnzahlImString, c_StringAnzahl, 0, m_ListeDachinfo(c_Index).DachID, m_ListeDachinfo(c_Index).Neigung, m_ListeDachinfo(c_Index).Ausrichtung, m_ListeDachinfo(c_Index).IPVModul)
                            ' The simulated peak power is stored on the wiring and then compared
                            ' with the ratio band of the roof's reference power.
                            If c_SimulationMoeglich Then
                                c_AllgemeineMethoden = New AllgemeineMethoden()
                                c_ErgebnisTuple = c_AllgemeineMethoden.getLVUebergabe(m_EinstrahlungKWhproQm, m_UmgebungsTemperaturCelsius, m_GeneratroInstallation, c_VerschaltungEintracking)
                                c_MaxLeistungAnGenerator = Leistungsverhaeltnis.getMaxLeistungAnGenerator(c_ErgebnisTuple.Item1, c_ErgebnisTuple.Item2, c_ErgebnisTuple.Item3, c_ErgebnisTuple.Item4, c_ErgebnisTuple.Item5, c_ErgebnisTuple.Item6, c_ErgebnisTuple.Item7)
                                c_VerschaltungEintracking.LeistungsPeak_WproQm = c_MaxLeistungAnGenerator
                                ' Accepted when the peak lies within min% to max% of
                                ' bezugsleistung. For example, with 80% to 120% and 10000 W, the
                                ' peak must be 8000 to 12000 W, and the module count may not
                                ' exceed the roof's AnzahlModule plus its positive variation.
                                If c_MaxLeistungAnGenerator <= m_MaxLeistungsverhaeltnisProzent / 100 * m_Verschaltungsgrenzen(c_Index).bezugsleistung AndAlso _
                                   c_MaxLeistungAnGenerator >= m_MinLeistungsverhaeltnisProzent / 100 * m_Verschaltungsgrenzen(c_Index).bezugsleistung AndAlso _
                                   c_VerschaltungEintracking.ArrAnschlussklemmen IsNot Nothing AndAlso _
                                   c_VerschaltungEintracking.ArrAnschlussklemmen.getAnzahlModule(False) <= m_ListeDachinfo(c_Index).AnzahlModule + m_ListeDachinfo(c_Index).ModulAnzahlVariationPositiv Then
                                    m_Ergebnis.Add(c_VerschaltungEintracking)
                                End If
                            Else
                                ' Same band and module cap as above, but applied to the wiring's
                                ' total PV power from getGesamtPVLeistung_W(True) instead of a
                                ' simulated peak.
                                If c_VerschaltungEintracking.getGesamtPVLeistung_W(True) <= m_MaxLeistungsverhaeltnisProzent / 100 * m_Verschaltungsgrenzen(c_Index).bezugsleistung AndAlso _
                                   c_VerschaltungEintracking.getGesamtPVLeistung_W(True) >= m_MinLeistungsverhaeltnisProzent / 100 * m_Verschaltungsgrenzen(c_Index).bezugsleistung AndAlso _
                                   c_VerschaltungEintracking.ArrAnschlussklemmen IsNot Nothing AndAlso _
                                   c_VerschaltungEintracking.ArrAnschlussklemmen.getAnzahlModule(False) <= m_ListeDachinfo(c_Index).AnzahlModule + m_ListeDachinfo(c_Index).ModulAnzahlVariationPositiv Then
                                    m_Ergebnis.Add(c_VerschaltungEintracking)
                                End If
                            End If
                        End If
                        ' Cancellation is polled inside both loops so a long search stops
                        ' promptly; results added so far stay in m_Ergebnis.
                        If m_AuslegungCancel.Cancel() Then
                            Exit Sub
                        End If
                    Next
                    If m_AuslegungCancel.Cancel() Then
                        Exit Sub
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ermittelt fuer Wechselrichter mit mehreren MPP-Trackern die moeglichen Verschaltungen ueber alle Dach-MPPT-Verteilungen
    ''' </summary>
    Private Sub VerschalteMultiMPP()
        ' Splits each distribution entry such as "0;1;0" into a roof index per tracker. The
        ' partial-result keys join those indices with "|".
        Const c_Komma_string As Char = ";"c
        Const aSep As String = "|"
        Dim c_AnzMpptracker As Integer
        ' Maps a key made of the roof indices of trackers 0..i (for example "0" or "0|1") to the
        ' partial wirings that cover those trackers; the next tracker extends the list stored
        ' under its prefix key.
        Dim c_VerschaltungsDictionary As Dictionary(Of String, List(Of Verschaltung))
        Dim c_SimulationMoeglich As Boolean
        Dim c_ErgebnisList As List(Of Verschaltung)
        Dim c_Prefix As List(Of Verschaltung)
        Dim c_SummeIdcMax As Double
        Dim c_DachMpptVerteilung As List(Of String)
        Dim c_Hashtable As Hashtable
        Dim c_MaxStrang As Double
        Dim keyString As String
        Dim c_AnzWrMpptracker As Integer
        Dim c_Ausrichtung, c_Bezugsleistung As Double
        Dim c_dachID, c_DachIndex As Integer
        Dim c_StromAnteil, LeistungsverhaeltnisMax, LeistungsverhaeltnisMin As Double
        Dim c_AnzahlModuleProDach, c_maxAnzModulImString, c_maxAnzStringproMpp As Integer
        Dim c_MaxLeistung As Double
        Dim c_minAnzModulImString, c_minAnzStringproMpp As Integer
        Dim c_MinLeistung, c_Neigung As Double
        Dim c_PVModul As IPVModul
        Dim c_VerschiebungsFaktor As Double

        ' Each returned string assigns one roof index to each tracker position; position i is read
        ' as tracker i below.
        c_DachMpptVerteilung = DachMpptVerteilung.getDachMPPTVerteilung(m_Wechselrichter.ListMPPTracker.Count, m_ListeDachinfo.Count)
        If m_AuslegungCancel.Cancel() Then
            Exit Sub
        End If
        c_ErgebnisList = New List(Of Verschaltung)
        c_Prefix = Nothing
        c_Hashtable = New Hashtable
        c_SummeIdcMax = 0
        ' The tracker current limits are summed so each tracker's share of the total can scale the
        ' coarse power window per tracker.
        For Each c_MPPTracker In m_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker
            c_SummeIdcMax += CDbl(c_MPPTracker.IdcMax_A)
        Next
        c_AnzMpptracker = m_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker.Count
        c_VerschaltungsDictionary = New Dictionary(Of String, List(Of Verschaltung))
        ' When true, nominal-power pruning is mostly skipped and complete wirings are judged by
        ' the simulated peak at the end.
        c_SimulationMoeglich = m_EinstrahlungKWhproQm IsNot Nothing AndAlso m_UmgebungsTemperaturCelsius IsNot Nothing AndAlso m_GeneratroInstallation IsNot Nothing

        For Each c_WRMPPTracker As String In c_DachMpptVerteilung
            ' Deduplication of built wirings by their ToStringMehereDaecher text restarts for each
            ' distribution.
            c_Hashtable = New Hashtable
            Dim c_Splitmpp() As String = c_WRMPPTracker.Split(c_Komma_string)
            If m_AuslegungCancel.Cancel() Then
                Exit Sub
            End If

            'For jeden MPP Tracker'
            For i = 0 To c_Splitmpp.GetLength(0) - 1
                ' Share of total DC current for this tracker; for example, with 12 A and 12 A
                ' trackers, each gets 0.5.
                c_StromAnteil = CDbl(m_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker(i).IdcMax_A) / c_SummeIdcMax
                'welches Dach am MPP Tracker'
                c_DachIndex = CInt(c_Splitmpp(i))
                c_minAnzModulImString = m_Verschaltungsgrenzen(c_DachIndex).minAnzModuleProString(i)
                c_maxAnzModulImString = m_Verschaltungsgrenzen(c_DachIndex).maxAnzModuleProString(i)
                LeistungsverhaeltnisMax = m_Verschaltungsgrenzen(c_DachIndex).maxLeistungsverhaeltnis_prozent / 100
                LeistungsverhaeltnisMin = m_Verschaltungsgrenzen(c_DachIndex).minLeistungsverhaeltnis_prozent / 100
                c_Bezugsleistung = m_Verschaltungsgrenzen(c_DachIndex).bezugsleistung
                ' Per-roof module cap, which later checks compare with the modules of this roof
                ' summed over all trackers built so far.
                c_AnzahlModuleProDach = m_ListeDachinfo(c_DachIndex).AnzahlModule + m_ListeDachinfo(c_DachIndex).ModulAnzahlVariationPositiv
                c_VerschiebungsFaktor = m_Verschaltungsgrenzen(c_DachIndex).VerschiebungsFaktor
                ' DachID'
                c_dachID = m_ListeDachinfo(c_DachIndex).DachID
                c_Neigung = m_ListeDachinfo(c_DachIndex).Neigung
                c_Ausrichtung = m_ListeDachinfo(c_DachIndex).Ausrichtung
                ' Absolute power window of the whole wiring; for example, 120% and 80% of 10000 W
                ' give 12000 W and 8000 W.
                c_MaxLeistung = LeistungsverhaeltnisMax * c_Bezugsleistung
                c_MinLeistung = LeistungsverhaeltnisMin * c_Bezugsleistung
                c_AnzWrMpptracker = m_Wechselrichter.ListMPPTracker.Count
                c_PVModul = m_Verschaltungsgrenzen(c_DachIndex).PVModul
                'Anzahl der Strings der MPPTracker'
                c_maxAnzStringproMpp = m_Verschaltungsgrenzen(c_DachIndex).maxAnzStringsProMPPTracker(i)
                c_minAnzStringproMpp = m_Verschaltungsgrenzen(c_DachIndex).minAnzStringsProMPPTracker(i)
                ' The first tracker starts new partial wirings; its list depends only on the roof
                ' index, so it is built once and reused by every distribution that starts with the
                ' same roof.
                If i = 0 Then
                    If c_VerschaltungsDictionary.ContainsKey(c_DachIndex.ToString()) Then
                        Continue For
                    End If
                    ' Both loops run from max down to min, so within the string loop nominal power
                    ' only decreases, which allows the early Exit For below.
                    For c_modulImString = c_maxAnzModulImString To c_minAnzModulImString Step -1
                        For c_stringNr = c_maxAnzStringproMpp To c_minAnzStringproMpp Step -1
                            ' For DiehlAkoR3_M2DXB only even, nonzero string counts on this
                            ' tracker are allowed; every other variant accepts all counts.
                            If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.DiehlAkoR3_M2DXB OrElse (c_stringNr <> 0 AndAlso c_stringNr Mod 2 = 0) Then
                                ' Coarse pruning without simulation, skipped for the Diehl M2DXB,
                                ' Tripower and Kostal variants. The tracker's nominal power must
                                ' lie within 70% of its share of the minimum and 130% of its share
                                ' of the maximum. For example, with 8000 W, 12000 W and share 0.5,
                                ' that window is 2800 to 7800 W.
                                If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.DiehlAkoR3_M2DXB AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.Tripower AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalStandard AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalEPC AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalEPCmitMischen AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalBA AndAlso Not c_SimulationMoeglich Then
                                    ' Falling below the floor ends the string loop, because the
                                    ' smaller string counts that follow only give less power.
                                    If CDbl(c_PVModul.Pmpp_W * c_modulImString * c_stringNr) < c_MinLeistung * c_StromAnteil * 0.7 Then
                                        Exit For
                                    End If
                                    If CDbl(c_PVModul.Pmpp_W * c_modulImString * c_stringNr) > c_MaxLeistung * c_StromAnteil * 1.3 Then
                                        Continue For
                                    End If
                                End If
                                ' For SputnikMTSerie the tracker's nominal power must not exceed
                                ' that tracker's own DC limit from WechselrichterController, nor
                                ' the whole wiring's maximum.
                                If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.SputnikMTSerie Then
                                    If CDbl(c_modulImString * c_stringNr * c_PVModul.Pmpp_W) > WechselrichterController.getPdcMax_W(i, m_Wechselrichter) Then
                                        Continue For
                                    End If
                                    If CDbl(c_modulImString * c_stringNr * c_PVModul.Pmpp_W) > c_Bezugsleistung * LeistungsverhaeltnisMax Then
                                        Continue For
                                    End If
                                End If
                                ' For these two variants each tracker must carry an equal slice of
                                ' the window; for example, with 3 trackers and 9000 to 12000 W,
                                ' each tracker needs 3000 to 4000 W.
                                If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.DiehlAkoStandard OrElse m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.SunGrowStandard Then
                                    If CDbl(c_modulImString * c_stringNr * c_PVModul.Pmpp_W) < c_MinLeistung / m_Wechselrichter.ListMPPTracker.Count Then
                                        Continue For
                                    End If
                                    If CDbl(c_modulImString * c_stringNr * c_PVModul.Pmpp_W) > c_MaxLeistung / m_Wechselrichter.ListMPPTracker.Count Then
                                        Continue For
                                    End If
                                End If
                                ' PowerOneStandard caps each tracker at the maximum power times
                                ' the variant's ReduzierungsFaktorMaxLVProMPPT.
                                If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.PowerOneStandard AndAlso CDbl(c_modulImString * c_stringNr * c_PVModul.Pmpp_W) > c_Bezugsleistung * LeistungsverhaeltnisMax * m_Verschaltungsgrenzen(c_DachIndex).ReduzierungsFaktorMaxLVProMPPT Then
                                    Continue For
                                End If

                                Dim c_Verschaltung As New Verschaltung
                                c_Verschaltung.Wechselrichter = m_Wechselrichter
                                c_Verschaltung.CosPhi_Eingestellt = c_VerschiebungsFaktor
                                c_Verschaltung.ArrAnschlussklemmen = New DataList

                                ' With zero strings the module count is written as 0, so an empty
                                ' tracker carries no modules.
                                If c_stringNr = 0 Then
                                    c_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(c_AnzWrMpptracker, i, 0, c_stringNr, i, c_dachID, c_Neigung, c_Ausrichtung, c_PVModul)
                                Else
                                    c_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(c_AnzWrMpptracker, i, c_modulImString, c_stringNr, i, c_dachID, c_Neigung, c_Ausrichtung, c_PVModul)
                                End If
                                ' Identical wirings reached through different loop values share
                                ' this text and are kept only once per distribution.
                                keyString = c_Verschaltung.ToStringMehereDaecher()

                                If Not c_Hashtable.Contains(keyString) Then
                                    c_Hashtable.Add(keyString, Nothing)
                                    ' The first tracker's wiring must stay within the maximum
                                    ' power and the roof's module cap, and must have at least one
                                    ' module, so tracker 0 is never left empty.
                                    If c_Verschaltung.getGesamtPVLeistung_W(True) <= c_MaxLeistung AndAlso c_Verschaltung.ArrAnschlussklemmen IsNot Nothing AndAlso c_Verschaltung.ArrAnschlussklemmen.getAnzahlModuleProDach(c_dachID) <= c_AnzahlModuleProDach AndAlso c_Verschaltung.ArrAnschlussklemmen.getAnzahlModule(False) > 0 Then
                                        c_ErgebnisList.Add(c_Verschaltung)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'Ergebnisliste mit Verschaltungsarray bespielen
                    c_VerschaltungsDictionary.Add(c_DachIndex.ToString(), c_ErgebnisList)
                Else
                    'Temporaerer Key fuer PrefixMppt Dictionary'
                    Dim c_TempKey As String = String.Empty
                    ' Prefix key of trackers 0..i-1; for i = 2 and "0;1;0" it is "0|1", the key
                    ' under which the previous tracker stored its list.
                    For x = 0 To i - 1
                        c_TempKey &= c_Splitmpp(x)
                        If x <> i - 1 Then
                            c_TempKey &= aSep
                        End If
                    Next

                    'Aktueller Key'
                    Dim c_currentKey As String = String.Empty
                    ' Counts the trackers covered so far (i + 1). Reaching the tracker count marks
                    ' the last tracker, whose results become complete candidates instead of new
                    ' prefixes.
                    Dim l_aktuellerStrangProMppIndex As Integer = 0
                    For x = 0 To i
                        c_currentKey &= c_Splitmpp(x)
                        If x <> i Then
                            c_currentKey &= aSep
                        End If
                        l_aktuellerStrangProMppIndex += 1
                    Next

                    'Ueberpruefen ob die Liste des derzeitigen Key schon existiert und die Liste des Vorgaenger keys vorhanden ist'
                    If Not c_VerschaltungsDictionary.ContainsKey(c_currentKey) AndAlso c_VerschaltungsDictionary.ContainsKey(c_TempKey) AndAlso c_VerschaltungsDictionary(c_TempKey) IsNot Nothing AndAlso c_VerschaltungsDictionary(c_TempKey).Count > 0 Then
                        Dim c_Postfix As New List(Of Verschaltung)
                        ' Every stored prefix is combined with every module and string choice for
                        ' the current tracker.
                        For Each c_VerschaltungPostfix In c_VerschaltungsDictionary(c_TempKey)
                            'Bildet die Verschaltung mit dem aktuellen Strang'
                            For c_Modul = c_maxAnzModulImString To c_minAnzModulImString Step -1
                                For c_Strang = c_maxAnzStringproMpp To c_minAnzStringproMpp Step -1
                                    If m_AuslegungCancel.Cancel() Then
                                        Exit Sub
                                    End If
                                    Dim c_StrangLeistung As Double = CDbl(c_PVModul.Pmpp_W * c_Modul * c_Strang)
                                    If Not c_SimulationMoeglich Then
                                        ' Same 70%/130% per-tracker window as for tracker 0. The
                                        ' c_Strang > 0 guard keeps a zero-string option from
                                        ' ending the loop just because its power is 0.
                                        If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.DiehlAkoR3_M2DXB AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.Tripower AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalStandard AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalEPC AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalEPCmitMischen AndAlso m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante <> AuslegungsVariante.KostalBA Then
                                            If c_Strang > 0 AndAlso c_StrangLeistung < c_MinLeistung * c_StromAnteil * 0.7 Then
                                                Exit For
                                            End If
                                            If c_StrangLeistung > c_MaxLeistung * c_StromAnteil * 1.3 Then
                                                Continue For
                                            End If
                                        End If
                                        ' On the last tracker the prefix power plus this tracker
                                        ' must land inside the absolute window; below the minimum,
                                        ' fewer strings cannot help, so the loop ends.
                                        If l_aktuellerStrangProMppIndex = c_AnzMpptracker Then
                                            If c_VerschaltungPostfix.getGesamtPVLeistung_W(True) + c_StrangLeistung > c_MaxLeistung Then
                                                Continue For
                                            End If
                                            If c_Strang > 0 AndAlso c_VerschaltungPostfix.getGesamtPVLeistung_W(True) + c_StrangLeistung < c_MinLeistung Then
                                                Exit For
                                            End If
                                        End If
                                    End If
                                    ' For Tripower, when tracker 0 of the prefix already has two
                                    ' or more strings, the zero-string option (the last value in
                                    ' the descending loop) is not used for this tracker.
                                    If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.Tripower AndAlso c_VerschaltungPostfix.getAnzahlStraengeAnMPPT(0) >= 2 AndAlso c_Strang = 0 Then
                                        Exit For
                                    End If
                                    If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.SputnikMTSerie Then
                                        ' Power of the prefix from getGesamtPVLeistung_W(False),
                                        ' to which this tracker's nominal power is added for the
                                        ' Sputnik upper bound.
                                        c_MaxStrang = c_VerschaltungPostfix.getGesamtPVLeistung_W(False)
                                        If CDbl(c_Modul * c_Strang * c_PVModul.Pmpp_W) > WechselrichterController.getPdcMax_W(i, m_Wechselrichter) Then
                                            Continue For
                                        End If
                                        If c_MaxStrang + CDbl(c_Modul * c_Strang * c_PVModul.Pmpp_W) > c_Bezugsleistung * LeistungsverhaeltnisMax Then
                                            Continue For
                                        End If
                                    End If
                                    If m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.DiehlAkoStandard OrElse m_Verschaltungsgrenzen(c_DachIndex).AuslegungsVariante = AuslegungsVariante.SunGrowStandard Then
                                        If CDbl(c_Modul * c_Strang * c_PVModul.Pmpp_W) < c_MinLeistung / c_AnzMpptracker Then
                                            Continue For
                                        End If
                                        If CDbl(c_Modul * c_Strang * c_PVModul.Pmpp_W) > c_MaxLeistung / c_AnzMpptracker Then
                                            Continue For
                                        End If
                                    End If

                                    'String anschlagen'
                                    Dim c_strangVerschaltung As Verschaltung = c_VerschaltungPostfix.copy()
                                    If c_Strang = 0 Then
                                        c_strangVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(c_AnzWrMpptracker, i, 0, c_Strang, i, c_dachID, c_Neigung, c_Ausrichtung, c_PVModul)
                                    Else
                                        c_strangVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(c_AnzWrMpptracker, i, c_Modul, c_Strang, i, c_dachID, c_Neigung, c_Ausrichtung, c_PVModul)
                                    End If

                                    keyString = c_strangVerschaltung.ToStringMehereDaecher()
                                    ' With simulation no power bound is applied here, only the
                                    ' roof module cap and a nonzero module count on this roof;
                                    ' power is judged in the final validation.
                                    If c_SimulationMoeglich Then
                                        If Not c_Hashtable.Contains(keyString) Then
                                            c_Hashtable.Add(keyString, Nothing)
                                            If c_strangVerschaltung.ArrAnschlussklemmen IsNot Nothing AndAlso c_strangVerschaltung.ArrAnschlussklemmen.getAnzahlModuleProDach(c_dachID) <= c_AnzahlModuleProDach AndAlso c_strangVerschaltung.ArrAnschlussklemmen.getAnzahlModuleProDach(c_dachID) > 0 Then
                                                c_Postfix.Add(c_strangVerschaltung)
                                            End If
                                        End If
                                    ElseIf Not c_Hashtable.Contains(keyString) Then
                                        c_Hashtable.Add(keyString, Nothing)
                                        'Checken ob die Maximalen Anschlussklemmen auf einem MPP nicht ueberschritten sind
                                        If c_strangVerschaltung.getGesamtPVLeistung_W(True) <= LeistungsverhaeltnisMax * c_Bezugsleistung AndAlso c_strangVerschaltung.ArrAnschlussklemmen IsNot Nothing AndAlso c_strangVerschaltung.ArrAnschlussklemmen.getAnzahlModuleProDach(c_dachID) <= c_AnzahlModuleProDach AndAlso c_strangVerschaltung.ArrAnschlussklemmen.getAnzahlModuleProDach(c_dachID) > 0 Then
                                            c_Postfix.Add(c_strangVerschaltung)
                                        End If
                                    End If
                                Next
                            Next
                        Next

                        ' Each key is stored at most once; when the same key occurs in a later
                        ' distribution, the check at the top of this branch skips the tracker.
                        If Not c_VerschaltungsDictionary.ContainsKey(c_currentKey) Then
                            c_ErgebnisList = New List(Of Verschaltung)
                            If c_Postfix IsNot Nothing AndAlso c_Postfix.Count > 0 Then
                                'Feststellung ob es der letzte MPPT ist'
                                If l_aktuellerStrangProMppIndex = c_AnzMpptracker Then
                                    ' Complete wirings are gathered in c_Prefix across all
                                    ' distributions; this list is never reset inside the
                                    ' distribution loop.
                                    If c_Prefix Is Nothing Then
                                        c_Prefix = New List(Of Verschaltung)
                                    End If
                                    'Alle Verschaltungen hinzufuegen, bei Kostal EPC nur die symetrischen'
                                    For Each c_NewVerschaltung In c_Postfix
                                        ' For KostalEPC and KostalEPCmitMischen only wirings that
                                        ' pass sindEingaengeSymmetrischBeschalten become
                                        ' candidates; all other variants keep every complete
                                        ' wiring.
                                        If getVariante(c_NewVerschaltung.Wechselrichter.Artikelnummer) <> AuslegungsVariante.KostalEPC AndAlso getVariante(c_NewVerschaltung.Wechselrichter.Artikelnummer) <> AuslegungsVariante.KostalEPCmitMischen Then
                                            c_Prefix.Add(c_NewVerschaltung)
                                        ElseIf Me.sindEingaengeSymmetrischBeschalten(c_NewVerschaltung) Then
                                            c_Prefix.Add(c_NewVerschaltung)
                                        End If
                                    Next
                                Else
                                    ' Partial wirings for trackers 0..i are stored under the
                                    ' current key so the next tracker can extend them.
                                    For Each c_Verschaltung In c_Postfix
                                        c_ErgebnisList.Add(c_Verschaltung)
                                    Next
                                    c_VerschaltungsDictionary.Add(c_currentKey, c_ErgebnisList)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            If m_AuslegungCancel.Cancel() Then
                Exit Sub
            End If
            ' A fresh list is needed because the previous one may now be referenced from the
            ' dictionary.
            c_ErgebnisList = New List(Of Verschaltung)
        Next

        'Vollstaendige Verschaltungen pruefen'
        If c_Prefix IsNot Nothing AndAlso c_Prefix.Count > 0 Then
            Dim c_AllgemeineMethoden As New AllgemeineMethoden
            For Each c_KandidatVerschaltung In c_Prefix
                If m_AuslegungCancel.Cancel() Then
                    Exit Sub
                End If
                If c_SimulationMoeglich Then
                    ' The simulated peak of the full wiring is computed from the weather and
                    ' installation data and stored on the candidate.
                    Dim c_LVUebergabe = c_AllgemeineMethoden.getLVUebergabe(m_EinstrahlungKWhproQm, m_UmgebungsTemperaturCelsius, m_GeneratroInstallation, c_KandidatVerschaltung)
                    Dim c_MaxLeistungAnGenerator As Double = Leistungsverhaeltnis.getMaxLeistungAnGenerator(c_LVUebergabe.Item1, c_LVUebergabe.Item2, c_LVUebergabe.Item3, c_LVUebergabe.Item4, c_LVUebergabe.Item5, c_LVUebergabe.Item6, c_LVUebergabe.Item7)
                    c_KandidatVerschaltung.LeistungsPeak_WproQm = c_MaxLeistungAnGenerator
                    ' The European efficiency may be a fraction or a percent. Values above 1 are
                    ' read as percent (96.5 becomes 0.965), and non-positive values fall back to
                    ' 1, so the division below never divides by zero.
                    Dim c_EtaEuro As Double = CDbl(c_KandidatVerschaltung.Wechselrichter.EtaEuro_Absolute)
                    If c_EtaEuro > 1 Then
                        c_EtaEuro /= 100
                    End If
                    If c_EtaEuro <= 0 Then
                        c_EtaEuro = 1
                    End If
                    c_KandidatVerschaltung.LeistungsPeak_WproQm = c_MaxLeistungAnGenerator
                    ' These three Kostal checks use the variant of the first roof's limits, which
                    ' all roofs share.
                    Dim c_IstSymetrischAssymetrisch As Boolean = c_AllgemeineMethoden.CheckKostalVerschaltungSymetrischAssymetrisch(c_KandidatVerschaltung, m_MaxTemperaturGrad, m_EinstrahlungWProQm, m_Verschaltungsgrenzen(0).AuslegungsVariante)
                    Dim c_IstLvUmppOk As Boolean = c_AllgemeineMethoden.CheckLvUmppKostal(c_KandidatVerschaltung, m_MinTemperaturGradFuerMpp, m_EinstrahlungWProQm, m_Verschaltungsgrenzen(0).AuslegungsVariante)
                    c_KandidatVerschaltung.IsSymetrisch = c_AllgemeineMethoden.IsKostalVerschaltungSymetrisch(c_KandidatVerschaltung, m_MaxTemperaturGrad, m_EinstrahlungWProQm, m_Verschaltungsgrenzen(0).AuslegungsVariante)
                    ' The upper bound is raised by the efficiency; for example, 120% of 10000 W
                    ' divided by 0.965 gives about 12435 W, while the lower bound stays at min% of
                    ' the reference power.
                    If c_IstSymetrischAssymetrisch AndAlso c_IstLvUmppOk AndAlso _
                       c_MaxLeistungAnGenerator >= m_Verschaltungsgrenzen(0).minLeistungsverhaeltnis_prozent / 100 * m_Verschaltungsgrenzen(0).bezugsleistung AndAlso _
                       c_MaxLeistungAnGenerator <= m_Verschaltungsgrenzen(0).maxLeistungsverhaeltnis_prozent / 100 * m_Verschaltungsgrenzen(0).bezugsleistung / c_EtaEuro Then
                        addItem(c_KandidatVerschaltung)
                    End If
                Else
                    ' Without simulation the wiring computes its own power ratio in percent, using
                    ' the first roof's shift factor, and that ratio is compared directly with the
                    ' percent limits.
                    Dim c_Leistungsverhaeltnis As Double = c_KandidatVerschaltung.getLeistungsverhaeltnis_prozent(True, True, m_Verschaltungsgrenzen(0).VerschiebungsFaktor)
                    Dim c_IstSymetrischAssymetrisch As Boolean = c_AllgemeineMethoden.CheckKostalVerschaltungSymetrischAssymetrisch(c_KandidatVerschaltung, m_MaxTemperaturGrad, m_EinstrahlungWProQm, m_Verschaltungsgrenzen(0).AuslegungsVariante)
                    Dim c_IstLvUmppOk As Boolean = c_AllgemeineMethoden.CheckLvUmppKostal(c_KandidatVerschaltung, m_MinTemperaturGradFuerMpp, m_EinstrahlungWProQm, m_Verschaltungsgrenzen(0).AuslegungsVariante)
                    c_KandidatVerschaltung.IsSymetrisch = c_AllgemeineMethoden.IsKostalVerschaltungSymetrisch(c_KandidatVerschaltung, m_MaxTemperaturGrad, m_EinstrahlungWProQm, m_Verschaltungsgrenzen(0).AuslegungsVariante)
                    If c_IstSymetrischAssymetrisch AndAlso c_IstLvUmppOk AndAlso _
                       c_Leistungsverhaeltnis >= m_Verschaltungsgrenzen(0).minLeistungsverhaeltnis_prozent AndAlso _
                       c_Leistungsverhaeltnis <= m_Verschaltungsgrenzen(0).maxLeistungsverhaeltnis_prozent Then
                        addItem(c_KandidatVerschaltung)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Auslegungsvariante eines Wechselrichters; ohne Verzeichnis oder ohne Eintrag gilt Standard (wie in SetVerschaltungsGrenzen).
    ''' </summary>
    Private Function getVariante(ByVal p_Artikelnummer As String) As AuslegungsVariante
        ' Also returns Standard for a null article number, so callers need no null check.
        If m_AuselgungsVariante IsNot Nothing AndAlso p_Artikelnummer IsNot Nothing AndAlso m_AuselgungsVariante.ContainsKey(p_Artikelnummer) Then
            Return m_AuselgungsVariante(p_Artikelnummer)
        End If
        Return AuslegungsVariante.Standard
    End Function

    ''' <summary>
    ''' Fuegt eine Verschaltung zu dem Ergebnis hinzu, sofern bei Kostal keine gespiegelte Verschaltung bereits enthalten ist
    ''' </summary>
    ''' <param name="pItem"></param>
    Private Sub addItem(ByVal pItem As Verschaltung)
        ' Among the Kostal variants, a multi-tracker wiring is dropped when an equal-sized wiring
        ' already in m_Ergebnis is its mirror image; every other wiring is always added.
        Dim c_Hinzufuegen As Boolean = True
        If getVariante(pItem.Wechselrichter.Artikelnummer) = AuslegungsVariante.KostalEPC OrElse _
           getVariante(pItem.Wechselrichter.Artikelnummer) = AuslegungsVariante.KostalEPCmitMischen OrElse _
           getVariante(pItem.Wechselrichter.Artikelnummer) = AuslegungsVariante.KostalBA OrElse _
           getVariante(pItem.Wechselrichter.Artikelnummer) = AuslegungsVariante.KOSTALNeueGeneration OrElse _
           getVariante(pItem.Wechselrichter.Artikelnummer) = AuslegungsVariante.KostalStandard Then
            If pItem.Wechselrichter.AnzahlMppTracker > 1 Then
                If m_Ergebnis.Count > 0 Then
                    For Each MppStringposItem In m_Ergebnis
                        ' Only wirings with the same total module count can be mirrors, so others
                        ' are not compared further.
                        If MppStringposItem.getModuleAnzahl() = pItem.getModuleAnzahl() Then
                            If pItem.Wechselrichter.AnzahlMppTracker = 2 AndAlso MppStringposItem.Wechselrichter.AnzahlMppTracker = 2 Then
                                ' Two trackers: if the existing wiring's tracker 0 matches the new
                                ' wiring's tracker 1 in modules per string and roof, the new one
                                ' counts as the swapped copy.
                                If MppStringposItem.getAnzahlModuleProStrangAnMPPT(0) = pItem.getAnzahlModuleProStrangAnMPPT(1) AndAlso _
                                   MppStringposItem.getDachVonMPPT(0) = pItem.getDachVonMPPT(1) Then
                                    c_Hinzufuegen = False
                                End If
                            ElseIf pItem.Wechselrichter.AnzahlMppTracker = 3 AndAlso MppStringposItem.Wechselrichter.AnzahlMppTracker = 3 Then
                                ' Three trackers: trackers 0 and 2 are compared crosswise, and the
                                ' middle tracker must match on string count, modules per string
                                ' and roof. Other tracker counts are never treated as mirrors.
                                If MppStringposItem.getAnzahlModuleProStrangAnMPPT(0) = pItem.getAnzahlModuleProStrangAnMPPT(2) AndAlso _
                                   MppStringposItem.getAnzahlStraengeAnMPPT(0) = pItem.getAnzahlStraengeAnMPPT(2) AndAlso _
                                   MppStringposItem.getAnzahlStraengeAnMPPT(1) = pItem.getAnzahlStraengeAnMPPT(1) AndAlso _
                                   MppStringposItem.getAnzahlModuleProStrangAnMPPT(1) = pItem.getAnzahlModuleProStrangAnMPPT(1) AndAlso _
                                   MppStringposItem.getDachVonMPPT(1) = pItem.getDachVonMPPT(1) AndAlso _
                                   MppStringposItem.getDachVonMPPT(0) = pItem.getDachVonMPPT(2) Then
                                    c_Hinzufuegen = False
                                End If
                            End If
                        End If
                    Next
                    If c_Hinzufuegen Then
                        m_Ergebnis.Add(pItem)
                    End If
                Else
                    m_Ergebnis.Add(pItem)
                End If
            Else
                m_Ergebnis.Add(pItem)
            End If
        Else
            m_Ergebnis.Add(pItem)
        End If
    End Sub
    ''' <summary>
    ''' Ueberprueft, ob alle belegten MPP-Tracker gleich viele Module pro Strang haben und, ausser beim Mischen, am selben Dach haengen
    ''' </summary>
    ''' <param name="p_Verschaltung"></param>
    Private Function sindEingaengeSymmetrischBeschalten(ByVal p_Verschaltung As Verschaltung) As Boolean
        'Symetrie der MPPTracker pruefen'
        For c_MPPT = 0 To p_Verschaltung.Wechselrichter.AnzahlMppTracker - 1
            ' Every ordered pair of trackers is compared. A pair fails when both have a nonzero
            ' but different string length; for example, 10/10/0 passes and 10/12/0 fails.
            For c_Vergleich = 0 To p_Verschaltung.Wechselrichter.AnzahlMppTracker - 1
                If c_Vergleich <> c_MPPT Then
                    If p_Verschaltung.getAnzahlModuleProStrangAnMPPT(c_MPPT) <> p_Verschaltung.getAnzahlModuleProStrangAnMPPT(c_Vergleich) AndAlso _
                       p_Verschaltung.getAnzahlModuleProStrangAnMPPT(c_MPPT) <> 0 AndAlso _
                       p_Verschaltung.getAnzahlModuleProStrangAnMPPT(c_Vergleich) <> 0 Then
                        Return False
                    End If
                    ' Unless the variant is KostalEPCmitMischen, every pair must also share the
                    ' same roof; this roof comparison does not skip unused trackers.
                    If getVariante(p_Verschaltung.Wechselrichter.Artikelnummer) <> AuslegungsVariante.KostalEPCmitMischen AndAlso _
                       p_Verschaltung.getDachVonMPPT(c_MPPT) <> p_Verschaltung.getDachVonMPPT(c_Vergleich) Then
                        Return False
                    End If
                End If
            Next
        Next
        Return True
    End Function

#End Region
#Region "Properties"
#Region "get"
    ''' <summary>
    ''' gibt die ermittelten Verschaltungen zurueck
    ''' </summary>
    Public ReadOnly Property Ergebnis As List(Of Verschaltung)
        Get
            ' Returns the live result list itself, so it is complete only after Berechne has run.
            Return m_Ergebnis
        End Get
    End Property

#End Region

#End Region
End Class
End Namespace
