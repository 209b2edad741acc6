' Enumerates candidate string layouts (Verschaltung objects) that connect one PV module type to
' each inverter in a list, and keeps only layouts that fit the limits TechnischeGrenzen computes
' for that pair. getTechnischMoeglicheVerschaltungen builds the limits for each inverter and
' handles single-tracker inverters inline. For inverters with several trackers it calls one of the
' Verschalte routines, chosen by the inverter's AuslegungsVariante, and all of them add to one
' result list passed ByRef. Each routine walks module counts per string and string counts from
' high to low, takes per-tracker module splits from GetModulVerteilungsMatrix, and tests every
' candidate's module total and power before adding it. A shared cancel object is polled
' throughout, and the accepted layouts can then be written into a debug StringBuilder.
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.Controller
Imports Galnelio.[Interface].Artikel
Imports Galnelio.[Interface].Elektrik

Namespace [Module]
Module ModTechnischMoeglicheVerschaltung

    ''' <summary>
    ''' Berechnet alle technisch möglichen Verschaltungen.
    ''' </summary>
    ''' <param name="p_PVModul"></param>
    ''' <param name="p_Wechselrichter"></param>
    ''' <param name="p_Einstrahlung_W_pro_qm"></param>
    ''' <param name="p_minTemperaturFuerMpp_grad"></param>
    ''' <param name="p_maxTemperatur_grad"></param>
    ''' <param name="p_minLeistungsverhaeltnis_prozent"></param>
    ''' <param name="p_maxLeistungsverhaeltnis_prozent"></param>
    ''' <param name="p_InitialwerteVerwenden"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <param name="p_IstStrangWechsleichterBeachten"></param>
    ''' <param name="p_AuselgungsVariante"></param>
    ''' <param name="p_listeVonStrangkoppelleitung">
    ''' Enthält die Liste der Strangkoppelleitungen.
    ''' Die Liste kann auch leer sein, dann wird auch keine Strangkoppelleitung genutzt.
    ''' </param>
    ''' <param name="p_MaxAnzahlKnotenpunkteStrangkoppelleitung">
    ''' Enthält die max zu verwendenden Strangkoppelleitungen.
    ''' Funktion nur, wenn min. 1 Strangkoppelleitung verfügbar ist.
    ''' </param>
    ''' <param name="p_VerschiebungsFaktor"></param>
    ''' <param name="p_MaxAnzahlModule">Die Anzahl überschreitender Verschaltungen werden nicht beachtet.</param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_minTemperaturFuerLeerlauf_grad">Minimale Temperatur welche für den Leerlauf-Betrieb berücksichtigt werden soll.</param>
    ''' <param name="p_listeVonDCOptmierer">List mit DC-Optimizern.</param>
    ''' <param name="p_getDCOptimierer">Gibt bei einem DC-Optimizer, den MPPTracker-Index und die technischen Grenzen zurück.</param>
    ''' <param name="p_DebugstringTechnischMoeglicheVerschaltungen"></param>
    ''' <param name="p_schreibeDebugstringTechnischMoeglicheVerschaltungen">Wenn TRUE, wird für jeden WR und jede Verschaltung ein Debugstring geschrieben</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getTechnischMoeglicheVerschaltungen( _
        ByVal p_PVModul As Object, _
        ByVal p_Wechselrichter As List(Of IWechselrichter), _
        ByVal p_Einstrahlung_W_pro_qm As Double, _
        ByVal p_minTemperaturFuerMpp_grad As Double, _
        ByVal p_maxTemperatur_grad As Double,
        ByVal p_minLeistungsverhaeltnis_prozent As Double, _
        ByVal p_maxLeistungsverhaeltnis_prozent As Double, _
        ByVal p_InitialwerteVerwenden As Boolean, _
        ByVal p_AuslegungCancel As Object, _
        ByVal p_IstStrangWechsleichterBeachten As Boolean, _
        ByVal p_AuselgungsVariante As Dictionary(Of String, AuslegungsVariante), _
        ByVal p_listeVonStrangkoppelleitung As List(Of IStrangkoppelleitung), _
        ByVal p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, _
        ByVal p_VerschiebungsFaktor As Double,
        ByVal p_MaxAnzahlModule As Integer, _
        ByVal p_Neigung As Double, _
        ByVal p_Ausrichtung As Double, _
        ByVal p_minTemperaturFuerLeerlauf_grad As Double,
        ByVal p_listeVonDCOptmierer As List(Of IStrangkoppelleitung), _
        ByVal p_getDCOptimierer As Object, _
        Optional ByRef p_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder = Nothing, _
        Optional ByVal p_schreibeDebugstringTechnischMoeglicheVerschaltungen As Boolean = False) As List(Of Verschaltung)

        ' Stays Nothing until a single-tracker candidate passes the module-count window or a
        ' helper routine finishes its first distribution. The caller can therefore get Nothing
        ' when no inverter produced any candidate, and an empty list when candidates were built
        ' but all were rejected. The list is created lazily in several places, so a new branch
        ' that adds to it must create it first.
        Dim l_listeTechnischMoeglicheVerschaltungen As List(Of Verschaltung) = Nothing

        ' Inverters are handled in list order and each one's accepted layouts are appended in one
        ' run, so the result is grouped by inverter. The debug pass below writes an inverter
        ' header whenever the Artikelnummer differs from that of the previous entry, which depends
        ' on this grouping.
        For Each li_Wechselrichter In p_Wechselrichter

            ' Cancellation is polled before each inverter, and returning Nothing here throws away
            ' everything collected so far. The cast requires p_AuslegungCancel to be an
            ' AuslegungCancel instance; any other object type raises an InvalidCastException at
            ' this point.
            If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                Return Nothing
            End If

            ' The variant defaults to Standard. p_AuselgungsVariante may be Nothing or may lack
            ' this inverter's Artikelnummer, and only a matching key overrides the default. The
            ' variant is used twice: it is passed into TechnischeGrenzen and it selects the
            ' multi-tracker routine further down.
            Dim li_Auslegungsvariante As AuslegungsVariante = AuslegungsVariante.Standard
            If Not p_AuselgungsVariante Is Nothing Then
                If Not p_AuselgungsVariante.ContainsKey(li_Wechselrichter.Artikelnummer) Then
                    'Dann gibt es keine abweichende Auslegungsvariante....
                Else
                    li_Auslegungsvariante = p_AuselgungsVariante.Item(li_Wechselrichter.Artikelnummer)
                End If
            End If

            ' -1 is passed only when no Strangkoppelleitung list is given at all. An empty but
            ' non-null list still passes p_MaxAnzahlKnotenpunkteStrangkoppelleitung through
            ' unchanged.
            Dim li_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer = -1
            If Not p_listeVonStrangkoppelleitung Is Nothing Then
                li_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
            End If

            ' These limits for the module and inverter pair supply module counts per string,
            ' string counts overall and per tracker, the module window at the inverter, the
            ' power-ratio bounds and bezugsleistung, and every branch below reads them. The last
            ' four arguments here are Nothing, Nothing, Nothing and False. The debug pass builds
            ' the same object with the debug builder and flag in the last two positions.
            Dim li_Verschaltungsgrenzen As New TechnischeGrenzen(CType(p_PVModul, IPVModul), li_Wechselrichter, p_Einstrahlung_W_pro_qm, p_minTemperaturFuerMpp_grad, p_maxTemperatur_grad, _
                                                                       p_minLeistungsverhaeltnis_prozent, p_maxLeistungsverhaeltnis_prozent, _
                                                                 p_InitialwerteVerwenden, p_IstStrangWechsleichterBeachten, li_Auslegungsvariante, _
                                                                 li_MaxAnzahlKnotenpunkteStrangkoppelleitung, _
                                                                 p_VerschiebungsFaktor, _
                                                                 p_minTemperaturFuerLeerlauf_grad, Nothing, Nothing, Nothing, False)

            ' Inverters with exactly one MPP tracker are enumerated inline whatever their variant,
            ' so the variant only selects a routine when there are several trackers.
            If li_Wechselrichter.ListMPPTracker.Count = 1 Then
                ' Despite its name, stringsProMPPTracker runs over module counts per string, from
                ' maxAnzModuleProString(0) down to minAnzModuleProString(0). It is passed in the
                ' argument position where the other routines pass modules per string. Longer
                ' strings are tried first, so layouts with longer strings appear earlier in the
                ' result.
                For stringsProMPPTracker = li_Verschaltungsgrenzen.maxAnzModuleProString(0) To li_Verschaltungsgrenzen.minAnzModuleProString(0) Step -1
                    ' Leaves the loop when the per-string limits are inverted, that is when the
                    ' minimum lies above the maximum.
                    If li_Verschaltungsgrenzen.minAnzModuleProString(0) > li_Verschaltungsgrenzen.maxAnzModuleProString(0) Then
                        Exit For
                    End If

                    ' Cancellation is checked again for every module length, before the string
                    ' loop starts.
                    If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                        Return Nothing
                    End If
                    ' Inner loop over the string count, from maxAnzStrings down to minAnzStrings.
                    ' For each module length the layouts with more strings therefore come first.
                    For strings = li_Verschaltungsgrenzen.maxAnzStrings To li_Verschaltungsgrenzen.minAnzStrings Step -1
                        If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                            Return Nothing
                        End If
                        ' The module total is strings times modules per string. For example, 2
                        ' strings of 12 modules give 24, and the layout is kept only if
                        ' minAnzModuleAmWechselrichter <= 24 <= maxAnzModuleAmWechselrichter.
                        ' Outside that window no Verschaltung is built at all.
                        If strings * stringsProMPPTracker >= li_Verschaltungsgrenzen.minAnzModuleAmWechselrichter AndAlso strings * stringsProMPPTracker <= li_Verschaltungsgrenzen.maxAnzModuleAmWechselrichter Then
                            'Nur wenn am WR zwischen diesen Grenzen, dann diese Daten speichern
                            Dim li_EineMoeglicheVerschaltung As New Verschaltung
                            ' A new Verschaltung per combination. Module, inverter and
                            ' p_VerschiebungsFaktor (stored as CosPhi_Eingestellt) are set before
                            ' the power test below, which runs on this object.
                            li_EineMoeglicheVerschaltung.PVModul = CType(p_PVModul, IPVModul)

                            li_EineMoeglicheVerschaltung.Wechselrichter = li_Wechselrichter
                            li_EineMoeglicheVerschaltung.CosPhi_Eingestellt = p_VerschiebungsFaktor
                            ' The terminal list is only created when the new Verschaltung does not
                            ' already carry one.
                            If li_EineMoeglicheVerschaltung.ArrAnschlussklemmen Is Nothing Then
                                li_EineMoeglicheVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                            End If

                            ' All strings go onto tracker 0 in one call. The arguments are the
                            ' terminal count from
                            ' WechselrichterController.getAnzahlAnschlussklemmen, index 0, the
                            ' module count per string, the string count, two zeros, and then the
                            ' tilt and orientation that every terminal in this module receives
                            ' unchanged.
                            li_EineMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Wechselrichter), 0, stringsProMPPTracker, strings, 0, 0, p_Neigung, p_Ausrichtung, CType(p_PVModul, IPVModul))

                            'Jetzt prüfen ob min- und max-Leistungsverhältnis eingehalten werden
                            If l_listeTechnischMoeglicheVerschaltungen Is Nothing Then
                                ' The list is created here, before the power test, so it exists as
                                ' soon as any module count passed the window, even if no layout is
                                ' accepted afterwards.
                                l_listeTechnischMoeglicheVerschaltungen = New List(Of Verschaltung)
                            End If
                            ' Power window: with bezugsleistung 5000 W, min 80 % and max 120 %,
                            ' getGesamtPVLeistung_W(True) must lie between 4000 W and 6000 W. The
                            ' module count must also not exceed p_MaxAnzahlModule, which caps the
                            ' layout size independently of the inverter limits.
                            If li_EineMoeglicheVerschaltung.getGesamtPVLeistung_W(True) <= li_Verschaltungsgrenzen.maxLeistungsverhaeltnis_prozent / 100.0 * li_Verschaltungsgrenzen.bezugsleistung AndAlso _
                                li_EineMoeglicheVerschaltung.getGesamtPVLeistung_W(True) >= li_Verschaltungsgrenzen.minLeistungsverhaeltnis_prozent / 100.0 * li_Verschaltungsgrenzen.bezugsleistung AndAlso _
                                Not li_EineMoeglicheVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                                li_EineMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule Then
                                '...und natürlich auch nicht größer als p_MaxAnzahlModule.
                                l_listeTechnischMoeglicheVerschaltungen.Add(li_EineMoeglicheVerschaltung)
                            End If
                        End If
                        ' Cancellation is checked after every string count and again after every
                        ' module length, so a long enumeration stops within one iteration.
                        If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                            Return Nothing
                        End If
                    Next
                    If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                        Return Nothing
                    End If
                Next
            ElseIf li_Auslegungsvariante = AuslegungsVariante.Standard OrElse li_Auslegungsvariante = AuslegungsVariante.SputnikStandard Then
                ' The two variants tested here share the generic routine. The result list goes
                ' ByRef so that a list the routine creates on first use becomes this function's
                ' result as well.
                VerschalteMultiMPPStandard(l_listeTechnischMoeglicheVerschaltungen, li_Verschaltungsgrenzen, p_MaxAnzahlModule, p_Neigung, p_Ausrichtung, p_AuslegungCancel)

            ElseIf Suche.IstKACOWRStandard(li_Auslegungsvariante) Then
                ' Variants recognised by the first Suche predicate here, and by the second one in
                ' the next branch, both use the same routine, which applies no power test per
                ' tracker.
                VerschalteMultiMPPKacoStandard(l_listeTechnischMoeglicheVerschaltungen, li_Verschaltungsgrenzen, p_MaxAnzahlModule, p_Neigung, p_Ausrichtung, p_AuslegungCancel)

            ElseIf Suche.IstKACOWRTL3(li_Auslegungsvariante) Then
                'TL3 wird wie der KACO-Standard verschaltet
                VerschalteMultiMPPKacoStandard(l_listeTechnischMoeglicheVerschaltungen, li_Verschaltungsgrenzen, p_MaxAnzahlModule, p_Neigung, p_Ausrichtung, p_AuslegungCancel)

            ElseIf li_Auslegungsvariante = AuslegungsVariante.SputnikMTSerie Then
                ' The asymmetric routine fills each tracker with as many strings as its own DC
                ' limit and the running power budget allow, so trackers can end up with different
                ' string counts.
                VerschalteMultiMPPSputnikMTSerieAssymmetrisch(l_listeTechnischMoeglicheVerschaltungen, li_Verschaltungsgrenzen, p_MaxAnzahlModule, p_Neigung, p_Ausrichtung, p_AuslegungCancel)

            ElseIf li_Auslegungsvariante = AuslegungsVariante.SputnikMTSerieSymmetrisch Then
                ' The symmetric routine uses one module length for all strings and keeps a layout
                ' only if every occupied terminal has the same strings and modules.
                VerschalteMultiMPPSputnikMTSerieSymmetrisch(l_listeTechnischMoeglicheVerschaltungen, li_Verschaltungsgrenzen, p_MaxAnzahlModule, p_Neigung, p_Ausrichtung, p_AuslegungCancel)

            ElseIf li_Auslegungsvariante = AuslegungsVariante.Tripower Then
                ' This routine splits strings over exactly two trackers through
                ' GetStringVerteilungsMatrixSMATP. A multi-tracker inverter whose variant matches
                ' none of these branches adds no layouts.
                VerschalteMultiMPPSMATP(l_listeTechnischMoeglicheVerschaltungen, li_Verschaltungsgrenzen, p_MaxAnzahlModule, p_Neigung, p_Ausrichtung, p_AuslegungCancel)

            End If
        Next

        ' The debug pass runs after enumeration, only when the flag is set and a list exists. It
        ' neither adds entries to the list nor removes any.
        If p_schreibeDebugstringTechnischMoeglicheVerschaltungen = True AndAlso Not l_listeTechnischMoeglicheVerschaltungen Is Nothing Then
            ' l_WR remembers the inverter of the previous entry, so that a header is written only
            ' when the Artikelnummer changes between consecutive entries.
            Dim l_WR As IWechselrichter = Nothing
            Dim li_Auslegungsvariante As AuslegungsVariante

            For Each l_verschaltung In l_listeTechnischMoeglicheVerschaltungen

                ' Cancellation here also returns Nothing, even though enumeration has already
                ' finished.
                If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                    Return Nothing
                End If
                If l_WR Is Nothing Then
                    'Nur initial.
                    Debug.SchreibeWechselrichterInString(l_verschaltung.Wechselrichter, p_DebugstringTechnischMoeglicheVerschaltungen)
                    l_WR = l_verschaltung.Wechselrichter

                    ' The variant lookup repeats the main loop's rule, so the limits built here
                    ' use the same inputs as those used to enumerate this inverter.
                    li_Auslegungsvariante = AuslegungsVariante.Standard
                    If Not p_AuselgungsVariante Is Nothing Then
                        If Not p_AuselgungsVariante.ContainsKey(l_WR.Artikelnummer) Then
                            'Dann gibt es keine abweichende Auslegungsvariante....
                        Else
                            li_Auslegungsvariante = p_AuselgungsVariante.Item(l_WR.Artikelnummer)
                        End If
                    End If

                    ' Same -1 rule for a missing Strangkoppelleitung list as in the main loop.
                    Dim li_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer = -1
                    If Not p_listeVonStrangkoppelleitung Is Nothing Then
                        li_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
                    End If

                    ' Built with the debug builder and flag, unlike the construction in the main
                    ' loop. The object is not read again in this method.
                    Dim li_Verschaltungsgrenzen As New TechnischeGrenzen(CType(p_PVModul, IPVModul), l_verschaltung.Wechselrichter, p_Einstrahlung_W_pro_qm, p_minTemperaturFuerMpp_grad, p_maxTemperatur_grad, _
                                                                           p_minLeistungsverhaeltnis_prozent, p_maxLeistungsverhaeltnis_prozent, _
                                                                     p_InitialwerteVerwenden, p_IstStrangWechsleichterBeachten, li_Auslegungsvariante, _
                                                                     li_MaxAnzahlKnotenpunkteStrangkoppelleitung, _
                                                                     p_VerschiebungsFaktor, _
                                                                     p_minTemperaturFuerLeerlauf_grad, Nothing, Nothing, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungen)

                ElseIf l_WR.Artikelnummer <> l_verschaltung.Wechselrichter.Artikelnummer Then
                    'Ein weiterer WR in der Liste...
                    Debug.SchreibeWechselrichterInString(l_verschaltung.Wechselrichter, p_DebugstringTechnischMoeglicheVerschaltungen)
                    l_WR = l_verschaltung.Wechselrichter

                    ' For each later inverter the variant is looked up again by its own
                    ' Artikelnummer.
                    li_Auslegungsvariante = AuslegungsVariante.Standard
                    If Not p_AuselgungsVariante Is Nothing Then
                        If Not p_AuselgungsVariante.ContainsKey(l_WR.Artikelnummer) Then
                            'Dann gibt es keine abweichende Auslegungsvariante....
                        Else
                            li_Auslegungsvariante = p_AuselgungsVariante.Item(l_WR.Artikelnummer)
                        End If
                    End If

                    Dim li_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer = -1
                    If Not p_listeVonStrangkoppelleitung Is Nothing Then
                        li_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
                    End If

                    ' Same construction for each later inverter, again differing from the main
                    ' loop only in the debug builder and flag. The variable is not used
                    ' afterwards.
                    Dim li_Verschaltungsgrenzen_DostirngStrangkoppelleitung As New TechnischeGrenzen(CType(p_PVModul, IPVModul), l_verschaltung.Wechselrichter, p_Einstrahlung_W_pro_qm, p_minTemperaturFuerMpp_grad, p_maxTemperatur_grad, _
                                                             p_minLeistungsverhaeltnis_prozent, p_maxLeistungsverhaeltnis_prozent, _
                                                       p_InitialwerteVerwenden, p_IstStrangWechsleichterBeachten, li_Auslegungsvariante, _
                                                       li_MaxAnzahlKnotenpunkteStrangkoppelleitung, _
                                                       p_VerschiebungsFaktor, _
                                                       p_minTemperaturFuerLeerlauf_grad, Nothing, Nothing, p_DebugstringTechnischMoeglicheVerschaltungen, p_schreibeDebugstringTechnischMoeglicheVerschaltungen)

                End If
                If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                    Return Nothing
                End If
                ' Each layout is written after its inverter's header, with p_VerschiebungsFaktor
                ' and -1 as the last arguments.
                Debug.SchreibeVerschaltungInString(l_verschaltung, p_DebugstringTechnischMoeglicheVerschaltungen, p_VerschiebungsFaktor, -1)
                If CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel).Cancel = True Then
                    Return Nothing
                End If

            Next
        End If

        ' Returns Nothing when no list was ever created or when one of this method's own
        ' cancellation checks fired. Otherwise it returns the accepted layouts of all inverters,
        ' possibly none.
        Return l_listeTechnischMoeglicheVerschaltungen

    End Function

    ''' <summary>
    ''' Verschaltet die Module für den WR mit mehreren MPP-Tracker
    ''' </summary>
    ''' <param name="p_Verschaltungsliste"></param>
    ''' <param name="p_Verschaltungsgrenzen"></param>
    ''' <param name="p_MaxAnzahlModule"></param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <remarks></remarks>
    Private Sub VerschalteMultiMPPStandard(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                           ByVal p_Verschaltungsgrenzen As Object, _
                                           ByVal p_MaxAnzahlModule As Integer, _
                                           ByVal p_Neigung As Double, _
                                           ByVal p_Ausrichtung As Double, _
                                           ByVal p_AuslegungCancel As Object)

        ' The limits arrive as Object and are cast back to TechnischeGrenzen. Wechselrichter,
        ' PVModul, VerschiebungsFaktor and every bound used below come from this one object.
        Dim li_Grenzen As TechnischeGrenzen = CType(p_Verschaltungsgrenzen, TechnischeGrenzen)
        ' Cancel is polled before and after every nested step. Exit Sub leaves anything already
        ' added to p_Verschaltungsliste in place, and the caller's next check decides what happens
        ' to it.
        Dim li_Cancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel = CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

        Dim li_ModuleProString As Integer
        Dim li_Strings As Integer
        Dim li_strings_pro_MPPTracker As Integer
        Dim liste_ModuleVerteilung As List(Of String)

        ' Module lengths run from maxAnzModuleProString(0) down to minAnzModuleProString(0), and
        ' only the first entry of each array is used. Each value becomes the upper bound passed to
        ' GetModulVerteilungsMatrix, so the splits never use longer strings than the current one.
        For li_ModuleProString = li_Grenzen.maxAnzModuleProString(0) To li_Grenzen.minAnzModuleProString(0) Step -1
            If li_Cancel.Cancel = True Then
                Exit Sub
            End If

            ' String counts run down to the number of trackers rather than to minAnzStrings. With
            ' 3 trackers the smallest count tried is 3.
            For li_Strings = li_Grenzen.maxAnzStrings To li_Grenzen.Wechselrichter.ListMPPTracker.Count Step -1
                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If

                'Dieses Verfahren geht von den max. Strings aus.
                li_strings_pro_MPPTracker = CInt(Math.Ceiling(li_Strings / li_Grenzen.Wechselrichter.ListMPPTracker.Count))
                ' The split list depends only on the current module length, the minimum length and
                ' the tracker count, not on li_Strings. With length 11, minimum 10 and two
                ' trackers it contains entries such as "11;11" and "10;11".
                liste_ModuleVerteilung = GetModulVerteilungsMatrix(li_ModuleProString, li_Grenzen.minAnzModuleProString(0), li_Grenzen.Wechselrichter.ListMPPTracker.Count, li_Grenzen.minAnzStrings)

                For Each line In liste_ModuleVerteilung
                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If

                    ' Strings are dealt out in tracker order, each tracker taking the rounded-up
                    ' share until the remainder runs out. For example, 7 strings on 3 trackers
                    ' give a share of 3 and yield 3, 3 and 1, while 4 strings on 3 trackers yield
                    ' 2, 2 and 0.
                    Dim li_RestStrings As Integer = li_Strings
                    Dim li_AktuelleVerschaltung As New Verschaltung
                    li_AktuelleVerschaltung.Wechselrichter = li_Grenzen.Wechselrichter
                    li_AktuelleVerschaltung.CosPhi_Eingestellt = li_Grenzen.VerschiebungsFaktor
                    li_AktuelleVerschaltung.PVModul = li_Grenzen.PVModul
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        li_AktuelleVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                    End If

                    ' Each entry holds one module-per-string value per tracker separated by ';',
                    ' indexed by tracker position below. CInt turns each part back into a number.
                    Dim modulprostring As String() = line.Split(";"c)
                    ' A failed tracker check clears this flag and stops the tracker loop. The
                    ' partly filled candidate still reaches the acceptance step but is refused
                    ' there.
                    Dim li_IstGueltigeVerteilung As Boolean = True
                    ' bezugsleistung is the inverter-wide power that each tracker's share is
                    ' measured against.
                    Dim li_LeistungDerModule As Double = li_Grenzen.bezugsleistung

                    For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                        ' The rounded-up share must fit each tracker's own
                        ' maxAnzStringsProMPPTracker entry. This applies even to a tracker that
                        ' later receives fewer strings from the remainder.
                        If li_strings_pro_MPPTracker > li_Grenzen.maxAnzStringsProMPPTracker(MppTracker) Then
                            li_IstGueltigeVerteilung = False
                            Exit For
                        End If

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If

                        ' Takes the rounded-up share, or the smaller remainder for the last
                        ' occupied tracker.
                        Dim li_StringsAmMPPTracker As Integer = 0
                        If li_RestStrings >= li_strings_pro_MPPTracker Then
                            li_StringsAmMPPTracker = li_strings_pro_MPPTracker
                        Else
                            li_StringsAmMPPTracker = li_RestStrings
                        End If

                        ' A tracker's share of bezugsleistung is its IdcMax_A divided by the sum
                        ' of IdcMax_A over all trackers, so 10 A and 30 A give shares of 0.25 and
                        ' 0.75. The Decimal division requires that sum to be non-zero.
                        Dim li_GesamtStringStromVonMppTracker As Decimal = 0D
                        For Each li_MppTracker As IMPPTracker In li_Grenzen.Wechselrichter.ListMPPTracker
                            li_GesamtStringStromVonMppTracker = li_GesamtStringStromVonMppTracker + li_MppTracker.IdcMax_A
                        Next
                        Dim li_AnteilStromMppTracker As Decimal = li_Grenzen.Wechselrichter.ListMPPTracker(MppTracker).IdcMax_A / li_GesamtStringStromVonMppTracker

                        'Die Leistung am MPP-Tracker darf weder zu klein noch zu groß sein.
                        If CDbl(CInt(modulprostring(MppTracker)) * li_StringsAmMPPTracker * li_Grenzen.PVModul.Pmpp_W) > li_LeistungDerModule * CDbl(li_AnteilStromMppTracker) * li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 OrElse _
                           CDbl(CInt(modulprostring(MppTracker)) * li_StringsAmMPPTracker * li_Grenzen.PVModul.Pmpp_W) < li_LeistungDerModule * CDbl(li_AnteilStromMppTracker) * li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 Then
                            ' Tracker power is modules per string times strings times Pmpp_W. With
                            ' bezugsleistung 10000 W, share 0.5 and max 120 %, the tracker may
                            ' take 6000 W: 10 modules × 2 strings × 300 W passes, while 3 strings
                            ' (9000 W) fail. The lower bound works the same way with the min
                            ' percentage.
                            li_IstGueltigeVerteilung = False
                            Exit For
                        End If

                        ' Records the terminal for this tracker with its split module length and
                        ' string count, then lowers the remainder. Once the remainder is zero, the
                        ' following trackers are recorded with zero strings.
                        If li_RestStrings >= li_StringsAmMPPTracker Then
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_StringsAmMPPTracker, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            li_RestStrings -= li_StringsAmMPPTracker
                        Else
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_RestStrings, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            li_RestStrings = 0
                        End If

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If
                    Next

                    ' The shared list is created after the first completed distribution, whether
                    ' or not that distribution is then accepted.
                    If p_Verschaltungsliste Is Nothing Then
                        p_Verschaltungsliste = New List(Of Verschaltung)
                    End If
                    ' Acceptance needs, in this order: a module total inside the inverter window,
                    ' all tracker checks passed, total power within the min/max ratio of
                    ' bezugsleistung, and no more than p_MaxAnzahlModule modules. A rejected
                    ' candidate is simply dropped.
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) >= li_Grenzen.minAnzModuleAmWechselrichter AndAlso _
                       li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= li_Grenzen.maxAnzModuleAmWechselrichter Then
                        If li_IstGueltigeVerteilung = True AndAlso li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) <= li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                            li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) >= li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                            Not li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule Then
                            p_Verschaltungsliste.Add(li_AktuelleVerschaltung)
                        End If
                    End If

                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If li_Cancel.Cancel = True Then
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Verschaltet die Module für den WR mit mehreren MPP-Tracker des Typs KACO TL3 und TR3
    ''' </summary>
    ''' <param name="p_Verschaltungsliste"></param>
    ''' <param name="p_Verschaltungsgrenzen"></param>
    ''' <param name="p_MaxAnzahlModule"></param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <remarks></remarks>
    Private Sub VerschalteMultiMPPKacoTL3UndTR3(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                                ByVal p_Verschaltungsgrenzen As Object, _
                                                ByVal p_MaxAnzahlModule As Integer, _
                                                ByVal p_Neigung As Double, _
                                                ByVal p_Ausrichtung As Double, _
                                                ByVal p_AuslegungCancel As Object)

        ' Same enumeration as the generic routine, with three differences: string counts stop at
        ' minAnzStrings, each tracker's power is tested only against its own DC maximum, and a
        ' tracker whose split value is 0 gets an empty terminal.
        Dim li_Grenzen As TechnischeGrenzen = CType(p_Verschaltungsgrenzen, TechnischeGrenzen)
        Dim li_Cancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel = CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

        Dim li_ModuleProString As Integer
        Dim li_Strings As Integer
        Dim li_strings_pro_MPPTracker As Integer
        Dim liste_ModuleVerteilung As List(Of String)

        For li_ModuleProString = li_Grenzen.maxAnzModuleProString(0) To li_Grenzen.minAnzModuleProString(0) Step -1
            If li_Cancel.Cancel = True Then
                Exit Sub
            End If

            ' String counts go from maxAnzStrings down to minAnzStrings, so layouts with more
            ' strings are tried first.
            For li_Strings = li_Grenzen.maxAnzStrings To li_Grenzen.minAnzStrings Step -1
                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If

                ' The share per tracker is rounded up, so 5 strings on 2 trackers give 3 strings
                ' first and then the remaining 2.
                li_strings_pro_MPPTracker = CInt(Math.Ceiling(li_Strings / li_Grenzen.Wechselrichter.ListMPPTracker.Count))
                liste_ModuleVerteilung = GetModulVerteilungsMatrix(li_ModuleProString, li_Grenzen.minAnzModuleProString(0), li_Grenzen.Wechselrichter.ListMPPTracker.Count, li_Grenzen.minAnzStrings)

                For Each line In liste_ModuleVerteilung
                    'Jeder Durchlauf ist eine Verteilung
                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If

                    Dim li_RestStrings As Integer = li_Strings
                    Dim li_AktuelleVerschaltung As New Verschaltung
                    li_AktuelleVerschaltung.Wechselrichter = li_Grenzen.Wechselrichter
                    li_AktuelleVerschaltung.CosPhi_Eingestellt = li_Grenzen.VerschiebungsFaktor
                    li_AktuelleVerschaltung.PVModul = li_Grenzen.PVModul
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        li_AktuelleVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                    End If

                    Dim modulprostring As String() = line.Split(";"c)
                    Dim li_IstGueltigeVerteilung As Boolean = True

                    For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                        ' A rounded-up share above this tracker's string limit invalidates the
                        ' whole distribution.
                        If li_strings_pro_MPPTracker > li_Grenzen.maxAnzStringsProMPPTracker(MppTracker) Then
                            li_IstGueltigeVerteilung = False
                            Exit For
                        End If

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If

                        Dim li_StringsAmMPPTracker As Integer = 0
                        ' The last occupied tracker takes whatever is left when that is less than
                        ' the share.
                        If li_RestStrings < li_strings_pro_MPPTracker Then
                            li_StringsAmMPPTracker = li_RestStrings
                        Else
                            li_StringsAmMPPTracker = li_strings_pro_MPPTracker
                        End If

                        'Die Leistung am MPP-Tracker darf die max. DC-Leistung des MPP-Trackers nicht überschreiten.
                        If CDbl(CInt(modulprostring(MppTracker)) * li_StringsAmMPPTracker * li_Grenzen.PVModul.Pmpp_W) > WechselrichterController.getPdcMax_W(MppTracker, li_Grenzen.Wechselrichter) * li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 Then
                            ' Tracker power may not exceed getPdcMax_W for that tracker scaled by
                            ' the max ratio. At 8000 W and 120 % the tracker may take 9600 W, so
                            ' 12 modules × 3 strings × 300 W = 10800 W fails. No lower bound is
                            ' applied per tracker here.
                            li_IstGueltigeVerteilung = False
                            Exit For
                        End If

                        ' A split value of 0, or an exhausted remainder, records an empty terminal
                        ' with 0 modules and 0 strings and leaves the remainder unchanged. The
                        ' strings then move on to the next tracker.
                        If li_RestStrings >= li_StringsAmMPPTracker Then
                            If CInt(modulprostring(MppTracker)) = 0 OrElse li_RestStrings = 0 Then
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, 0, 0, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            Else
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_StringsAmMPPTracker, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                                li_RestStrings -= li_StringsAmMPPTracker
                            End If
                        Else
                            ' The same empty-terminal rule applies when the tracker takes the
                            ' remainder, which is then set to zero.
                            If CInt(modulprostring(MppTracker)) = 0 OrElse li_RestStrings = 0 Then
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, 0, 0, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            Else
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_RestStrings, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            End If
                            li_RestStrings = 0
                        End If

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If
                    Next

                    ' As in the generic routine, the shared list is created once a distribution
                    ' has been processed.
                    If p_Verschaltungsliste Is Nothing Then
                        p_Verschaltungsliste = New List(Of Verschaltung)
                    End If

                    ' Same acceptance order as the generic routine: module window, tracker checks,
                    ' power ratio of the whole inverter, then p_MaxAnzahlModule.
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) >= li_Grenzen.minAnzModuleAmWechselrichter AndAlso _
                        li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= li_Grenzen.maxAnzModuleAmWechselrichter Then
                        If li_IstGueltigeVerteilung = True AndAlso li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) <= li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                            li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) >= li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                            Not li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule Then
                            p_Verschaltungsliste.Add(li_AktuelleVerschaltung)
                        End If
                    End If

                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If li_Cancel.Cancel = True Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Verschaltet die Module für den WR mit mehreren MPP-Tracker des Typs KACO Standard
    ''' </summary>
    ''' <param name="p_Verschaltungsliste"></param>
    ''' <param name="p_Verschaltungsgrenzen"></param>
    ''' <param name="p_MaxAnzahlModule"></param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <remarks></remarks>
    Private Sub VerschalteMultiMPPKacoStandard(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                        ByVal p_Verschaltungsgrenzen As Object, _
                                        ByVal p_MaxAnzahlModule As Integer, _
                                        ByVal p_Neigung As Double, _
                                        ByVal p_Ausrichtung As Double, _
                                        ByVal p_AuslegungCancel As Object)

        ' Same distribution scheme with empty terminals for zero split values, but without any
        ' power test per tracker. Only the string limit per tracker and the checks on the whole
        ' inverter at the end restrict the result.
        Dim li_Grenzen As TechnischeGrenzen = CType(p_Verschaltungsgrenzen, TechnischeGrenzen)
        Dim li_Cancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel = CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

        Dim li_ModuleProString As Integer
        Dim li_Strings As Integer
        Dim li_SD As Integer
        Dim liste_ModuleVerteilung As List(Of String)

        For li_ModuleProString = li_Grenzen.maxAnzModuleProString(0) To li_Grenzen.minAnzModuleProString(0) Step -1
            If li_Cancel.Cancel = True Then
                Exit Sub
            End If

            For li_Strings = li_Grenzen.maxAnzStrings To li_Grenzen.minAnzStrings Step -1
                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If

                ' li_SD is the share per tracker rounded up. With 6 strings on 4 trackers it is 2,
                ' and the trackers receive 2, 2, 2 and 0.
                li_SD = CInt(Math.Ceiling(li_Strings / li_Grenzen.Wechselrichter.ListMPPTracker.Count))
                liste_ModuleVerteilung = GetModulVerteilungsMatrix(li_ModuleProString, li_Grenzen.minAnzModuleProString(0), li_Grenzen.Wechselrichter.ListMPPTracker.Count, li_Grenzen.minAnzStrings)

                For Each line In liste_ModuleVerteilung
                    'Jeder Durchlauf ist eine Verteilung
                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If

                    Dim li_RestStrings As Integer = li_Strings
                    Dim li_AktuelleVerschaltung As New Verschaltung
                    li_AktuelleVerschaltung.Wechselrichter = li_Grenzen.Wechselrichter
                    li_AktuelleVerschaltung.CosPhi_Eingestellt = li_Grenzen.VerschiebungsFaktor
                    li_AktuelleVerschaltung.PVModul = li_Grenzen.PVModul
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        li_AktuelleVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                    End If

                    Dim modulprostring As String() = line.Split(";"c)
                    Dim li_IstGueltigeVerteilung As Boolean = True

                    For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                        ' The check runs for each tracker as it is reached and stops the
                        ' distribution at the first tracker whose limit is below li_SD.
                        If li_SD > li_Grenzen.maxAnzStringsProMPPTracker(MppTracker) Then
                            li_IstGueltigeVerteilung = False
                            Exit For
                        End If

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If

                        Dim li_StringsAmMPPTracker As Integer = 0
                        ' Takes li_SD, or the remainder when fewer strings are left.
                        If li_RestStrings < li_SD Then
                            li_StringsAmMPPTracker = li_RestStrings
                        Else
                            li_StringsAmMPPTracker = li_SD
                        End If

                        If li_RestStrings >= li_StringsAmMPPTracker Then
                            ' Zero modules in the split, or no strings left, records an empty
                            ' terminal without using up strings, so a later tracker with a
                            ' non-zero length receives them.
                            If CInt(modulprostring(MppTracker)) = 0 OrElse li_RestStrings = 0 Then
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, 0, 0, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            Else
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_StringsAmMPPTracker, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                                li_RestStrings -= li_StringsAmMPPTracker
                            End If
                        Else
                            If CInt(modulprostring(MppTracker)) = 0 OrElse li_RestStrings = 0 Then
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, 0, 0, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            Else
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_RestStrings, MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            End If
                            li_RestStrings = 0
                        End If

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If
                    Next

                    If p_Verschaltungsliste Is Nothing Then
                        p_Verschaltungsliste = New List(Of Verschaltung)
                    End If

                    ' Same acceptance order as the other routines. Since no tracker power was
                    ' tested, the total power check here is the only power restriction.
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) >= li_Grenzen.minAnzModuleAmWechselrichter AndAlso _
                       li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= li_Grenzen.maxAnzModuleAmWechselrichter Then
                        If li_IstGueltigeVerteilung = True AndAlso li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) <= li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                           li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) >= li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                           Not li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                           li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule Then
                            p_Verschaltungsliste.Add(li_AktuelleVerschaltung)
                        End If
                    End If

                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If li_Cancel.Cancel = True Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Verschaltet die Module für den WR mit mehreren MPP-Tracker der Sputnik MT-Serie symmetrisch
    ''' </summary>
    ''' <param name="p_Verschaltungsliste"></param>
    ''' <param name="p_Verschaltungsgrenzen"></param>
    ''' <param name="p_MaxAnzahlModule"></param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <remarks></remarks>
    Private Sub VerschalteMultiMPPSputnikMTSerieSymmetrisch(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                                            ByVal p_Verschaltungsgrenzen As Object, _
                                                            ByVal p_MaxAnzahlModule As Integer, _
                                                            ByVal p_Neigung As Double, _
                                                            ByVal p_Ausrichtung As Double, _
                                                            ByVal p_AuslegungCancel As Object)

        ' The symmetric routine uses one module length for all strings, lets string counts go up
        ' to the sum of the per-tracker limits, and finally checks that every occupied terminal
        ' matches every other.
        Dim li_Grenzen As TechnischeGrenzen = CType(p_Verschaltungsgrenzen, TechnischeGrenzen)
        Dim li_Cancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel = CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

        Dim li_SummeMaxStrings As Integer
        Dim li_ModuleProString As Integer
        Dim li_Strings As Integer
        Dim liste_ModuleVerteilung As List(Of String)

        'Summe der max. Strings über alle MPP-Tracker
        li_SummeMaxStrings = 0
        ' With per-tracker limits 3, 3 and 2 the string count starts at 8 instead of at
        ' maxAnzStrings. The loop requires maxAnzStringsProMPPTracker to hold Integer values.
        For Each li_MaxStrings As Integer In li_Grenzen.maxAnzStringsProMPPTracker
            li_SummeMaxStrings += li_MaxStrings
        Next

        For li_ModuleProString = li_Grenzen.maxAnzModuleProString(0) To li_Grenzen.minAnzModuleProString(0) Step -1
            If li_Cancel.Cancel = True Then
                Exit Sub
            End If

            ' String counts go from that sum down to minAnzStrings.
            For li_Strings = li_SummeMaxStrings To li_Grenzen.minAnzStrings Step -1
                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If

                'Symmetrisch: alle Strings haben die gleiche Anzahl Module.
                liste_ModuleVerteilung = GetModulVerteilungsMatrix(li_ModuleProString, li_Grenzen.minAnzModuleProString(0), 1, li_Grenzen.minAnzStrings)

                ' With a tracker count of 1, GetModulVerteilungsMatrix returns plain numbers from
                ' the current length down to the minimum. Only modulprostring(0) is used, and
                ' every tracker gets that length.
                For Each line In liste_ModuleVerteilung
                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If

                    Dim li_RestStrings As Integer = li_Strings
                    Dim li_AktuelleVerschaltung As New Verschaltung
                    li_AktuelleVerschaltung.Wechselrichter = li_Grenzen.Wechselrichter
                    li_AktuelleVerschaltung.CosPhi_Eingestellt = li_Grenzen.VerschiebungsFaktor
                    li_AktuelleVerschaltung.PVModul = li_Grenzen.PVModul
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        li_AktuelleVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                    End If

                    Dim modulprostring As String() = line.Split(";"c)
                    Dim li_IstGueltigeVerteilung As Boolean = True

                    ' Passes over the trackers with a per-tracker count that starts at the larger
                    ' of the rounded-up share and minAnzStringsProMPPTracker(0), then falls to 1.
                    ' That start times the tracker count is at least li_Strings, so the first pass
                    ' uses up all strings unless it stops early. For example, 7 strings on 3
                    ' trackers give 3, 3 and 1.
                    For li_StringsProMPPTracker As Integer = CInt(Math.Max(Math.Ceiling(li_Strings / li_Grenzen.Wechselrichter.ListMPPTracker.Count), li_Grenzen.minAnzStringsProMPPTracker(0))) To 1 Step -1
                        For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                            ' An empty remainder ends a pass only when checked at tracker 0.
                            ' Within a pass, trackers after the last string are still recorded,
                            ' with zero strings.
                            If li_RestStrings = 0 AndAlso MppTracker = 0 Then
                                Exit For
                            End If

                            If li_Cancel.Cancel = True Then
                                Exit Sub
                            End If

                            Dim li_AnzahlStrings As Integer = 0
                            If li_RestStrings < li_StringsProMPPTracker Then
                                li_AnzahlStrings = li_RestStrings
                            Else
                                li_AnzahlStrings = li_StringsProMPPTracker
                            End If

                            ' A tracker with some strings but fewer than minAnzStrings invalidates
                            ' the candidate. Exit For leaves only the tracker loop, and the
                            ' cleared flag rejects the candidate at the end.
                            If li_AnzahlStrings < li_Grenzen.minAnzStrings AndAlso li_AnzahlStrings > 0 Then
                                li_IstGueltigeVerteilung = False
                                Exit For
                            End If

                            ' Records the tracker's terminal with the common module length. Here
                            ' the tracker index is passed as both the fifth and the sixth
                            ' argument.
                            If li_RestStrings < li_AnzahlStrings Then
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(0)), li_RestStrings, MppTracker, MppTracker, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                                li_RestStrings = 0
                            Else
                                li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(0)), li_AnzahlStrings, MppTracker, MppTracker, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                                li_RestStrings -= li_AnzahlStrings
                            End If

                            If li_Cancel.Cancel = True Then
                                Exit Sub
                            End If
                        Next
                    Next

                    If p_Verschaltungsliste Is Nothing Then
                        p_Verschaltungsliste = New List(Of Verschaltung)
                    End If

                    If li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) >= li_Grenzen.minAnzModuleAmWechselrichter AndAlso _
                       li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= li_Grenzen.maxAnzModuleAmWechselrichter Then
                        If li_IstGueltigeVerteilung = True AndAlso li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) <= li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                           li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) >= li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                           Not li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                           li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule Then

                            'Alle belegten Anschlussklemmen müssen die gleiche Verschaltung haben.
                            Dim li_IstSymmetrisch As Boolean = True
                            ' Compares every pair of terminals, and only where both values are
                            ' non-zero, so empty trackers do not break symmetry. Strings of 2, 2
                            ' and 2 pass, while 3, 3 and 1 fail. A Nothing terminal ends the inner
                            ' loop for that outer terminal.
                            For Each li_Klemme1 As Anschlussklemme.Data In li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen()
                                For Each li_Klemme2 As Anschlussklemme.Data In li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen()
                                    If li_Klemme2 Is Nothing OrElse li_Klemme1 Is Nothing Then
                                        Exit For
                                    End If
                                    If li_Klemme1.AnzahlModuleProString <> 0 AndAlso li_Klemme2.AnzahlModuleProString <> 0 AndAlso _
                                       li_Klemme1.AnzahlModuleProString <> li_Klemme2.AnzahlModuleProString Then
                                        li_IstSymmetrisch = False
                                    End If
                                    If li_Klemme1.AnzahlStrings <> 0 AndAlso li_Klemme2.AnzahlStrings <> 0 AndAlso _
                                       li_Klemme1.AnzahlStrings <> li_Klemme2.AnzahlStrings Then
                                        li_IstSymmetrisch = False
                                    End If
                                Next
                            Next

                            If li_IstSymmetrisch Then
                                p_Verschaltungsliste.Add(li_AktuelleVerschaltung)
                            End If
                        End If
                    End If

                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If li_Cancel.Cancel = True Then
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Verschaltet die Module für den WR mit mehreren MPP-Tracker der Sputnik MT-Serie assymmetrisch
    ''' </summary>
    ''' <param name="p_Verschaltungsliste"></param>
    ''' <param name="p_Verschaltungsgrenzen"></param>
    ''' <param name="p_MaxAnzahlModule"></param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <remarks></remarks>
    Private Sub VerschalteMultiMPPSputnikMTSerieAssymmetrisch(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                                            ByVal p_Verschaltungsgrenzen As Object, _
                                                            ByVal p_MaxAnzahlModule As Integer, _
                                                            ByVal p_Neigung As Double, _
                                                            ByVal p_Ausrichtung As Double, _
                                                            ByVal p_AuslegungCancel As Object)

        ' The asymmetric routine lets each tracker in turn take the largest string count that its
        ' own DC limit and the running total power allow, capped by the strings still left.
        Dim li_Grenzen As TechnischeGrenzen = CType(p_Verschaltungsgrenzen, TechnischeGrenzen)
        Dim li_Cancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel = CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

        Dim li_ModuleProString As Integer
        Dim li_Strings As Integer
        Dim li_strings_pro_MPPTracker As Integer
        Dim liste_ModuleVerteilung As List(Of String)

        For li_ModuleProString = li_Grenzen.maxAnzModuleProString(0) To li_Grenzen.minAnzModuleProString(0) Step -1
            If li_Cancel.Cancel = True Then
                Exit Sub
            End If

            ' Counts down to 0, but the loop ends as soon as the rounded-up share is 0, which
            ' happens only when li_Strings reaches 0. The share is not used otherwise.
            For li_Strings = li_Grenzen.maxAnzStrings To 0 Step -1
                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If

                li_strings_pro_MPPTracker = CInt(Math.Ceiling(li_Strings / li_Grenzen.Wechselrichter.ListMPPTracker.Count))
                If li_strings_pro_MPPTracker = 0 Then
                    Exit For
                End If

                liste_ModuleVerteilung = GetModulVerteilungsMatrix(li_ModuleProString, li_Grenzen.minAnzModuleProString(0), li_Grenzen.Wechselrichter.ListMPPTracker.Count, li_Grenzen.minAnzStrings)

                For Each line In liste_ModuleVerteilung
                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If

                    Dim li_RestStrings As Integer = li_Strings
                    Dim li_AktuelleVerschaltung As New Verschaltung
                    li_AktuelleVerschaltung.Wechselrichter = li_Grenzen.Wechselrichter
                    li_AktuelleVerschaltung.CosPhi_Eingestellt = li_Grenzen.VerschiebungsFaktor
                    li_AktuelleVerschaltung.PVModul = li_Grenzen.PVModul
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        li_AktuelleVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                    End If

                    Dim modulprostring As String() = line.Split(";"c)
                    Dim li_IstGueltigeVerteilung As Boolean = True
                    ' Running sum of the power already placed on earlier trackers. It keeps the
                    ' whole inverter under bezugsleistung times the max ratio.
                    Dim li_LeistungBisher As Double = 0.0

                    For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If

                        'Möglichst viele Strings auf den MPP-Tracker, solange die Leistungsgrenzen eingehalten werden.
                        Dim li_StringsAmMPPTracker As Integer = 0
                        ' Searches downward from the tracker's string limit for the first count
                        ' whose power fits both getPdcMax_W and the remaining inverter budget.
                        ' With 10 modules of 300 W, getPdcMax_W of 7000 W and a limit of 3, 3
                        ' strings (9000 W) fail and 2 strings (6000 W) fit, so the tracker takes
                        ' 2, or fewer if fewer strings remain.
                        For li_AnzahlStrings As Integer = li_Grenzen.maxAnzStringsProMPPTracker(MppTracker) To 0 Step -1
                            If CDbl(CInt(modulprostring(MppTracker)) * li_AnzahlStrings * li_Grenzen.PVModul.Pmpp_W) > WechselrichterController.getPdcMax_W(MppTracker, li_Grenzen.Wechselrichter) OrElse _
                               li_LeistungBisher + CDbl(CInt(modulprostring(MppTracker)) * li_AnzahlStrings * li_Grenzen.PVModul.Pmpp_W) > li_Grenzen.bezugsleistung * li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 Then
                                'Zu groß, einen String weniger versuchen.
                            Else
                                If li_RestStrings < li_AnzahlStrings Then
                                    li_StringsAmMPPTracker = li_RestStrings
                                Else
                                    li_StringsAmMPPTracker = li_AnzahlStrings
                                End If
                                Exit For
                            End If
                        Next

                        ' Re-tests the chosen count against the same two limits. A failure marks
                        ' the candidate invalid and stops the tracker loop.
                        If CDbl(CInt(modulprostring(MppTracker)) * li_StringsAmMPPTracker * li_Grenzen.PVModul.Pmpp_W) > WechselrichterController.getPdcMax_W(MppTracker, li_Grenzen.Wechselrichter) OrElse _
                           li_LeistungBisher + CDbl(CInt(modulprostring(MppTracker)) * li_StringsAmMPPTracker * li_Grenzen.PVModul.Pmpp_W) > li_Grenzen.bezugsleistung * li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 Then
                            li_IstGueltigeVerteilung = False
                            Exit For
                        End If

                        ' Records the terminal with the chosen count and lowers the remainder, so
                        ' the next tracker only sees the strings still left.
                        If li_RestStrings >= li_StringsAmMPPTracker Then
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_StringsAmMPPTracker, MppTracker, MppTracker, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            li_RestStrings -= li_StringsAmMPPTracker
                        ElseIf li_StringsAmMPPTracker > 0 Then
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_StringsAmMPPTracker, MppTracker, MppTracker, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            li_RestStrings = 0
                        ElseIf li_StringsAmMPPTracker = 0 Then
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, 0, li_StringsAmMPPTracker, MppTracker, MppTracker, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)
                            li_RestStrings = 0
                        End If

                        ' Adds this tracker's power to the running sum. After 6000 W on tracker 0
                        ' with a 10000 W budget, tracker 1 may take at most 4000 W.
                        li_LeistungBisher += CDbl(CInt(modulprostring(MppTracker)) * li_StringsAmMPPTracker * li_Grenzen.PVModul.Pmpp_W)

                        If li_Cancel.Cancel = True Then
                            Exit Sub
                        End If
                    Next

                    If p_Verschaltungsliste Is Nothing Then
                        p_Verschaltungsliste = New List(Of Verschaltung)
                    End If

                    ' Same acceptance order as the other routines. Because the budget above only
                    ' caps the top, the min ratio is enforced only here.
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) >= li_Grenzen.minAnzModuleAmWechselrichter AndAlso _
                       li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= li_Grenzen.maxAnzModuleAmWechselrichter Then
                        If li_IstGueltigeVerteilung = True AndAlso li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) <= li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                           li_AktuelleVerschaltung.getGesamtPVLeistung_W(True) >= li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 * li_Grenzen.bezugsleistung AndAlso _
                           Not li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                           li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule Then
                            p_Verschaltungsliste.Add(li_AktuelleVerschaltung)
                        End If
                    End If

                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If li_Cancel.Cancel = True Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Verschaltet die Module für den WR mit mehreren MPP-Tracker des Typs Sunny Tripower
    ''' </summary>
    ''' <param name="p_Verschaltungsliste"></param>
    ''' <param name="p_Verschaltungsgrenzen"></param>
    ''' <param name="p_MaxAnzahlModule"></param>
    ''' <param name="p_Neigung"></param>
    ''' <param name="p_Ausrichtung"></param>
    ''' <param name="p_AuslegungCancel"></param>
    ''' <remarks></remarks>
    Private Sub VerschalteMultiMPPSMATP(ByRef p_Verschaltungsliste As List(Of Verschaltung), _
                                        ByVal p_Verschaltungsgrenzen As Object, _
                                        ByVal p_MaxAnzahlModule As Integer, _
                                        ByVal p_Neigung As Double, _
                                        ByVal p_Ausrichtung As Double, _
                                        ByVal p_AuslegungCancel As Object)

        ' This two-tracker routine works per module length and string count. It takes a split of
        ' module lengths, asks GetStringVerteilungsMatrixSMATP how the strings fall onto the two
        ' trackers, and keeps the layout when total power and module limits hold.
        Dim li_Grenzen As TechnischeGrenzen = CType(p_Verschaltungsgrenzen, TechnischeGrenzen)
        Dim li_Cancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel = CType(p_AuslegungCancel, Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

        Dim li_ModuleProString As Integer
        Dim li_MaxStrings As Integer
        Dim li_Strings As Integer
        Dim liste_ModuleVerteilung As List(Of String)

        For li_ModuleProString = li_Grenzen.maxAnzModuleProString(0) To li_Grenzen.minAnzModuleProString(0) Step -1
            If li_Cancel.Cancel = True Then
                Exit Sub
            End If

            ' The upper string bound is the sum of the first two per-tracker limits, so the limits
            ' array needs at least two entries. Limits of 3 and 3 start the count at 6.
            li_MaxStrings = li_Grenzen.maxAnzStringsProMPPTracker(0) + li_Grenzen.maxAnzStringsProMPPTracker(1)

            For li_Strings = li_MaxStrings To li_Grenzen.minAnzStrings Step -1
                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If

                ' Split list as in the other routines; it does not depend on li_Strings.
                liste_ModuleVerteilung = GetModulVerteilungsMatrix(li_ModuleProString, li_Grenzen.minAnzModuleProString(0), li_Grenzen.Wechselrichter.ListMPPTracker.Count, li_Grenzen.minAnzStrings)

                For Each line In liste_ModuleVerteilung
                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If

                    Dim modulprostring As String() = line.Split(";"c)

                    'Prüfen, ob alle MPP-Tracker die gleiche Stranglänge haben.
                    Dim li_StranglaengeGleich As Boolean = True
                    Dim li_ErsteStranglaenge As Integer = 0
                    ' "12;12" keeps the flag True and "12;11" clears it. The flag changes how
                    ' exactly two strings are split.
                    For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                        If MppTracker = 0 Then
                            li_ErsteStranglaenge = CInt(modulprostring(MppTracker))
                        ElseIf CInt(modulprostring(MppTracker)) <> li_ErsteStranglaenge Then
                            li_StranglaengeGleich = False
                        End If
                    Next

                    ' The string split depends on the string count, the per-tracker limits, the
                    ' tracker count, the first tracker's AnzahlAnschlussklemmen and the
                    ' equal-length flag.
                    Dim li_StringVerteilung As List(Of Integer) = GetStringVerteilungsMatrixSMATP(li_Strings, li_Grenzen.maxAnzStringsProMPPTracker, li_Grenzen.Wechselrichter.ListMPPTracker.Count, li_Grenzen.Wechselrichter.ListMPPTracker(0).AnzahlAnschlussklemmen, li_StranglaengeGleich)
                    ' The split function returns either no entries or exactly two. Candidates are
                    ' therefore skipped when it returns none, and always skipped for inverters
                    ' with more than two trackers.
                    If li_StringVerteilung.Count < li_Grenzen.Wechselrichter.ListMPPTracker.Count Then
                        Continue For
                    End If

                    Dim li_AktuelleVerschaltung As New Verschaltung
                    li_AktuelleVerschaltung.Wechselrichter = li_Grenzen.Wechselrichter
                    li_AktuelleVerschaltung.CosPhi_Eingestellt = li_Grenzen.VerschiebungsFaktor
                    li_AktuelleVerschaltung.PVModul = li_Grenzen.PVModul
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        li_AktuelleVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()
                    End If

                    ' Starts False and becomes True only when the total power lies inside the
                    ' ratio window. Otherwise no terminals are recorded.
                    Dim li_IstGueltigeVerteilung As Boolean = False
                    Dim li_LeistungDerModule As Double = li_Grenzen.bezugsleistung
                    Dim li_AnzahlModule As Integer = 0

                    For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                        ' Total modules, e.g. "12;12" with 3 and 2 strings gives 12 * 3 + 12 * 2 =
                        ' 60.
                        li_AnzahlModule += CInt(modulprostring(MppTracker)) * li_StringVerteilung(MppTracker)
                    Next

                    ' Power window for the whole inverter: 60 modules of 300 W give 18000 W. With
                    ' bezugsleistung 15000 W, max 120 % allows exactly 18000 W, so the layout
                    ' passes, and min 80 % requires at least 12000 W.
                    If CDbl(li_AnzahlModule * li_Grenzen.PVModul.Pmpp_W) <= li_LeistungDerModule * li_Grenzen.maxLeistungsverhaeltnis_prozent / 100.0 AndAlso _
                       CDbl(li_AnzahlModule * li_Grenzen.PVModul.Pmpp_W) >= li_LeistungDerModule * li_Grenzen.minLeistungsverhaeltnis_prozent / 100.0 Then
                        li_IstGueltigeVerteilung = True

                        For MppTracker As Integer = 0 To li_Grenzen.Wechselrichter.ListMPPTracker.Count - 1
                            If li_Cancel.Cancel = True Then
                                Exit Sub
                            End If

                            ' Each tracker's terminal gets its split module length and the string
                            ' count from the split list.
                            li_AktuelleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(li_Grenzen.Wechselrichter), MppTracker, CInt(modulprostring(MppTracker)), li_StringVerteilung(MppTracker), MppTracker, 0, p_Neigung, p_Ausrichtung, li_Grenzen.PVModul)

                            If li_Cancel.Cancel = True Then
                                Exit Sub
                            End If
                        Next
                    End If

                    If p_Verschaltungsliste Is Nothing Then
                        p_Verschaltungsliste = New List(Of Verschaltung)
                    End If

                    ' Final acceptance requires a module total inside the inverter window, at most
                    ' p_MaxAnzahlModule modules, and the power check above. An unfilled candidate
                    ' is refused through the flag.
                    If li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) >= li_Grenzen.minAnzModuleAmWechselrichter AndAlso _
                       li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= li_Grenzen.maxAnzModuleAmWechselrichter AndAlso _
                       Not li_AktuelleVerschaltung.ArrAnschlussklemmen Is Nothing AndAlso _
                       li_AktuelleVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) <= p_MaxAnzahlModule AndAlso _
                       li_IstGueltigeVerteilung = True Then
                        p_Verschaltungsliste.Add(li_AktuelleVerschaltung)
                    End If

                    If li_Cancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If li_Cancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If li_Cancel.Cancel = True Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gibt eine Liste mit einer Verteilung der Anzahl Module pro String auf die MPP-Tracker zurück.
    ''' </summary>
    ''' <param name="p_MaxAnzahl"></param>
    ''' <param name="p_MinAnzahl"></param>
    ''' <param name="p_AnzahlMppT"></param>
    ''' <param name="p_MinAnzahlStrings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetModulVerteilungsMatrix(ByVal p_MaxAnzahl As Integer, _
                                               ByVal p_MinAnzahl As Integer, _
                                               ByVal p_AnzahlMppT As Integer, _
                                               ByVal p_MinAnzahlStrings As Integer) As List(Of String)

        ' Builds the candidate module counts per string for each MPP tracker as text, one number
        ' per tracker joined with ";", with each entry listed only once. For one tracker the
        ' entries are the plain numbers from p_MaxAnzahl down to p_MinAnzahl. Otherwise the equal
        ' distributions come first, from max down to min. For two trackers every pair in the range
        ' follows, then the step-down phases run. Example for max 11, min 10 and three trackers:
        ' "11;11;11", "10;10;10", "11;11;10", "11;10;11", "10;11;11", "11;10;10".
        Dim strReturn As String
        ' Working array holding one current module length per tracker. The phases below change it
        ' in place and turn each state into ';'-joined text.
        Dim ArrIntMatrix As Integer()
        Dim li_Counter As Integer
        Dim li_storeCounter As Integer
        Dim li_Zaehler As Integer
        Dim li_Durchlaeufe As Integer
        Dim li_laengeArr As Integer

        Dim liste_ModulVerteilung As New List(Of String)

        ReDim ArrIntMatrix(0 To p_AnzahlMppT - 1)

        ' li_Counter is the width of the length range, so 11 and 10 give 1. li_laengeArr is the
        ' last tracker's index, and li_storeCounter the one before it, which the final phase uses.
        li_Counter = p_MaxAnzahl - p_MinAnzahl
        li_laengeArr = p_AnzahlMppT - 1
        li_storeCounter = li_laengeArr - 1
        strReturn = String.Empty

        If p_AnzahlMppT = 1 Then
            'Bei nur einem MPP-Tracker reicht eine Schleife
            For li_Durchlaeufe = p_MaxAnzahl To p_MinAnzahl Step -1
                liste_ModulVerteilung.Add(li_Durchlaeufe.ToString)
            Next

            Return liste_ModulVerteilung
        End If

        ' Equal phase: with max 12, min 10 and two trackers it produces "12;12", "11;11" and
        ' "10;10" and leaves the array at the minimum.
        li_Durchlaeufe = p_MaxAnzahl - p_MinAnzahl

        'Gleiche Verteilung für alle MPP-Tracker
        For li_Zaehler = 0 To li_Durchlaeufe
            strReturn = String.Empty
            Dim li_Wert As Integer = p_MaxAnzahl - li_Zaehler

            ' Every tracker is set to the same length before the text is built.
            For MPP As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                ArrIntMatrix(MPP) = li_Wert
            Next

            For MPP As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                strReturn &= ArrIntMatrix(MPP).ToString()
                If MPP <> ArrIntMatrix.GetLength(0) - 1 Then
                    strReturn &= ";"
                End If
            Next

            If Not liste_ModulVerteilung.Contains(strReturn) Then
                liste_ModulVerteilung.Add(strReturn)
            End If
        Next

        ' For two trackers every ordered pair from min to max is added, with the first value
        ' ascending. With 10 and 11 this appends "10;11" and "11;10" after the equal entries.
        ' getZahlenlisteVonBis returns Nothing when min exceeds max, so this phase needs
        ' p_MinAnzahl <= p_MaxAnzahl.
        If p_AnzahlMppT = 2 Then
            'Bei zwei MPP-Trackern alle Kombinationen
            For Each item1 In getZahlenlisteVonBis(p_MinAnzahl, p_MaxAnzahl)

                strReturn = String.Empty

                For Each item2 In getZahlenlisteVonBis(p_MinAnzahl, p_MaxAnzahl)

                    strReturn = CStr(item1) & ";" & CStr(item2)
                    If Not liste_ModulVerteilung.Contains(strReturn) Then
                        liste_ModulVerteilung.Add(strReturn)
                    End If

                Next
            Next
        End If

        ' With a single length no entry can differ from the equal one, so the list is complete.
        If p_MaxAnzahl = p_MinAnzahl Then
            Return liste_ModulVerteilung
        End If

        strReturn = String.Empty
        li_Zaehler = 0
        ' Step-down phase: for each offset li_Zaehler from 0 to li_Counter, trackers whose value
        ' minus the offset stays at or above the minimum are set to max minus the offset. Then
        ' each tracker, from last to first, is lowered step by step toward the minimum, and each
        ' state is recorded.
        Do
            For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                If ArrIntMatrix(i) - li_Zaehler >= p_MinAnzahl Then
                    ArrIntMatrix(i) = p_MaxAnzahl - li_Zaehler
                End If
            Next

            For j As Integer = ArrIntMatrix.GetLength(0) - 1 To 0 Step -1

                For k As Integer = 1 To li_Counter
                    'Ist ein Wert bei diesem MPPTracker noch größer als der Min-Wert, dann um 1 verringern.
                    If ArrIntMatrix(j) <= p_MinAnzahl Then
                        Exit For
                    End If

                    ' One step lower for this tracker, recorded before the next step.
                    ArrIntMatrix(j) = ArrIntMatrix(j) - 1

                    For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                        strReturn &= ArrIntMatrix(i).ToString()
                        If i <> ArrIntMatrix.GetLength(0) - 1 Then
                            strReturn &= ";"
                        End If
                    Next

                    If Not liste_ModulVerteilung.Contains(strReturn) Then
                        liste_ModulVerteilung.Add(strReturn)
                    End If
                    strReturn = String.Empty
                Next

                ' After lowering one tracker, the array is reset to the offset level unless every
                ' entry sits at the minimum. In that case, while the offset is still in range, all
                ' entries return to the maximum. For max 11, min 10 and offset 0, lowering the
                ' last tracker gives "11;11;10", the reset restores "11;11;11", and the middle
                ' tracker then gives "11;10;11".
                If Not arrCheckerFuerModulvereilungsmatrix(ArrIntMatrix, p_MinAnzahl) Then

                    For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                        If ArrIntMatrix(i) - li_Zaehler >= p_MinAnzahl Then
                            ArrIntMatrix(i) = p_MaxAnzahl - li_Zaehler
                        End If
                    Next

                    For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                        strReturn &= ArrIntMatrix(i).ToString()
                        If i <> ArrIntMatrix.GetLength(0) - 1 Then
                            strReturn &= ";"
                        End If
                    Next

                    If Not liste_ModulVerteilung.Contains(strReturn) Then
                        liste_ModulVerteilung.Add(strReturn)
                    End If
                    strReturn = String.Empty

                ElseIf li_Zaehler <= li_Counter Then
                    'Alle MPP-Tracker wieder auf den Maximalwert setzen
                    For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                        ArrIntMatrix(i) = p_MaxAnzahl
                    Next
                End If
            Next
            li_Zaehler += 1
        Loop Until li_Zaehler > li_Counter

        ' The final phase starts with all trackers at the maximum.
        For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
            ArrIntMatrix(i) = p_MaxAnzahl
        Next

        Do
            'Den letzten MPP-Tracker bis zum Minimalwert verringern
            For Counter As Integer = 0 To li_Counter
                If ArrIntMatrix(li_laengeArr) = p_MinAnzahl Then
                    Exit For
                End If

                ArrIntMatrix(li_laengeArr) -= 1

                strReturn = String.Empty
                For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                    strReturn &= ArrIntMatrix(i).ToString()
                    If i <> ArrIntMatrix.GetLength(0) - 1 Then
                        strReturn &= ";"
                    End If
                Next

                If Not liste_ModulVerteilung.Contains(strReturn) Then
                    liste_ModulVerteilung.Add(strReturn)
                End If
            Next

            'Einen vorderen MPP-Tracker verringern und den letzten daran angleichen
            ArrIntMatrix(li_storeCounter) -= 1
            ' The lowered front value is copied to the last tracker. In the three-tracker example
            ' with 11 and 10 this yields "11;10;10".
            ArrIntMatrix(li_laengeArr) = ArrIntMatrix(li_storeCounter)
            ' li_storeCounter walks from the second-to-last index down to 1 and then wraps. For
            ' two trackers it starts at 0 and stays there, so the first tracker is lowered and
            ' copied to the second.
            li_storeCounter -= 1
            If li_storeCounter <= 0 Then
                li_storeCounter = li_laengeArr - 1
            End If

            strReturn = String.Empty
            For i As Integer = 0 To ArrIntMatrix.GetLength(0) - 1
                strReturn &= ArrIntMatrix(i).ToString()
                If i <> ArrIntMatrix.GetLength(0) - 1 Then
                    strReturn &= ";"
                End If
            Next

            ' The phase repeats until the value at index 1 has reached p_MinAnzahl. With three
            ' trackers index 1 is the only front index lowered, so it runs one round per unit of
            ' the length range.
            If Not liste_ModulVerteilung.Contains(strReturn) Then
                liste_ModulVerteilung.Add(strReturn)
            End If

        Loop While ArrIntMatrix(1) <> p_MinAnzahl

        ' Callers try entries in list order, so within each string count the layouts with equal,
        ' longer strings are generated first.
        Return liste_ModulVerteilung

    End Function

    ''' <summary>
    ''' Gibt eine Liste aller Zahlen von p_minAnzahl bis p_maxAnzhal zurück.
    ''' </summary>
    ''' <param name="p_minAnzahl"></param>
    ''' <param name="p_maxAnzhal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getZahlenlisteVonBis(ByVal p_minAnzahl As Integer, ByVal p_maxAnzhal As Integer) As List(Of Integer)
        ' Returns Nothing, not an empty list, when the bounds are reversed. A caller that loops
        ' over the result with For Each needs min <= max.
        If p_minAnzahl > p_maxAnzhal Then
            Return Nothing
        End If
        Dim l_returnList As New List(Of Integer)

        ' The list is ascending and inclusive: 10 and 12 give 10, 11 and 12, and equal bounds give
        ' a single value.
        For l_akt_Zahl As Integer = p_minAnzahl To p_maxAnzhal
            l_returnList.Add(l_akt_Zahl)
        Next

        Return l_returnList
    End Function

    ''' <summary>
    ''' Prüft, ob alle Werte der Matrix dem Mindestwert entsprechen.
    ''' </summary>
    Private Function arrCheckerFuerModulvereilungsmatrix(ByVal p_Arr As Object, ByVal p_minanzahl As Integer) As Boolean

        Dim Returnvalue As Boolean
        Dim li_MinOne As Integer

        Returnvalue = True

        ' Arrays with zero or one entry count as matching whatever their value. Longer arrays
        ' match only when every entry equals p_minanzahl. The cast requires p_Arr to be an Integer
        ' array.
        If CType(p_Arr, Integer()).GetLength(0) > 1 Then
            For li_MinOne = 0 To CType(p_Arr, Integer()).GetLength(0) - 1
                If CType(p_Arr, Integer())(li_MinOne) <> p_minanzahl Then
                    'nicht erfüllt.
                    Returnvalue = False
                End If
            Next
        End If

        Return Returnvalue

    End Function

    ''' <summary>
    ''' Ermittelt die Stringverteilung für Sunny-Tripower
    ''' </summary>
    ''' <param name="p_AnzahlStrings">Anzahl der Strings je WR</param>
    ''' <param name="p_MaxAnzStringsProMPPT">Max. Anzahl Strings je MPP-Tracker</param>
    ''' <param name="p_anzahlMPPT">Anzahl MPP-Tracker des WR, z.B. 2</param>
    ''' <param name="p_anzahlASKMPPT1">Anzahl Anschlussklemmen am ersten MPP-Tracker</param>
    ''' <param name="p_StranglaengeGleich">TRUE, wenn alle Strings die gleiche Länge haben</param>
    ''' <returns>
    ''' Die Anzahl der Strings, welche je MPP-Tracker des WR angeschlossen werden.</returns>
    ''' <remarks></remarks>
    Public Function GetStringVerteilungsMatrixSMATP(ByVal p_AnzahlStrings As Integer, _
                                                ByVal p_MaxAnzStringsProMPPT As Object, _
                                                ByVal p_anzahlMPPT As Integer, _
                                                ByVal p_anzahlASKMPPT1 As Integer, _
                                                ByVal p_StranglaengeGleich As Boolean) As List(Of Integer)

        ' Returns two counts, first tracker then second, or no entries at all. Callers check the
        ' count before indexing, and a negative p_AnzahlStrings also gives an empty list.
        Dim list_Verteilung As New List(Of Integer)

        Dim li_ErsterMPPTracker As Integer = 0
        Dim li_zweiterMPPTracker As Integer = 0
        Dim li_akt_MPPTracker_IstErsterMPPTracker As Boolean = False

        ' AndAlso binds tighter than OrElse. This branch therefore runs for more than two strings,
        ' or for exactly two strings of equal length when the first tracker allows at least two.
        ' Two equal-length strings with a first-tracker limit below 2 fall through every branch
        ' and yield an empty list.
        If p_StranglaengeGleich = True AndAlso p_AnzahlStrings = 2 AndAlso CType(p_MaxAnzStringsProMPPT, Integer())(0) >= 2 OrElse _
                p_AnzahlStrings > 2 Then

            'Durchgang je String
            For li_String_Nr As Integer = 1 To p_AnzahlStrings
                'Die Strings teilen sich auf die MPPTracker auf
                If li_String_Nr <= 2 AndAlso CType(p_MaxAnzStringsProMPPT, Integer())(0) > li_ErsterMPPTracker Then
                    li_ErsterMPPTracker += 1
                Else
                    ' From the third string on, the target alternates, starting with the second
                    ' tracker. From the fifth string on, the first tracker is also chosen while it
                    ' holds fewer strings than p_anzahlASKMPPT1. A full target passes the string
                    ' to the other tracker, and when both are full the string is dropped, so the
                    ' sum can fall below p_AnzahlStrings.
                    If li_akt_MPPTracker_IstErsterMPPTracker = True OrElse li_String_Nr > 4 AndAlso li_ErsterMPPTracker < p_anzahlASKMPPT1 Then
                        If CType(p_MaxAnzStringsProMPPT, Integer())(0) > li_ErsterMPPTracker Then
                            li_ErsterMPPTracker += 1
                        ElseIf CType(p_MaxAnzStringsProMPPT, Integer())(1) > li_zweiterMPPTracker Then
                            li_zweiterMPPTracker += 1
                        End If
                    Else
                        If CType(p_MaxAnzStringsProMPPT, Integer())(1) > li_zweiterMPPTracker Then
                            li_zweiterMPPTracker += 1
                        ElseIf CType(p_MaxAnzStringsProMPPT, Integer())(0) > li_ErsterMPPTracker Then
                            li_ErsterMPPTracker += 1
                        End If
                    End If
                    'Abwechselnd auf die MPP-Tracker verteilen
                    li_akt_MPPTracker_IstErsterMPPTracker = Not li_akt_MPPTracker_IstErsterMPPTracker
                End If
            Next

            ' Example with 5 strings, limits 3 and 3, and 2 terminals on the first tracker:
            ' strings 1 and 2 go to the first tracker, 3 to the second, 4 to the first and 5 to
            ' the second, giving 3 and 2.
            list_Verteilung.Add(li_ErsterMPPTracker)
            list_Verteilung.Add(li_zweiterMPPTracker)

        ElseIf p_AnzahlStrings = 1 Then

            ' A single string goes to the first tracker without checking its limit.
            list_Verteilung.Add(1)

            list_Verteilung.Add(0)

        ElseIf p_AnzahlStrings = 0 Then

            ' No strings still yields two zero entries, so the caller does not skip the candidate
            ' for length.
            list_Verteilung.Add(0)

            list_Verteilung.Add(0)

        ElseIf p_StranglaengeGleich = False AndAlso p_AnzahlStrings = 2 Then

            ' Two strings of different lengths are split one per tracker, regardless of the
            ' per-tracker limits.
            list_Verteilung.Add(1)

            list_Verteilung.Add(1)

        End If

        Return list_Verteilung

    End Function

End Module
End Namespace
