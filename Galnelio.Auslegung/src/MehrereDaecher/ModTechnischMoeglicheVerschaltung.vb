' Builds the technically possible wirings (Verschaltung) of PV modules from one or more roofs onto
' each candidate inverter, and keeps those that fall inside computed technical limits.
' getTechnischMoeglicheVerschaltungen builds one TechnischeGrenzen per roof for each inverter. For
' an inverter with a single MPP tracker it searches string lengths and string counts directly;
' otherwise it hands over to VerschalteMultiMPP. VerschalteMultiMPP walks roof-to-tracker
' distributions, extends partial wirings one tracker at a time, caches them under distribution
' prefixes and filters the complete ones by power. When the irradiation, temperature and
' installation dictionaries are all supplied, the power checks use a simulated peak instead of the
' wiring's total PV power, and a shared cancel object is polled throughout.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung.Elektrik.Simulation
Imports System.Text
Imports Galnelio.Typ.Elektrik

Namespace MehrereDaecher
    ''' <summary>
    ''' The module declares no fields, so every intermediate list lives in locals or in the caller's
    ''' ByRef result list, and calls do not influence each other.
    ''' </summary>
    Friend Module ModTechnischMoeglicheVerschaltung

#Region "Methoden"

#Region "Berechne mögliche Verschaltung"

        ''' <summary>
        ''' Ermittelt mit den technischen Grenzen die technisch möglichen Verschaltungen nach der Wechselrichterauslegung.
        ''' </summary>
        ''' <param name="p_ListeDachinfo">Liste der Dächer für die Auslegung</param>
        ''' <param name="p_Wechselrichter">Liste der Wechselrichter für die Auslegung</param>
        ''' <param name="p_minTemperatur_gradFuerMpp"></param>
        ''' <param name="p_maxTemperatur_grad"></param>
        ''' <param name="p_minLeistungsverhaeltnis_prozent">Leistungsverhältnis in %. In Abhängigkeit von der Einstrahlung hier den minimalsten Wert nehmen.</param>
        ''' <param name="p_maxLeistungsverhaeltnis_prozent">Leistungsverhältnis in %. In Abhängigkeit von der Einstrahlung hier den größten Wert nehmen.</param>
        ''' <param name="p_InitialwerteVerwenden">Gibt an, dass die Initialwerte anstelle eigener Berechnungen verwendet werden sollen.</param>
        ''' <param name="p_AuslegungCancel">Instanz, die das abbrechen der Auslegung ermöglicht.</param>
        ''' <param name="p_IstStrangWechsleichterBeachten">Ist die Auslegung auf Stringwechselrichter?</param>
        ''' <param name="p_AuselgungsVariante"></param>
        ''' <param name="p_listeVonStrangkoppelleitung">Mögliche Strangkoppelleitung</param>
        ''' <param name="p_MaxAnzahlKnotenpunkteStrangkoppelleitung">Max Verschaltung Strangkoppelleitung</param>
        ''' <param name="p_minTemperatur_gradFuerLeerlauf"></param>
        ''' <param name="p_Einstrahlung_W_pro_qm">Minimal mögliche Einstrahlung für die keine Isc-Werte in der Anlage größer dem Maximalwert sein dürfen.</param>
        ''' <param name="p_listeVonDCOptmierer">Optimierer, welche weiterverwendet werden </param>
        ''' <param name="p_getDCOptimierer">Instanz der Optimiererfunktion</param>
        ''' <param name="p_Einstrahlung_kWhproQm"></param>
        ''' <param name="p_UmgebungsTemperatur_Celsius"></param>
        ''' <param name="p_generatroInstallation"></param>
        ''' <param name="p_schreibeDebugstringTechnischMoeglicheVerschaltungen">Gibt an ob die Debuginformationen für die möglichen technischen Verschaltungen und Verschaltungsgrenzen geschrieben werden sollen.</param>
        ''' <param name="p_DebugstringTechnischMoeglicheVerschaltungen">Debuginformationen für die möglichen technischen Verschaltungen und Verschaltungsgrenzen.</param>
        ''' <returns>Liste der technisch möglichen Verschaltungen der Wechselrichter</returns>
        Friend Function getTechnischMoeglicheVerschaltungen(ByVal p_ListeDachinfo As List(Of UebergabeParameter.DachInfo), _
                                                            ByVal p_Wechselrichter As List(Of IWechselrichter), _
                                                            ByVal p_Einstrahlung_W_pro_qm As Double, _
                                                            ByVal p_minTemperatur_gradFuerMpp As Double, _
                                                            ByVal p_maxTemperatur_grad As Double, _
                                                            ByVal p_minLeistungsverhaeltnis_prozent As Double, _
                                                            ByVal p_maxLeistungsverhaeltnis_prozent As Double, _
                                                            ByVal p_InitialwerteVerwenden As Boolean, _
                                                            ByVal p_AuslegungCancel As Object, _
                                                            ByVal p_IstStrangWechsleichterBeachten As Boolean, _
                                                            ByVal p_AuselgungsVariante As Dictionary(Of String, Auslegung.Enum.AuslegungsVariante), _
                                                            ByVal p_listeVonStrangkoppelleitung As List(Of IStrangkoppelleitung), _
                                                            ByVal p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, _
                                                            ByVal p_VerschiebungsFaktor As Double, _
                                                            ByVal p_minTemperatur_gradFuerLeerlauf As Double, _
                                                            ByVal p_listeVonDCOptmierer As List(Of IDCOptimierer), _
                                                            ByVal p_getDCOptimierer As Object, _
                                                            ByVal p_Einstrahlung_kWhproQm As Dictionary(Of String, List(Of Double)), _
                                                            ByVal p_UmgebungsTemperatur_Celsius As Dictionary(Of String, List(Of Double)), _
                                                            ByVal p_generatroInstallation As Dictionary(Of String, GeneratroInstallation), _
                                                            Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, _
                                                            Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False) As List(Of Verschaltung)


            ' The result list is only created once a candidate is about to be power-checked. The
            ' function therefore returns Nothing on cancel and also when no candidate ever got
            ' that far. It returns an empty list when candidates were built but all failed their
            ' checks, so callers must handle both Nothing and an empty list.
            Dim verschaltungsliste As List(Of Verschaltung) = Nothing
            ' Inverters are processed in list order, and their wirings accumulate in one shared
            ' list. p_AuslegungCancel is cast to UebergabeParameter.AuslegungCancel at every
            ' check, so it must be an instance of that type. A cancel seen at any point discards
            ' the results already gathered for earlier inverters as well.
            For Each wechselrichter As IWechselrichter In p_Wechselrichter

                ' Abbrechen der Berechnung.
                If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                    Return Nothing
                End If

                ' The variant is looked up by the inverter's Artikelnummer, and Standard is used
                ' when the dictionary is Nothing or lacks that key. The chosen variant goes into
                ' every roof's TechnischeGrenzen for this inverter, and the variant filters
                ' further on read it back from those limits.
                Dim aktuelleAuslegungsvariante As Auslegung.Enum.AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.Standard
                If p_AuselgungsVariante IsNot Nothing AndAlso p_AuselgungsVariante.ContainsKey(wechselrichter.Artikelnummer) Then
                    aktuelleAuslegungsvariante = p_AuselgungsVariante(wechselrichter.Artikelnummer)
                End If

                'Anzahl der Knotenpunkte durchlaufen 
                Dim anzahlVonKnotenpunkte As Integer = -1 'wenn -1 dann keine Strangkoppelleitung vorhanden
                ' A value of -1 tells TechnischeGrenzen that there is no Strangkoppelleitung. Any
                ' non-Nothing list, even an empty one, switches to the configured maximum node
                ' count instead.
                If p_listeVonStrangkoppelleitung IsNot Nothing Then
                    anzahlVonKnotenpunkte = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
                End If

                ' There is one entry per roof, in the order of p_ListeDachinfo. The same index
                ' (iDach, Dachnummer) is used on both lists, so they must stay aligned.
                Dim verschaltungsgrenzen As New List(Of TechnischeGrenzen)

                ' Debuginformation.
                If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                    ' Debug output needs both the flag and a StringBuilder. With the flag set and
                    ' the builder Nothing, nothing is written and no error is raised; the same
                    ' double check guards every debug write in this module.
                    If p_DebugstringTechnischMoeglicheVerschaltungen Is Nothing = False Then
                        [Module].Debug.SchreibeWechselrichterInString(wechselrichter, p_DebugstringTechnischMoeglicheVerschaltungen)
                    End If
                End If

                ' Each roof's limits combine that roof's PV module with this inverter, while every
                ' other input is shared. The optimizer argument is cast to
                ' Auslegung.Module.Suche.DCOptimierer, so any other non-Nothing object raises an
                ' InvalidCastException here.
                For Each Dach As UebergabeParameter.DachInfo In p_ListeDachinfo

                    ' Ermitteln der technischen Grenzen.
                    Dim verschaltungsgrenze As New TechnischeGrenzen(Dach.IPVModul, wechselrichter, p_Einstrahlung_W_pro_qm, p_minTemperatur_gradFuerMpp, p_maxTemperatur_grad, p_minLeistungsverhaeltnis_prozent, p_maxLeistungsverhaeltnis_prozent, p_InitialwerteVerwenden, p_IstStrangWechsleichterBeachten, aktuelleAuslegungsvariante, anzahlVonKnotenpunkte, p_VerschiebungsFaktor, p_minTemperatur_gradFuerLeerlauf, p_listeVonDCOptmierer, CType(p_getDCOptimierer, Auslegung.Module.Suche.DCOptimierer), Nothing, False)
                    verschaltungsgrenzen.Add(verschaltungsgrenze)

                    ' Debuginformation.
                    If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                        If p_DebugstringTechnischMoeglicheVerschaltungen Is Nothing = False Then
                            [Module].Debug.VerschaltungsgrenzeInString(verschaltungsgrenze, p_DebugstringTechnischMoeglicheVerschaltungen, -1)
                        End If
                    End If
                Next

                ' Only an inverter with exactly one MPP tracker takes the direct search below. In
                ' it, each roof is wired on its own onto that tracker, so a wiring from this
                ' branch never mixes modules from two roofs.
                If wechselrichter.ListMPPTracker.Count = 1 AndAlso verschaltungsgrenzen IsNot Nothing AndAlso verschaltungsgrenzen.Count > 0 Then
                    For iDach = 0 To verschaltungsgrenzen.Count - 1

                        ' Index 0 of the per-string limits refers to the single tracker. A roof
                        ' whose minimum string length exceeds its maximum yields no candidates.
                        ' Example: minimum 8 and maximum 6 skip the roof, while minimum 6 and
                        ' maximum 8 try lengths 8, 7 and 6 in that order.
                        If verschaltungsgrenzen(iDach).minAnzModuleProString(0) <= verschaltungsgrenzen(iDach).maxAnzModuleProString(0) Then

                            Dim _VerarbeiteInitialwerte As Boolean
                            ' Time-series mode applies only when all three dictionaries are set.
                            ' In that mode the module total window is skipped, and the
                            ' power check uses the simulated peak.
                            If p_Einstrahlung_kWhproQm IsNot Nothing AndAlso p_UmgebungsTemperatur_Celsius IsNot Nothing AndAlso p_generatroInstallation IsNot Nothing Then
                                _VerarbeiteInitialwerte = True
                            Else
                                _VerarbeiteInitialwerte = False
                            End If

                            ' String lengths run from the maximum down to the minimum, so within
                            ' one roof the result list holds longer strings before shorter ones.
                            For iAnzahlModuleString = verschaltungsgrenzen(iDach).maxAnzModuleProString(0) To verschaltungsgrenzen(iDach).minAnzModuleProString(0) Step -1

                                If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                                    Return Nothing
                                End If

                                ' For each string length the string count also runs downward.
                                ' Candidates appear in the list ordered first by length and then
                                ' by count, for example 8×3, 8×2, 7×3, 7×2.
                                For iAnzahlString = verschaltungsgrenzen(iDach).maxAnzStrings To verschaltungsgrenzen(iDach).minAnzStrings Step -1

                                    ' For this variant only even, non-zero string counts are
                                    ' tried. With a maximum of 5 and a minimum of 0, the counts 4
                                    ' and 2 remain while 5, 3, 1 and 0 are skipped. The variant is
                                    ' taken from the first roof's limits.
                                    If verschaltungsgrenzen(0).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.DiehlAkoR3 AndAlso (iAnzahlString = 0 OrElse iAnzahlString Mod 2 <> 0) Then
                                        Continue For
                                    End If

                                    If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                                        Return Nothing
                                    End If

                                    ' Without time series, strings × modules per string must fall
                                    ' inside the inverter's module window. Example: a window of 20
                                    ' to 40 accepts 3 strings of 10 modules (30), but skips 5
                                    ' strings of 10 (50). In time-series mode the window is not
                                    ' applied, and only the later checks decide.
                                    If _VerarbeiteInitialwerte = True OrElse (iAnzahlString * iAnzahlModuleString >= verschaltungsgrenzen(iDach).minAnzModuleAmWechselrichter _
                                       AndAlso iAnzahlString * iAnzahlModuleString <= verschaltungsgrenzen(iDach).maxAnzModuleAmWechselrichter) Then

                                        ' Every combination that passes the window becomes a new
                                        ' wiring carrying the roof's PV module, this inverter and
                                        ' the displacement factor as its set cos φ.
                                        Dim neueVerschaltung As New Verschaltung
                                        neueVerschaltung.PVModul = p_ListeDachinfo(iDach).IPVModul
                                        neueVerschaltung.Wechselrichter = wechselrichter
                                        neueVerschaltung.CosPhi_Eingestellt = p_VerschiebungsFaktor

                                        ' Whether a new Verschaltung already holds a terminal list
                                        ' depends on its constructor. This check guarantees a list
                                        ' exists before setAnschlussklemme is called on it.
                                        If neueVerschaltung.ArrAnschlussklemmen Is Nothing = True Then
                                            neueVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList
                                        End If

                                        ' All strings go onto tracker 0, using the terminal count
                                        ' that WechselrichterController reports for the inverter.
                                        ' The terminal is tagged with the roof's ID, tilt,
                                        ' orientation and module, and later module counts are
                                        ' taken from it.
                                        neueVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                            Controller.WechselrichterController.getAnzahlAnschlussklemmen(wechselrichter), _
                                            0, iAnzahlModuleString, iAnzahlString, 0, p_ListeDachinfo(iDach).DachID, p_ListeDachinfo(iDach).Neigung, _
                                            p_ListeDachinfo(iDach).Ausrichtung, p_ListeDachinfo(iDach).IPVModul)

                                        ' The list is created before the power check. From here on
                                        ' the function returns a list rather than Nothing, even if
                                        ' no candidate is ever added.
                                        If verschaltungsliste Is Nothing = True Then
                                            verschaltungsliste = New List(Of Verschaltung)
                                        End If

                                        ' Example: with bezugsleistung 5000 W and ratios of 80 and
                                        ' 120 percent, total power from 4000 W to 6000 W inclusive
                                        ' is accepted. So 20 modules of 300 W (6000 W) pass and 21
                                        ' fail. The module count may also not exceed the roof's
                                        ' AnzahlModule.
                                        If _VerarbeiteInitialwerte = False Then
                                            ' Wenn das Leistungsverhältnis für die Verschaltung oberhalb der möglichen Grenze liegt wird diese kurz vor knapp außgeschlossen, ohne die Berechnung weiterzuführen .
                                            If neueVerschaltung.getGesamtPVLeistung_W(True) <= p_maxLeistungsverhaeltnis_prozent / 100 * verschaltungsgrenzen(iDach).bezugsleistung _
                                                AndAlso neueVerschaltung.getGesamtPVLeistung_W(True) >= p_minLeistungsverhaeltnis_prozent / 100 * verschaltungsgrenzen(iDach).bezugsleistung _
                                                AndAlso neueVerschaltung.ArrAnschlussklemmen IsNot Nothing AndAlso neueVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_ListeDachinfo(iDach).AnzahlModule Then

                                                ' Debuginformation.
                                                If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                                                    If p_DebugstringTechnischMoeglicheVerschaltungen Is Nothing = False Then
                                                        ' Only accepted wirings are written to the debug
                                                        ' text, so the log lists exactly what ends up in the
                                                        ' result.
                                                        [Module].Debug.SchreibeVerschaltungMehrereDaecherInString(neueVerschaltung, p_ListeDachinfo, 1, p_DebugstringTechnischMoeglicheVerschaltungen, p_VerschiebungsFaktor, -1)
                                                    End If
                                                End If

                                                verschaltungsliste.Add(neueVerschaltung)
                                            End If

                                        Else

                                            ' getLVUebergabe turns the three dictionaries and this
                                            ' wiring into the seven lists that
                                            ' getMaxLeistungAnGenerator takes. The peak it returns
                                            ' is stored on the wiring before filtering, so an
                                            ' accepted wiring keeps its peak for later use.
                                            Dim allgemein As New AllgemeineMethoden
                                            Dim lvUebergabeParameter As Tuple(Of List(Of List(Of Double)), List(Of List(Of Double)), List(Of Double), List(Of Double), List(Of Double), List(Of GeneratroInstallation), List(Of Double))
                                            lvUebergabeParameter = allgemein.getLVUebergabe(p_Einstrahlung_kWhproQm, p_UmgebungsTemperatur_Celsius, p_generatroInstallation, neueVerschaltung)

                                            Dim maxLeistung As Double
                                            maxLeistung = Leistungsverhaeltnis.getMaxLeistungAnGenerator(lvUebergabeParameter.Item1, lvUebergabeParameter.Item2, lvUebergabeParameter.Item3, lvUebergabeParameter.Item4, lvUebergabeParameter.Item5, lvUebergabeParameter.Item6, lvUebergabeParameter.Item7)
                                            neueVerschaltung.LeistungsPeak_WproQm = maxLeistung

                                            ' The bounds are the same as in the branch without
                                            ' time series, but they are applied to the simulated
                                            ' peak; the module limit per roof is identical.
                                            If maxLeistung <= p_maxLeistungsverhaeltnis_prozent / 100 * verschaltungsgrenzen(iDach).bezugsleistung _
                                                AndAlso maxLeistung >= p_minLeistungsverhaeltnis_prozent / 100 * verschaltungsgrenzen(iDach).bezugsleistung _
                                                AndAlso neueVerschaltung.ArrAnschlussklemmen IsNot Nothing AndAlso neueVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_ListeDachinfo(iDach).AnzahlModule Then

                                                ' Debuginformation.
                                                If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                                                    If p_DebugstringTechnischMoeglicheVerschaltungen Is Nothing = False Then
                                                        [Module].Debug.SchreibeVerschaltungMehrereDaecherInString(neueVerschaltung, p_ListeDachinfo, 1, p_DebugstringTechnischMoeglicheVerschaltungen, p_VerschiebungsFaktor, -1)
                                                    End If
                                                End If

                                                verschaltungsliste.Add(neueVerschaltung)
                                            End If

                                        End If

                                    End If

                                    ' Cancel is polled after every string count, so a cancel takes
                                    ' effect after at most one candidate's work, including a
                                    ' simulation.
                                    If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                                        Return Nothing
                                    End If

                                Next
                                ' This check also covers a string-count loop that ran zero times,
                                ' where the inner check was never reached.
                                If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                                    Return Nothing
                                End If
                            Next

                        End If
                    Next
                Else
                    ' The result list is passed ByRef, so VerschalteMultiMPP can create it while
                    ' it is still Nothing and append complete wirings. On cancel that method only
                    ' returns without a value, which is why the flag is checked again right after
                    ' the call.
                    VerschalteMultiMPP(verschaltungsliste, verschaltungsgrenzen, p_ListeDachinfo, p_Einstrahlung_kWhproQm, p_UmgebungsTemperatur_Celsius, p_generatroInstallation, p_AuslegungCancel, p_VerschiebungsFaktor, p_AuselgungsVariante, p_Einstrahlung_W_pro_qm, p_minTemperatur_gradFuerMpp, p_maxTemperatur_grad, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungen)
                    If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                        Return Nothing
                    End If
                End If

            Next
            ' Holds the wirings of every inverter in processing order; no sorting or removal of
            ' duplicates across inverters happens here.
            Return verschaltungsliste

        End Function

        ''' <summary>
        ''' Verschaltet Module die auf mehreren MPP-Tracker laufen
        ''' </summary>
        ''' <param name="p_Verschaltungsliste">bestehende Verschaltungsliste aus Verschaltungen aus 1 MPP-Tracker Verschaltungen</param>
        ''' <param name="p_ListeDachinfo">Liste der Dächer für die Auslegung</param>
        ''' <param name="p_Verschaltungsgrenzen">Liste mit den Verschaltungsgrenzen je Dach (eine Verschaltung je MPP-Tracker)</param>
        ''' <param name="p_AuselgungsVariante">MPP-Tracker mehrere Dächer, Verteilungsmatix durchgehen</param>
        ''' <param name="p_Einstrahlung_W_pro_qm">Minimal mögliche Einstrahlung für die keine Isc-Werte in der Anlage größer dem Maximalwert sein dürfen.</param>
        ''' <param name="p_minTemperatur_grad">Minimale Temperatur.</param>
        ''' <param name="p_maxTemperatur_grad">Maximale Temperatur.</param>
        ''' <param name="p_schreibeDebugstringTechnischMoeglicheVerschaltungen">Gibt an ob die Debuginformationen für die möglichen technischen Verschaltungen und Verschaltungsgrenzen geschrieben werden sollen.</param>
        ''' <param name="p_DebugstringTechnischMoeglicheVerschaltungen">Debuginformationen für die möglichen technischen Verschaltungen und Verschaltungsgrenzen.</param>
        Private Sub VerschalteMultiMPP(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                       ByVal p_Verschaltungsgrenzen As List(Of TechnischeGrenzen), _
                                       ByVal p_ListeDachinfo As List(Of UebergabeParameter.DachInfo), _
                                       ByVal p_Einstrahlung_kWhproQm As Dictionary(Of String, List(Of Double)), _
                                       ByVal p_UmgebungsTemperatur_Celsius As Dictionary(Of String, List(Of Double)), _
                                       ByVal p_generatroInstallation As Dictionary(Of String, GeneratroInstallation), _
                                       ByVal p_AuslegungCancel As Object, _
                                       ByVal p_VerschiebungsFaktor As Double, _
                                       ByVal p_AuselgungsVariante As Dictionary(Of String, Auslegung.Enum.AuslegungsVariante), _
                                       ByVal p_Einstrahlung_W_pro_qm As Double, _
                                       ByVal p_minTemperatur_grad As Double, _
                                       ByVal p_maxTemperatur_grad As Double, _
                                       Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder = Nothing, _
                                       Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False)

            ' Verteilungsmatrix der Dächer ermitteln
            Dim Verteilungsmatrix As List(Of String) = DachMpptVerteilung.getDachMPPTVerteilung(p_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker.Count, p_ListeDachinfo.Count)

            ' Each entry of Verteilungsmatrix is a ';'-separated list with one roof index per
            ' tracker; for example "0;1" puts roof 0 on tracker 0 and roof 1 on tracker 1. That
            ' index is used on both p_Verschaltungsgrenzen and p_ListeDachinfo. listeVerschaltung
            ' holds the candidates being collected for the current tracker.
            Dim listeVerschaltung As New List(Of Verschaltung)
            ' Collects the wirings that cover every tracker. They are filtered only once, after
            ' all distributions are done.
            Dim verschaltungsliste_mitMindestAnzahlStrings As List(Of Verschaltung) = Nothing
            ' Holds the ToStringMehereDaecher keys already seen and is reset per distribution. A
            ' wiring reached twice within one distribution is checked once, while the same wiring
            ' from another distribution is checked again.
            Dim listeVerteilung As New List(Of String)
            Dim idcMaX_gesamt As Double = 0

            ' Summe des maximalen DC-Stroms aller MPP-Tracker des Wechselrichters
            For Each MPPTracker As IMPPTracker In p_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker
                ' The sum over all trackers is the denominator of each tracker's share. Example:
                ' trackers with 12 A and 8 A give 20 A, so the shares are 0.6 and 0.4.
                idcMaX_gesamt += Convert.ToDouble(MPPTracker.IdcMax_A)
            Next

            ' These locals are reassigned for each tracker from the roof that the distribution
            ' assigns to it, and no value is carried from one tracker to the next.
            Dim minAnzModuleProString As Integer = 0
            Dim maxAnzModuleProString As Integer = 0
            Dim leistungsVerhaeltnisMaximal As Double = 0
            Dim leistungsVerhaeltnisMinimal As Double = 0
            Dim bezugsLeistung As Double = 0
            Dim AnzahlModule As Integer = 0
            Dim VerschiebungsFaktor As Double = 0
            Dim DachID As Integer = 0
            Dim Neigung As Double = 0
            Dim Ausrichtung As Double = 0
            Dim minAnzStrings As Integer = 0
            Dim maxLeistung_W As Double = 0
            Dim minLeistung_W As Double = 0
            Dim AnzahlMPPTracker As Integer = 0
            Dim VerschaltungsString As String = String.Empty
            Dim maxAnzahlStringsProMPPTracker As Integer = 0
            Dim minAnzahlStringsProMPPTracker As Integer = 0
            Dim summeAllerLeistungenAufEinemMPPTracker As Double = 0
            ' This count is compared with Anfang to recognise the last tracker, where the total
            ' power has to fit and the complete wirings are collected.
            Dim anzMPPTrackerDesWechselrichters As Integer = p_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker.Count
            ' Caches partial wirings by distribution prefix. Key "0" holds the tracker-0 wirings
            ' of roof 0, and "0;1" those extended onto tracker 1 with roof 1. Distributions that
            ' share a prefix, such as "0;1;0" and "0;1;1", reuse the stored list instead of
            ' rebuilding it. Full-length keys are never stored.
            Dim dicVerteilung As New Dictionary(Of String, List(Of Verschaltung))
            Dim leistungAufEinemMPPTracker As Double
            Dim PVModulAufEinemMPPTracker As IPVModul

            Dim _VerarbeiteInitialwerte As Boolean
            ' Same rule as in the caller: time-series mode applies only when all three
            ' dictionaries are present.
            If p_Einstrahlung_kWhproQm IsNot Nothing AndAlso p_UmgebungsTemperatur_Celsius IsNot Nothing AndAlso p_generatroInstallation IsNot Nothing Then
                _VerarbeiteInitialwerte = True
            Else
                _VerarbeiteInitialwerte = False
            End If

            ' Distributions are handled in the order getDachMPPTVerteilung returns them. Because
            ' of the prefix cache, later distributions can be much cheaper than earlier ones.
            For Each verteilung As String In Verteilungsmatrix

                listeVerteilung = New List(Of String)

                ' SeperateString(i) is the roof index for tracker i, and CInt raises an exception
                ' if an entry is not numeric.
                Dim SeperateString() As String = verteilung.Split(";"c)

                If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel = True Then
                    Return
                End If

                ' The tracker index is used both to select the per-tracker limits of the chosen
                ' roof and as the tracker number written into the terminal.
                For MPPTracker As Integer = 0 To SeperateString.GetLength(0) - 1

                    ' Leistungsanteil für den aktuellen MPPT bezogen auf den gesamten MPPT-Strom
                    ' idcMax des MPP-Trackers / idcMaX_Gesamtsumme
                    Dim LeistungsAnteilAktuellerMPPTracker As Double = Convert.ToDouble(p_Verschaltungsgrenzen(0).Wechselrichter.ListMPPTracker(MPPTracker).IdcMax_A) / idcMaX_gesamt
                    ' Dach, dessen Module an diesem MPP-Tracker angeschlossen werden
                    Dim Dachnummer As Integer = CInt(SeperateString(MPPTracker))

                    ' Einstellung der min/max Anzahl der Module 
                    minAnzModuleProString = p_Verschaltungsgrenzen(Dachnummer).minAnzModuleProString(MPPTracker)
                    ' The limits are indexed by tracker, so two trackers fed from the same roof
                    ' can still allow different string lengths.
                    maxAnzModuleProString = p_Verschaltungsgrenzen(Dachnummer).maxAnzModuleProString(MPPTracker)

                    Dim aktuellerWechselrichter As IWechselrichter = p_Verschaltungsgrenzen(Dachnummer).Wechselrichter

                    ' The percentages become fractions, and maxLeistung_W and minLeistung_W form
                    ' the absolute window. Example: 80 and 120 percent of 5000 W give 4000 W to
                    ' 6000 W.
                    leistungsVerhaeltnisMaximal = p_Verschaltungsgrenzen(Dachnummer).maxLeistungsverhaeltnis_prozent / 100
                    leistungsVerhaeltnisMinimal = p_Verschaltungsgrenzen(Dachnummer).minLeistungsverhaeltnis_prozent / 100
                    bezugsLeistung = p_Verschaltungsgrenzen(Dachnummer).bezugsleistung
                    AnzahlModule = p_ListeDachinfo(Dachnummer).AnzahlModule
                    VerschiebungsFaktor = p_Verschaltungsgrenzen(Dachnummer).VerschiebungsFaktor
                    DachID = p_ListeDachinfo(Dachnummer).DachID
                    Neigung = p_ListeDachinfo(Dachnummer).Neigung
                    Ausrichtung = p_ListeDachinfo(Dachnummer).Ausrichtung
                    minAnzStrings = p_Verschaltungsgrenzen(Dachnummer).minAnzStrings
                    maxLeistung_W = leistungsVerhaeltnisMaximal * bezugsLeistung
                    minLeistung_W = leistungsVerhaeltnisMinimal * bezugsLeistung
                    AnzahlMPPTracker = aktuellerWechselrichter.ListMPPTracker.Count
                    PVModulAufEinemMPPTracker = p_Verschaltungsgrenzen(Dachnummer).PVModul

                    ' Einstellung der max. und min. Anzahl der Strings 
                    maxAnzahlStringsProMPPTracker = p_Verschaltungsgrenzen(Dachnummer).maxAnzStringsProMPPTracker(MPPTracker)
                    minAnzahlStringsProMPPTracker = p_Verschaltungsgrenzen(Dachnummer).minAnzStringsProMPPTracker(MPPTracker)

                    'Falls es sich um den ersten MPP-Tracker handelt 
                    If MPPTracker = 0 Then

                        ' Verschaltungen für dieses Dach am ersten MPP-Tracker wurden bereits gebildet
                        If dicVerteilung.ContainsKey(Dachnummer.ToString) Then
                            ' The roof number alone is the key, and it equals the one-element
                            ' prefix that the next tracker builds as RefVerArt. So a roof's
                            ' tracker-0 wirings are computed once and then shared by every
                            ' distribution that starts with that roof.
                            Continue For
                        End If

                        ' Both loops run downward, as in the single-tracker search, so candidates
                        ' with more power are built first.
                        For iAnzahlModuleString = maxAnzModuleProString To minAnzModuleProString Step -1

                            For iAnzahlString = maxAnzahlStringsProMPPTracker To minAnzahlStringsProMPPTracker Step -1

                                ' Only even, non-zero string counts are allowed on the first
                                ' tracker for this variant, read from the roof's own limits.
                                If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.DiehlAkoR3_M2DXB AndAlso (iAnzahlString = 0 OrElse iAnzahlString Mod 2 <> 0) Then
                                    Continue For
                                End If

                                ' This is a rough pre-filter for all variants except those listed,
                                ' and only without time series. It uses the tracker's current
                                ' share of the power window, widened by 30 percent. Example: 4000
                                ' W to 6000 W with share 0.5 stops below 1400 W and skips anything
                                ' above 3900 W.
                                If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.DiehlAkoR3_M2DXB AndAlso _
                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.Tripower AndAlso _
                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalStandard AndAlso _
                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalEPC AndAlso _
                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalEPCmitMischen AndAlso _
                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalBA AndAlso _
                                    _VerarbeiteInitialwerte = False Then

                                    ' Exit For leaves only the string-count loop. Since counts
                                    ' descend, every smaller count would also fall below the
                                    ' bound, so the search moves on to the next string length.
                                    If PVModulAufEinemMPPTracker.Pmpp_W * iAnzahlModuleString * iAnzahlString < minLeistung_W * LeistungsAnteilAktuellerMPPTracker * 0.7 Then
                                        ' Verschaltung abbrechen
                                        Exit For
                                    End If

                                    ' Continue For moves on to the next smaller string count,
                                    ' which may fall back within the upper bound.
                                    If PVModulAufEinemMPPTracker.Pmpp_W * iAnzahlModuleString * iAnzahlString > maxLeistung_W * LeistungsAnteilAktuellerMPPTracker * 1.3 Then
                                        Continue For
                                    End If
                                End If

                                ' For this variant, a tracker's power must not exceed the DC limit
                                ' that getPdcMax_W reports for that tracker. Nor may it exceed
                                ' bezugsLeistung times the maximum ratio.
                                If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.SputnikMTSerie Then
                                    If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > Controller.WechselrichterController.getPdcMax_W(MPPTracker, aktuellerWechselrichter) Then
                                        Continue For
                                    End If
                                    If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > bezugsLeistung * leistungsVerhaeltnisMaximal Then
                                        Continue For
                                    End If
                                End If

                                ' These two variants split the window evenly by tracker count
                                ' instead of by current share, without widening. Example: 4000 W
                                ' to 6000 W on two trackers allow 2000 W to 3000 W per tracker.
                                If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.DiehlAkoStandard OrElse _
                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.SunGrowStandard Then
                                    If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W < minLeistung_W / aktuellerWechselrichter.ListMPPTracker.Count Then
                                        Continue For
                                    End If
                                    If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > maxLeistung_W / aktuellerWechselrichter.ListMPPTracker.Count Then
                                        Continue For
                                    End If
                                End If

                                ' For this variant the upper bound is scaled by
                                ' ReduzierungsFaktorMaxLVProMPPT. Example: 6000 W with a factor of
                                ' 0.6 allows at most 3600 W on this tracker.
                                If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.PowerOneStandard AndAlso _
                                    iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > bezugsLeistung * leistungsVerhaeltnisMaximal * p_Verschaltungsgrenzen(Dachnummer).ReduzierungsFaktorMaxLVProMPPT Then
                                    Continue For
                                End If

                                ' A new wiring is started with an empty terminal list. The
                                ' inverter and cos φ come from the roof's limits.
                                Dim VerschaltungErsterMPPT As New Verschaltung
                                VerschaltungErsterMPPT.Wechselrichter = aktuellerWechselrichter
                                VerschaltungErsterMPPT.CosPhi_Eingestellt = VerschiebungsFaktor
                                VerschaltungErsterMPPT.ArrAnschlussklemmen = New Anschlussklemme.DataList

                                ' Zero strings are recorded with zero modules per string, so an
                                ' empty tracker adds no modules. On the first tracker such a
                                ' wiring is dropped by the module-count check further down.
                                If iAnzahlString = 0 Then
                                    VerschaltungErsterMPPT.ArrAnschlussklemmen.setAnschlussklemme(AnzahlMPPTracker, MPPTracker, 0, iAnzahlString, MPPTracker, DachID, Neigung, Ausrichtung, PVModulAufEinemMPPTracker)
                                Else
                                    VerschaltungErsterMPPT.ArrAnschlussklemmen.setAnschlussklemme(AnzahlMPPTracker, MPPTracker, iAnzahlModuleString, iAnzahlString, MPPTracker, DachID, Neigung, Ausrichtung, PVModulAufEinemMPPTracker)
                                End If

                                ' The text form serves as the identity of the wiring for removing
                                ' duplicates within this distribution.
                                VerschaltungsString = VerschaltungErsterMPPT.ToStringMehereDaecher

                                If listeVerteilung.Contains(VerschaltungsString) = False Then
                                    listeVerteilung.Add(VerschaltungsString)
                                    ' A tracker-0 wiring is kept when its power does not exceed
                                    ' the full maxLeistung_W, the module count for its DachID fits
                                    ' the roof, and it has at least one module.
                                    If VerschaltungErsterMPPT.getGesamtPVLeistung_W(True) <= maxLeistung_W AndAlso VerschaltungErsterMPPT.ArrAnschlussklemmen IsNot Nothing Then
                                        If VerschaltungErsterMPPT.ArrAnschlussklemmen.getAnzahlModuleProDach(DachID) <= AnzahlModule Then
                                            If VerschaltungErsterMPPT.ArrAnschlussklemmen.getAnzahlModule(False) > 0 Then
                                                listeVerschaltung.Add(VerschaltungErsterMPPT)
                                            End If
                                        End If
                                    End If
                                End If

                            Next
                        Next

                        ' The list is stored even when it is empty, so the roof is not computed
                        ' again. The extension for the next tracker then finds no entries and this distribution
                        ' yields nothing.
                        dicVerteilung.Add(Dachnummer.ToString, listeVerschaltung)

                    Else

                        ' This is the prefix up to the previous tracker. For "0;1;0" at tracker 2
                        ' it is "0;1". For tracker 1 it is "0", which matches the roof key written
                        ' for the first tracker.
                        Dim RefVerArt As String = String.Empty

                        ' The separator is only placed between elements, so the prefix matches the
                        ' keys exactly as they were stored.
                        For iSubStringForward = 0 To MPPTracker - 1
                            RefVerArt = RefVerArt & SeperateString(iSubStringForward) 'Anfangsstring der aktuellen Verteilung bis zum vorherigen MPP-Tracker

                            If iSubStringForward <> MPPTracker - 1 Then
                                RefVerArt = RefVerArt & ";"
                            End If

                        Next

                        Dim TeilverschaltungsString As String = String.Empty
                        Dim Anfang As Integer = 0

                        For iSubStringForward = 0 To MPPTracker             ' Bis zur aktuellen
                            TeilverschaltungsString = TeilverschaltungsString & SeperateString(iSubStringForward) 'Anfangsstring der aktuellen Verteilung bis zum aktuellen MPP-Tracker

                            If iSubStringForward <> MPPTracker Then
                                TeilverschaltungsString = TeilverschaltungsString & ";"
                            End If
                            ' Anfang ends up as MPPTracker + 1, the number of elements in
                            ' TeilverschaltungsString. It equals the inverter's tracker count only
                            ' at the last tracker.
                            Anfang += 1
                        Next

                        ' Extension happens only when this prefix is not built yet and the
                        ' previous one exists. If the previous prefix was never stored because its
                        ' extension produced nothing, this tracker and all later ones add nothing
                        ' to the distribution.
                        If dicVerteilung.ContainsKey(TeilverschaltungsString) = False AndAlso dicVerteilung.ContainsKey(RefVerArt) Then
                            If dicVerteilung(RefVerArt) IsNot Nothing AndAlso dicVerteilung(RefVerArt).Count > 0 Then
                                Dim tempListeVerschaltung As New List(Of Verschaltung) ' Wird nacher zur hinzufügen weiterer Straenge verwendet.
                                ' Each stored partial wiring is combined with every string length
                                ' and count on this tracker, so the work grows multiplicatively.
                                ' Example: 10 partials × 3 lengths × 4 counts give 120 candidates
                                ' before filtering.
                                For Each verschaltungMPPT1 As Verschaltung In dicVerteilung(RefVerArt)

                                    For iAnzahlModuleString = maxAnzModuleProString To minAnzModuleProString Step -1

                                        For iAnzahlString = maxAnzahlStringsProMPPTracker To minAnzahlStringsProMPPTracker Step -1

                                            ' This is the nominal power of this tracker alone,
                                            ' before any power from earlier trackers is added.
                                            leistungAufEinemMPPTracker = PVModulAufEinemMPPTracker.Pmpp_W * iAnzahlModuleString * iAnzahlString

                                            If p_Einstrahlung_kWhproQm Is Nothing OrElse _
                                                p_UmgebungsTemperatur_Celsius Is Nothing OrElse _
                                                p_generatroInstallation Is Nothing Then

                                                If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.DiehlAkoR3_M2DXB AndAlso _
                                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.Tripower AndAlso _
                                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalStandard AndAlso _
                                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalEPC AndAlso _
                                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalEPCmitMischen AndAlso _
                                                    p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante <> Auslegung.Enum.AuslegungsVariante.KostalBA Then

                                                    ' The strings > 0 guard lets a tracker stay empty
                                                    ' even though its zero power lies below the bound. A
                                                    ' non-empty tracker below the bound ends the
                                                    ' string-count loop, as on the first tracker.
                                                    If iAnzahlString > 0 AndAlso leistungAufEinemMPPTracker < minLeistung_W * LeistungsAnteilAktuellerMPPTracker * 0.7 Then
                                                        ' Verschaltung abbrechen
                                                        Exit For
                                                    End If

                                                    If leistungAufEinemMPPTracker > maxLeistung_W * LeistungsAnteilAktuellerMPPTracker * 1.3 Then
                                                        ' gerade vorhandener String zu hoch, nächste (kleinere) Anzahl Strings prüfen
                                                        Continue For
                                                    End If
                                                End If

                                                ' Am letzten MPP-Tracker muss die Gesamtleistung innerhalb der Grenzen liegen
                                                If Anfang = anzMPPTrackerDesWechselrichters Then
                                                    ' On the last tracker the complete total has to fit.
                                                    ' Example: a partial of 4500 W with a maximum of
                                                    ' 6000 W allows at most 1500 W here. With a minimum
                                                    ' of 4000 W, a non-empty tracker that leaves the
                                                    ' total below that ends the count loop.
                                                    If verschaltungMPPT1.getGesamtPVLeistung_W(True) + leistungAufEinemMPPTracker > maxLeistung_W Then
                                                        Continue For
                                                    End If
                                                    If iAnzahlString > 0 AndAlso verschaltungMPPT1.getGesamtPVLeistung_W(True) + leistungAufEinemMPPTracker < minLeistung_W Then
                                                        Exit For
                                                    End If
                                                End If
                                            End If

                                            ' When the first tracker already carries two or more
                                            ' strings, leaving this tracker empty is not offered
                                            ' for this variant. Zero is the last value of the
                                            ' descending count loop, so Exit For drops only that
                                            ' option.
                                            If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.Tripower AndAlso _
                                                verschaltungMPPT1.getAnzahlStraengeAnMPPT(0) >= 2 AndAlso iAnzahlString = 0 Then
                                                Exit For
                                            End If

                                            If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.SputnikMTSerie Then
                                                ' The running sum restarts from the partial
                                                ' verschaltung's power for every candidate. The
                                                ' check below is therefore: total including this
                                                ' tracker ≤ bezugsLeistung × maximum ratio.
                                                summeAllerLeistungenAufEinemMPPTracker = verschaltungMPPT1.getGesamtPVLeistung_W(False)
                                                If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > Controller.WechselrichterController.getPdcMax_W(MPPTracker, aktuellerWechselrichter) Then
                                                    Continue For
                                                End If
                                                If summeAllerLeistungenAufEinemMPPTracker + iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > bezugsLeistung * leistungsVerhaeltnisMaximal Then
                                                    Continue For
                                                End If
                                            End If

                                            If p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.DiehlAkoStandard OrElse _
                                                p_Verschaltungsgrenzen(Dachnummer).AuslegungsVariante = Auslegung.Enum.AuslegungsVariante.SunGrowStandard Then
                                                ' As on the first tracker, these two variants use
                                                ' the window divided evenly by the inverter's
                                                ' tracker count.
                                                If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W < minLeistung_W / anzMPPTrackerDesWechselrichters Then
                                                    Continue For
                                                End If
                                                If iAnzahlModuleString * iAnzahlString * PVModulAufEinemMPPTracker.Pmpp_W > maxLeistung_W / anzMPPTrackerDesWechselrichters Then
                                                    Continue For
                                                End If
                                            End If

                                            ' Aktuelle Verschaltung mit weiteren Strings
                                            Dim VerschaltungNEU As Verschaltung
                                            ' The new terminal is added to the object returned by
                                            ' copy, not to verschaltungMPPT1, which remains stored
                                            ' under its prefix for other distributions.
                                            VerschaltungNEU = verschaltungMPPT1.copy

                                            If iAnzahlString = 0 Then
                                                VerschaltungNEU.ArrAnschlussklemmen.setAnschlussklemme(AnzahlMPPTracker, MPPTracker, 0, iAnzahlString, MPPTracker, DachID, Neigung, Ausrichtung, PVModulAufEinemMPPTracker)
                                            Else
                                                VerschaltungNEU.ArrAnschlussklemmen.setAnschlussklemme(AnzahlMPPTracker, MPPTracker, iAnzahlModuleString, iAnzahlString, MPPTracker, DachID, Neigung, Ausrichtung, PVModulAufEinemMPPTracker)
                                            End If

                                            ' The key now covers all trackers up to and including
                                            ' this one.
                                            VerschaltungsString = VerschaltungNEU.ToStringMehereDaecher

                                            ' With time series, only the module count is checked
                                            ' here. The power check is left to the simulated peak
                                            ' check.
                                            If p_Einstrahlung_kWhproQm Is Nothing OrElse _
                                                p_UmgebungsTemperatur_Celsius Is Nothing OrElse _
                                                p_generatroInstallation Is Nothing Then

                                                ' Without time series, the whole wiring's power must
                                                ' not exceed the maximum. getAnzahlModuleProDach is
                                                ' asked for this tracker's DachID on the whole
                                                ' wiring, not just on the new terminal, and its
                                                ' result must fit the roof and be above zero.
                                                If listeVerteilung.Contains(VerschaltungsString) = False Then
                                                    listeVerteilung.Add(VerschaltungsString)
                                                    If VerschaltungNEU.getGesamtPVLeistung_W(True) <= leistungsVerhaeltnisMaximal * bezugsLeistung Then
                                                        If VerschaltungNEU.ArrAnschlussklemmen IsNot Nothing AndAlso _
                                                                VerschaltungNEU.ArrAnschlussklemmen.getAnzahlModuleProDach(DachID) <= AnzahlModule Then
                                                            If VerschaltungNEU.ArrAnschlussklemmen.getAnzahlModuleProDach(DachID) > 0 Then
                                                                tempListeVerschaltung.Add(VerschaltungNEU)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' With time series only the module counts are
                                                ' checked here; the power is left to the
                                                ' simulated-peak check at the end.
                                                If listeVerteilung.Contains(VerschaltungsString) = False Then
                                                    listeVerteilung.Add(VerschaltungsString)
                                                    If VerschaltungNEU.ArrAnschlussklemmen IsNot Nothing AndAlso _
                                                            VerschaltungNEU.ArrAnschlussklemmen.getAnzahlModuleProDach(DachID) <= AnzahlModule Then
                                                        If VerschaltungNEU.ArrAnschlussklemmen.getAnzahlModuleProDach(DachID) > 0 Then
                                                            tempListeVerschaltung.Add(VerschaltungNEU)
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Next

                                    Next
                                Next

                                ' A new list object is used for the prefix, so the list stored in
                                ' the cache is never the working list of another tracker or
                                ' distribution.
                                If dicVerteilung.ContainsKey(TeilverschaltungsString) = False Then

                                    listeVerschaltung = New List(Of Verschaltung)
                                    ' Verschaltungsliste auffüllen 
                                    If tempListeVerschaltung IsNot Nothing AndAlso tempListeVerschaltung.Count > 0 Then

                                        ' Am letzten MPP-Tracker sind alle Strings verschaltet.
                                        If Anfang = anzMPPTrackerDesWechselrichters Then

                                            ' At the last tracker the complete wirings go into the
                                            ' final collection instead of the cache.
                                            If verschaltungsliste_mitMindestAnzahlStrings Is Nothing Then
                                                verschaltungsliste_mitMindestAnzahlStrings = New List(Of Verschaltung)
                                            End If

                                            For Each verschaltung_mitMindestAnzahlStrings As Verschaltung In tempListeVerschaltung
                                                verschaltungsliste_mitMindestAnzahlStrings.Add(verschaltung_mitMindestAnzahlStrings)
                                            Next

                                            ' This Continue For applies to the tracker loop, which
                                            ' ends here because this is the last tracker. Complete
                                            ' wirings therefore never enter dicVerteilung.
                                            Continue For

                                        End If

                                        For Each verschaltung_1MPPT_Verschaltung2Tracker_Welle2 As Verschaltung In tempListeVerschaltung
                                            listeVerschaltung.Add(verschaltung_1MPPT_Verschaltung2Tracker_Welle2)
                                        Next

                                        ' A prefix is only stored when its extension produced
                                        ' something. An empty result leaves no key, so later
                                        ' trackers of any distribution with this prefix find no
                                        ' RefVerArt to extend.
                                        dicVerteilung.Add(TeilverschaltungsString, listeVerschaltung)
                                    End If

                                End If
                            End If
                        End If

                    End If
                Next

                ' Resetting here matters when the tracker-0 list was stored and no extension
                ' replaced listeVerschaltung afterwards. Without the reset, the next
                ' distribution's tracker-0 candidates would be appended to a list already held in
                ' dicVerteilung.
                listeVerschaltung = New List(Of Verschaltung)

            Next

            ' Vollständig verschaltete Verschaltungen prüfen und übernehmen
            If verschaltungsliste_mitMindestAnzahlStrings IsNot Nothing AndAlso verschaltungsliste_mitMindestAnzahlStrings.Count > 0 Then
                ' The caller's list may still be Nothing, so it is created through the ByRef
                ' parameter before anything is added.
                If p_Verschaltungsliste Is Nothing Then
                    p_Verschaltungsliste = New List(Of Verschaltung)
                End If

                ' Every complete wiring is judged against the first roof's limits, whichever roofs
                ' it actually uses.
                For Each verschaltung_mitMindestAnzahlStrings As Verschaltung In verschaltungsliste_mitMindestAnzahlStrings

                    If _VerarbeiteInitialwerte = False Then
                        ' Without time series, the ratio comes from
                        ' getLeistungsverhaeltnis_prozent using the first roof's displacement
                        ' factor and is compared in percent. Example: with bounds of 80 and 120, a
                        ' ratio of 118.5 passes and 121 fails.
                        Dim leistungsverhaeltnisProzent As Double = verschaltung_mitMindestAnzahlStrings.getLeistungsverhaeltnis_prozent(True, True, p_Verschaltungsgrenzen(0).VerschiebungsFaktor)

                        If leistungsverhaeltnisProzent >= p_Verschaltungsgrenzen(0).minLeistungsverhaeltnis_prozent AndAlso leistungsverhaeltnisProzent <= p_Verschaltungsgrenzen(0).maxLeistungsverhaeltnis_prozent Then
                            ' Debuginformation.
                            If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                                If p_DebugstringTechnischMoeglicheVerschaltungen Is Nothing = False Then
                                    [Module].Debug.SchreibeVerschaltungMehrereDaecherInString(verschaltung_mitMindestAnzahlStrings, p_ListeDachinfo, 1, p_DebugstringTechnischMoeglicheVerschaltungen, p_VerschiebungsFaktor, -1)
                                End If
                            End If

                            p_Verschaltungsliste.Add(verschaltung_mitMindestAnzahlStrings)
                        End If
                    Else
                        ' Funktion für die neue Berechnung des Leistungsverhältnis
                        Dim allgemein As New AllgemeineMethoden

                        ' Same conversion as in the single-tracker search; the peak found is
                        ' stored on the wiring whether or not it passes.
                        Dim lvUebergabeParameter As Tuple(Of List(Of List(Of Double)), List(Of List(Of Double)), List(Of Double), List(Of Double), List(Of Double), List(Of GeneratroInstallation), List(Of Double)) = allgemein.getLVUebergabe(p_Einstrahlung_kWhproQm, p_UmgebungsTemperatur_Celsius, p_generatroInstallation, verschaltung_mitMindestAnzahlStrings)

                        Dim maxLeistung As Double = Leistungsverhaeltnis.getMaxLeistungAnGenerator(lvUebergabeParameter.Item1, lvUebergabeParameter.Item2, lvUebergabeParameter.Item3, _
                                                                                                     lvUebergabeParameter.Item4, lvUebergabeParameter.Item5, lvUebergabeParameter.Item6, _
                                                                                                     lvUebergabeParameter.Item7)

                        ' Maximalen Punkt in der Verschaltung abspeichern
                        verschaltung_mitMindestAnzahlStrings.LeistungsPeak_WproQm = maxLeistung

                        ' Abschätzung der technischen Möglichkeit Anfang.
                        Dim eta As Double = Convert.ToDouble(verschaltung_mitMindestAnzahlStrings.Wechselrichter.EtaEuro_Absolute)
                        ' Values above 1 are read as percent, so 97.5 becomes 0.975; a value of 1
                        ' or less is taken as a fraction as it stands.
                        If eta > 1 Then
                            eta = eta / 100
                        End If

                        ' Wenn die Anlage zu klein ist, rechnen wir das System auf die theoretische Mindest-DC-Leistung hoch, damit solch kleine Anlagen nicht immer als techn. nicht möglich angezeigt werden.
                        If eta = 0 Then
                            ' This keeps the division by eta away from zero, and the upper limit
                            ' then stays unscaled.
                            eta = 1
                        End If
                        ' Only the upper bound is divided by eta, which widens it. Example: 120
                        ' percent of 5000 W with eta 0.975 allows a peak of up to about 6153.8 W,
                        ' while the lower bound stays at the minimum ratio times bezugsleistung.
                        If maxLeistung >= p_Verschaltungsgrenzen(0).minLeistungsverhaeltnis_prozent / 100 * p_Verschaltungsgrenzen(0).bezugsleistung _
                                AndAlso maxLeistung <= (p_Verschaltungsgrenzen(0).maxLeistungsverhaeltnis_prozent / 100 * p_Verschaltungsgrenzen(0).bezugsleistung) / eta Then
                            ' Abschätzung der technischen Möglichkeit Ende. Weitere überprüfung erfolgt später.

                            ' Debuginformation.
                            If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True Then
                                If p_DebugstringTechnischMoeglicheVerschaltungen Is Nothing = False Then
                                    [Module].Debug.SchreibeVerschaltungMehrereDaecherInString(verschaltung_mitMindestAnzahlStrings, p_ListeDachinfo, 1, p_DebugstringTechnischMoeglicheVerschaltungen, p_VerschiebungsFaktor, -1)
                                End If
                            End If

                            ' Accepted wirings are appended after those already in the caller's
                            ' list, such as wirings from earlier inverters.
                            p_Verschaltungsliste.Add(verschaltung_mitMindestAnzahlStrings)
                        End If
                    End If
                Next
            End If
        End Sub
#End Region

#Region "Hilfsfunktionen"


        ''' <summary>
        ''' Ermittelt die Verteilungsmatrix, die mögliche Modulverteilung für den vorgegebenen Fall
        ''' </summary>
        ''' <param name="p_MaxAnzahl"></param>
        ''' <param name="p_MinAnzahl"></param>
        ''' <param name="p_AnzahlMppT"></param>
        ''' <param name="p_MinAnzahlStrings"></param>
        ''' <returns></returns>
        Private Function GetModulVerteilungsMatrix(ByVal p_MaxAnzahl As Integer, ByVal p_MinAnzahl As Integer, ByVal p_AnzahlMppT As Integer, ByVal p_MinAnzahlStrings As Integer) As List(Of String)
            ' This builds strings "a;b;c" of module counts per tracker, from p_MaxAnzahl down to
            ' p_MinAnzahl. Lsg.Contains keeps the first occurrence, so the order of discovery is
            ' the order of the result. p_AnzahlMppT must be at least 1, and above one tracker the
            ' loop below reads arrMPPT(1). Example with two trackers, maximum 5 and minimum 3:
            ' the result begins 5;5, 4;4, 3;3, 5;4, 5;3.
            Dim Lsg As New List(Of String)
            ' arrMPPT holds the current module count per tracker and is overwritten by each phase
            ' below. iDiff is the number of steps between maximum and minimum, for example 2 for 5
            ' and 3.
            Dim arrMPPT(p_AnzahlMppT - 1) As Integer
            Dim iDiff As Integer = p_MaxAnzahl - p_MinAnzahl
            Dim lastMPPTIndex As Integer = p_AnzahlMppT - 1
            ' changindex starts at the second-to-last tracker. With two trackers it is 0 and is
            ' set back to 0 whenever it drops.
            Dim changindex As Integer = lastMPPTIndex - 1

            Dim stringAsArr As String = String.Empty

            ' For a single tracker the result is a plain descending list, for example 5, 4, 3 for
            ' maximum 5 and minimum 3. If the maximum is below the minimum, the list is empty.
            If p_AnzahlMppT = 1 Then

                For zahl As Integer = p_MaxAnzahl To p_MinAnzahl Step -1
                    Lsg.Add(zahl.ToString)
                Next

                Return Lsg
            End If

            ' Hochzähler Gleichverteilung
            For iVerteilung As Integer = 0 To p_MaxAnzahl - p_MinAnzahl
                stringAsArr = String.Empty
                Dim zaehlwert As Integer = p_MaxAnzahl - iVerteilung

                ' Array mit aktuellem Zähler belegen
                For iMppT As Integer = 0 To arrMPPT.GetLength(0) - 1
                    arrMPPT(iMppT) = zaehlwert
                Next

                For iMppT As Integer = 0 To arrMPPT.GetLength(0) - 1    ' Case {5,5,5,5}; Lsg: {5,5,5,5}; {4,4,4,4}; {3,3,3,3}

                    stringAsArr = stringAsArr & arrMPPT(iMppT).ToString

                    If iMppT <> arrMPPT.GetLength(0) - 1 Then
                        stringAsArr = stringAsArr & ";"
                    End If
                Next

                ' Contains scans the whole list, so removing duplicates costs time proportional to
                ' the number of entries gathered so far.
                If Lsg.Contains(stringAsArr) = False Then
                    Lsg.Add(stringAsArr)
                End If

            Next

            ' When maximum equals minimum, the only possible entry is the single equal one already
            ' added.
            If p_MaxAnzahl = p_MinAnzahl Then
                Return Lsg
            End If

            ' bisher generiert für lastMPPTindex & changeindex (d.h. MPP_Tracker 1 (und 2)) max Anzahl

            ' changeIndex hochzählen (d.h. Module auf MPPT2)
            stringAsArr = String.Empty
            Dim ShiftWert As Integer = 0
            ' For each ShiftWert, trackers whose count minus the shift is still at least the
            ' minimum are raised to the maximum minus the shift. Each tracker, from last to first,
            ' is then lowered step by step, and every state is recorded. In the existing
            ' two-tracker example, shift 0 adds 5;4, 5;3, 4;5, 3;5 and shift 1 adds 4;3.
            Do

                ' Wenn die Differene der Module größer oder gleich dem MinWert ist, soll maximalAnzahl von MPPT0 erreicht werden (andere: oben gleich / 1. Wert rest)
                For iMppT As Integer = 0 To arrMPPT.GetLength(0) - 1
                    If arrMPPT(iMppT) - ShiftWert >= p_MinAnzahl Then
                        arrMPPT(iMppT) = p_MaxAnzahl - ShiftWert
                    End If
                Next

                ' Eine komplette Hochzählungswelle der Module auf MPPtracker0 (den ersten MPP_Tracker Index 0) soll durchlaufen sein.
                For iMppT As Integer = arrMPPT.GetLength(0) - 1 To 0 Step -1
                    ' Weitere Hochzählung von nachfolgenden Modulen bis MaxWert von Tracker i is increased

                    For j As Integer = 1 To iDiff

                        ' Abbruch nach einer Welle, tracker mppt(0) Vollwert erreicht ist.
                        If arrMPPT(iMppT) <= p_MinAnzahl Then
                            Exit For
                        End If

                        ' Hochzählung von nachfolgenden Modulen um+1..bis MaxWert von Tracker i is increased
                        arrMPPT(iMppT) = arrMPPT(iMppT) - 1
                        For iMppTstring As Integer = 0 To arrMPPT.GetLength(0) - 1
                            stringAsArr = stringAsArr & arrMPPT(iMppTstring).ToString
                            If iMppTstring <> arrMPPT.GetLength(0) - 1 Then
                                stringAsArr = stringAsArr & ";"
                            End If
                        Next

                        If Lsg.Contains(stringAsArr) = False Then
                            Lsg.Add(stringAsArr)
                        End If

                        stringAsArr = String.Empty
                    Next

                    'begrenzung maximale Anzahl
                    If arrCheckerFuerModulvereilungsmatrix(arrMPPT, p_MinAnzahl) = False Then

                        ' If not every tracker sits at the minimum, the raised ones are reset
                        ' before the next tracker is lowered, so each starts from the same base.
                        ' Example: at shift 0, 5;3 goes back to 5;5 before tracker 0 yields 4;5
                        ' and 3;5.
                        For iMppTReset As Integer = 0 To arrMPPT.GetLength(0) - 1
                            If arrMPPT(iMppTReset) - ShiftWert >= p_MinAnzahl Then
                                arrMPPT(iMppTReset) = p_MaxAnzahl - ShiftWert
                            End If
                        Next

                        For iMppTstr As Integer = 0 To arrMPPT.GetLength(0) - 1
                            stringAsArr = stringAsArr & arrMPPT(iMppTstr).ToString
                            If iMppTstr <> arrMPPT.GetLength(0) - 1 Then
                                stringAsArr = stringAsArr & ";"
                            End If
                        Next

                        If Lsg.Contains(stringAsArr) = False Then
                            Lsg.Add(stringAsArr)
                        End If

                        stringAsArr = String.Empty
                    Else
                        ' Once every tracker sits at the minimum, all are raised back to the
                        ' maximum so the next tracker is lowered from the top.
                        If ShiftWert <= iDiff Then
                            For iMppTMax As Integer = 0 To arrMPPT.GetLength(0) - 1
                                arrMPPT(iMppTMax) = p_MaxAnzahl
                            Next
                        End If
                    End If
                Next

                ' The shift loop runs iDiff + 1 times, from 0 up to iDiff.
                ShiftWert = ShiftWert + 1

            Loop While ShiftWert <= iDiff

            ' Ende changeIndex hochzählung (d.h. Module auf MPPT2) Ende 

            ' Sets basis for hochzählen des letzten Moduls
            For iMppT As Integer = 0 To arrMPPT.GetLength(0) - 1
                ' The last phase starts again from all trackers at the maximum.
                arrMPPT(iMppT) = p_MaxAnzahl
            Next

            ' Letzen Tracker hochzählen
            Do
                ' The last tracker is lowered to the minimum, and each state is recorded.
                For iVerteilung As Integer = 0 To iDiff
                    If arrMPPT(lastMPPTIndex) = p_MinAnzahl Then
                        Exit For
                    End If

                    arrMPPT(lastMPPTIndex) -= 1     ' Minus ist Relativ gesehen Plus.

                    stringAsArr = String.Empty
                    For iMppT As Integer = 0 To arrMPPT.GetLength(0) - 1
                        stringAsArr = stringAsArr & arrMPPT(iMppT).ToString
                        If iMppT <> arrMPPT.GetLength(0) - 1 Then
                            stringAsArr = stringAsArr & ";"
                        End If
                    Next

                    If Lsg.Contains(stringAsArr) = False Then
                        Lsg.Add(stringAsArr)
                    End If
                Next
                ' Then the tracker at changindex drops one step and the last tracker takes the
                ' same value. With two trackers, 5;3 becomes 4;4, and the loop ends once the
                ' second tracker reaches the minimum.
                arrMPPT(changindex) -= 1
                arrMPPT(lastMPPTIndex) = arrMPPT(changindex)
                changindex -= 1

                ' 1 unterschreiten, da 0 das changeIndex ist. Dies kann aber niemals 0 sein.
                If changindex <= 0 Then
                    changindex = lastMPPTIndex - 1
                End If

                stringAsArr = String.Empty
                For iMppT As Integer = 0 To arrMPPT.GetLength(0) - 1
                    stringAsArr = stringAsArr & arrMPPT(iMppT).ToString
                    If iMppT <> arrMPPT.GetLength(0) - 1 Then
                        stringAsArr = stringAsArr & ";"
                    End If
                Next

                If Lsg.Contains(stringAsArr) = False Then
                    Lsg.Add(stringAsArr)
                End If

            Loop While arrMPPT(1) <> p_MinAnzahl

            ' For two trackers with maximum 5 and minimum 3, the complete list is 5;5, 4;4, 3;3,
            ' 5;4, 5;3, 4;5, 3;5, 4;3; the last phase adds nothing new in that case.
            Return Lsg

        End Function

        ''' <summary>
        ''' Returns True only when every element equals the minimum, and also for an empty array.
        ''' The Object argument is cast to Integer(), so any other array type raises an
        ''' InvalidCastException.
        ''' </summary>
        Private Function arrCheckerFuerModulvereilungsmatrix(ByVal p_Arr As Object, ByVal p_minanzahl As Integer) As Boolean
            For iCheck As Integer = 0 To CType(p_Arr, Integer()).GetLength(0) - 1
                If CType(p_Arr, Integer())(iCheck) <> p_minanzahl Then
                    Return False
                End If
            Next
            Return True
        End Function

#End Region

#End Region

    End Module
End Namespace
