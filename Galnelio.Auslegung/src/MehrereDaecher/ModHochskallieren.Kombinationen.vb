' Builds the list of inverter combinations for several roofs at once. It fetches candidate wirings
' through getVerschaltungen and optionally prefilters them. When inverter makers must not be
' mixed, it splits them into groups by maker. For each group it feeds every wiring into a
' shading-options hashtable via fillHashtable, then asks BerechneModulVariation for module-count
' variations over the roof list and scales each variation with a HochskallierenThread, either as
' parallel tasks or one after another. The merged results are filtered, sorted, capped and added
' to one shared DataList, which finally gets IDs and names. Cancellation is checked between all
' long steps, and any exception shows a message box and yields Nothing.
Option Strict Off
Option Explicit On

Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter.DachInfo
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getKombinationen
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.MehrereDaecher.HilfsClassen_Hochskallieren
Imports Galnelio.Auslegung.Module

Namespace MehrereDaecher
    Partial Public Module ModHochskallieren

        ''' <summary>
        ''' Returns Nothing when the parameter object is missing, when the cancel object is missing
        ''' or signals cancel at a checkpoint, when an exception occurs, or when no maker group
        ''' produced a single combination.
        ''' </summary>
        Public Function getKombinationen(ByVal p_UebergabeParameter_getKombinationen As Galnelio.Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getKombinationen) As Galnelio.Auslegung.Kombination.DataList
            ' The Try also covers the parallel tasks, because an exception thrown inside a task
            ' comes back through WaitAll as an AggregateException and ends in the Catch below.
            Try

                If p_UebergabeParameter_getKombinationen Is Nothing Then
                    Return Nothing
                End If

                With p_UebergabeParameter_getKombinationen
                    ' A missing cancel object is treated like an active cancel here, so callers
                    ' must always supply one to get any result.
                    If .m_AuslegungCancel Is Nothing OrElse .m_AuslegungCancel.Cancel() Then
                        Return Nothing
                    End If
                End With

                ' getVerschaltungen gets the inner wiring parameters and the multithreading flag,
                ' and its list is the input for everything that follows.
                With p_UebergabeParameter_getKombinationen
                    ' The wiring part of the parameters is the inner UebergabeParameter_getVerschaltungen
                    ' that UebergabeParameter_getKombinationen forwards to.
                    Dim m_Verschaltungen As List(Of Verschaltung) = getVerschaltungen(p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen, .m_MultiThreadHochskallieren)

                    With p_UebergabeParameter_getKombinationen
                        ' Checked again after getVerschaltungen, which can run long, before any
                        ' prefiltering or grouping work starts.
                        If .m_AuslegungCancel Is Nothing OrElse .m_AuslegungCancel.Cancel() Then
                            Return Nothing
                        End If
                    End With

                    ' KeinFilter keeps the list unchanged, and so does any enum value not listed
                    ' here, since there is no Case Else. The user-defined delegate is applied only
                    ' when one is set; otherwise the list also stays unchanged.
                    Select Case p_UebergabeParameter_getKombinationen.m_VorFilterOption

                        Case Filter.VerschaltungsVorfilter.KeinFilter

                        Case Filter.VerschaltungsVorfilter.NurVerschaltungenMitModulverteilern
                            m_Verschaltungen = Filter.NurVerschaltungenMitModulverteilern(m_Verschaltungen)

                        Case Filter.VerschaltungsVorfilter.NurVerschaltungenMitYSteckern
                            m_Verschaltungen = Filter.NurVerschaltungenMitYSteckern(m_Verschaltungen)

                        Case Filter.VerschaltungsVorfilter.VerschaltungenMitModulverteilernEntpfernen
                            m_Verschaltungen = Filter.VerschaltungenMitModulverteilernEntpfernen(m_Verschaltungen)

                        Case Filter.VerschaltungsVorfilter.VerschaltungenOhnePereferiegeraete
                            m_Verschaltungen = Filter.VerschaltungenOhnePereferiegeraete(m_Verschaltungen)

                        Case Filter.VerschaltungsVorfilter.VerschaltungMitYSteckerEntpfernen
                            m_Verschaltungen = Filter.VerschaltungMitYSteckerEntpfernen(m_Verschaltungen)

                        Case Filter.VerschaltungsVorfilter.Benutzerdefiniert
                            If Not p_UebergabeParameter_getKombinationen.m_Benutzerdefiniert Is Nothing Then
                                m_Verschaltungen = p_UebergabeParameter_getKombinationen.m_Benutzerdefiniert.Invoke(m_Verschaltungen)
                            End If
                    End Select

                    ' Maps the maker key from getKey_HerstellerWR to the wirings of that maker,
                    ' keeping the input order within each list.
                    Dim m_Dictionary_VerschaltungNachWRHersteller As New Dictionary(Of String, List(Of Verschaltung))

                    ' Grouping happens only when mixing is forbidden and the list has entries.
                    ' Example: wirings A (maker X), B (maker Y) and C (maker X) give X -> [A, C]
                    ' and Y -> [B], and each group is later turned into combinations separately.
                    If p_UebergabeParameter_getKombinationen.m_WechselrichterHerstellerNichtMischen AndAlso Not m_Verschaltungen Is Nothing AndAlso m_Verschaltungen.Count > 0 Then


                        For Each verschaltung As Verschaltung In m_Verschaltungen
                            ' Unlike the other checkpoints, a missing cancel object does not stop
                            ' this loop; only an active cancel does.
                            If Not p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing AndAlso p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                getKombinationen = Nothing
                                Exit Function
                            End If

                            ' The first wiring of a maker creates that maker's list; later ones
                            ' are appended to it.
                            If Not m_Dictionary_VerschaltungNachWRHersteller.ContainsKey(verschaltung.getKey_HerstellerWR) Then
                                Dim m_ListeVerschaltungen As New List(Of Verschaltung)
                                m_ListeVerschaltungen.Add(verschaltung)
                                m_Dictionary_VerschaltungNachWRHersteller.Add(verschaltung.getKey_HerstellerWR, m_ListeVerschaltungen)
                            Else
                                m_Dictionary_VerschaltungNachWRHersteller(verschaltung.getKey_HerstellerWR).Add(verschaltung)
                            End If
                        Next verschaltung
                    Else
                        ' hier gibt es nur einen Key, aber Gruppierung nach Key ist bei Wechselrichterherstellern Mischung egal.
                        m_Dictionary_VerschaltungNachWRHersteller.Add(String.Empty, m_Verschaltungen)
                    End If

                    ' Created only when some group yields combinations, so a Nothing return also
                    ' covers the case "nothing found".
                    Dim m_Kombinationen As Galnelio.Auslegung.Kombination.DataList = Nothing

                    If m_Dictionary_VerschaltungNachWRHersteller Is Nothing Then
                        Return Nothing
                    End If

                    ' Each maker group runs the full pipeline on its own, and the results of all
                    ' groups are collected into m_Kombinationen.
                    For Each key_WRHersteller As String In m_Dictionary_VerschaltungNachWRHersteller.Keys

                        ' Starts as Nothing for every group, so shading options built for one
                        ' maker group do not carry over into the next.
                        Dim m_Hashtable_Verschattungsoptionen As Hashtable = Nothing
                        If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                            getKombinationen = Nothing
                            Exit Function
                        End If

                        With p_UebergabeParameter_getKombinationen

                            ''--------------------- fillHashtable -------------------------

                            If m_Verschaltungen Is Nothing Then
                                ' wenn in einer Liste ein Element ist, welches leer ist, kann alsi keine Kombination erstellt werden
                                Continue For
                            End If

                            ' Every wiring of the current group is passed to fillHashtable
                            ' together with the roof list, the shift factor, the design variant
                            ' and the limit for equal module counts in the flat table.
                            For Each einVerschaltungenAnDachgruppeKey As Verschaltung In m_Dictionary_VerschaltungNachWRHersteller(key_WRHersteller)

                                fillHashtable(1,
                                              .m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle,
                                              m_Hashtable_Verschattungsoptionen,
                                              p_UebergabeParameter_getKombinationen.m_ListeDachInfo,
                                              p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_VerschiebungsFaktor,
                                              einVerschaltungenAnDachgruppeKey,
                                              p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_AuselgungsVariante,
                                              p_UebergabeParameter_getKombinationen.m_AuslegungCancel)

                            Next einVerschaltungenAnDachgruppeKey

                            '--------------------- fillHashtable -------------------------

                            If .m_schreibeDebugstringVerschaltungenInFlacherTabelle Then

                                ' Only when requested, the flat table for this group is written
                                ' into the debug string parameter.
                                Galnelio.Auslegung.Module.Debug.schreibeFlacheTabelleMehereDaecherInString(m_Hashtable_Verschattungsoptionen,
                                                                                                                p_UebergabeParameter_getKombinationen.m_ListeDachInfo,
                                                                                                                .m_DebugstringVerschaltungenInFlacherTabelle,
                                                                                                                p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_VerschiebungsFaktor)
                            End If

                            ' Collects the scaled combinations of the current group before the
                            ' external filter, the sorting and the cap are applied.
                            Dim BerechneKombination As Galnelio.Auslegung.Kombination.DataList = Nothing

                            ' Berechne must run before Ergebnis is read. Each entry of Ergebnis is
                            ' one list of DachInfo, that is, one module-count variation over all
                            ' roofs.
                            Dim m_Berechne_Modulvariation As New BerechneModulVariation(.m_ListeDachInfo,
                                                                                        .m_ZuerstNegativeVariation,
                                                                                        .m_AuslegungCancel)

                            m_Berechne_Modulvariation.Berechne()


                            ' Stays False for the first HochskallierenThread only; after the first
                            ' one is built it is set to True, so every later instance receives
                            ' True.
                            Dim multiThreadScope As Boolean = False

                            ' The parallel path is used only when multithreading is requested and
                            ' stopping after the first find is off. Stopping at the first
                            ' non-empty result needs the variations to be scaled one by one in
                            ' order, which the sequential branch does.
                            If Not .m_ModulVariationAbbrechenNachErstenFund AndAlso .m_MultiThreadHochskallieren Then

                                Dim m_ListeHochskallieren As New List(Of HochskallierenThread)
                                Dim hochskallierenTasks As New List(Of Threading.Tasks.Task)

                                ' All HochskallierenThread objects are built first, with a cancel
                                ' check per variation, before any task is started.
                                For Each liste_Dach As List(Of UebergabeParameter.DachInfo) In m_Berechne_Modulvariation.Ergebnis()
                                    If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                        getKombinationen = Nothing
                                        Exit Function
                                    End If

                                    Dim m_HochskallierenThread As New HochskallierenThread(liste_Dach,
                                                                                            .m_PhasenSchieflastACseitigignorieren,
                                                                                            .m_MaximaleSchwelleACSchieflast_kVA,
                                                                                            m_Hashtable_Verschattungsoptionen,
                                                                                            .m_MaxAnzahlWechselrichterDesZweitenTypes,
                                                                                            .m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent,
                                                                                            .m_wieVieleLeistungsverhaeltinsseSchlechter,
                                                                                            .m_MaxAnzahlErgebnisse,
                                                                                            .m_BeachteMaxAnzahlBeiHochskallieren,
                                                                                            p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_VerschiebungsFaktor,
                                                                                            .m_MaxAnzahlErgebnisseProFunktion,
                                                                                            .m_ProzentualeAbweichungEinzelnerVerschaltungen,
                                                                                            .m_MaxAnazahlSchleifendurchlaeufe,
                                                                                            .m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten,
                                                                                            .m_DachUebergreifendVerschalten,
                                                                                            .m_AuslegungCancel,
                                                                                            .m_MultiThreadHochskallieren,
                                                                                            multiThreadScope,
                                                                                            p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_AuselgungsVariante)

                                    multiThreadScope = True

                                    m_ListeHochskallieren.Add(m_HochskallierenThread)
                                Next liste_Dach

                                For Each m_HochskallierenThread As HochskallierenThread In m_ListeHochskallieren

                                    ' One task per variation. Each task is started at once, and
                                    ' WaitAll blocks until every task has finished before any
                                    ' result is read.
                                    Dim HochskallierenTask As New Threading.Tasks.Task(AddressOf m_HochskallierenThread.Skallieren)

                                    HochskallierenTask.Start()
                                    hochskallierenTasks.Add(HochskallierenTask)

                                Next m_HochskallierenThread
                                Threading.Tasks.Task.WaitAll(hochskallierenTasks.ToArray)

                                ' Results are merged in the order the variations were created, not
                                ' in the order the tasks finished, so the merged list is
                                ' independent of thread timing.
                                For Each m_HochskallierenThread As HochskallierenThread In m_ListeHochskallieren

                                    If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                        getKombinationen = Nothing
                                        Exit Function
                                    End If

                                    If Not m_HochskallierenThread.Ergebnis() Is Nothing AndAlso
                                           Not m_HochskallierenThread.Ergebnis().getKombinationen Is Nothing AndAlso
                                           m_HochskallierenThread.Ergebnis().getKombinationen.Count > 0 Then

                                        ' Created lazily, so a group whose variations all return
                                        ' nothing leaves BerechneKombination as Nothing.
                                        If BerechneKombination Is Nothing Then BerechneKombination = New Galnelio.Auslegung.Kombination.DataList

                                        ' Hochskallierung
                                        For Each tmpKombination As Galnelio.Auslegung.Kombination.Data In m_HochskallierenThread.Ergebnis().getKombinationen
                                            If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                                getKombinationen = Nothing
                                                Exit Function
                                            End If

                                            ' Each combination is added together with its PV
                                            ' module count from getAnzahlPVModule; the sequential
                                            ' branch uses the same call.
                                            BerechneKombination.addKombination(tmpKombination, tmpKombination.getAnzahlPVModule(False), True, 0, False, Nothing)
                                        Next tmpKombination
                                    End If

                                Next m_HochskallierenThread
                            Else

                                ' In the sequential path each variation is scaled directly in the
                                ' calling thread right after its object is built.
                                For Each liste_Dach As List(Of UebergabeParameter.DachInfo) In m_Berechne_Modulvariation.Ergebnis

                                    If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                        getKombinationen = Nothing
                                        Exit Function
                                    End If

                                    Dim m_HochskallierenThread As New HochskallierenThread(liste_Dach,
                                                                                            .m_PhasenSchieflastACseitigignorieren,
                                                                                            .m_MaximaleSchwelleACSchieflast_kVA,
                                                                                            m_Hashtable_Verschattungsoptionen,
                                                                                            .m_MaxAnzahlWechselrichterDesZweitenTypes,
                                                                                            .m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent,
                                                                                            .m_wieVieleLeistungsverhaeltinsseSchlechter,
                                                                                            .m_MaxAnzahlErgebnisse,
                                                                                            .m_BeachteMaxAnzahlBeiHochskallieren,
                                                                                            p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_VerschiebungsFaktor,
                                                                                            .m_MaxAnzahlErgebnisseProFunktion,
                                                                                            .m_ProzentualeAbweichungEinzelnerVerschaltungen,
                                                                                            .m_MaxAnazahlSchleifendurchlaeufe,
                                                                                            .m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten,
                                                                                            .m_DachUebergreifendVerschalten,
                                                                                            .m_AuslegungCancel,
                                                                                            .m_MultiThreadHochskallieren,
                                                                                            multiThreadScope,
                                                                                            p_UebergabeParameter_getKombinationen.Uebergabe_getVerschaltungen.m_AuselgungsVariante)

                                    m_HochskallierenThread.Skallieren()

                                    ' With stop-after-first-find, the result replaces
                                    ' BerechneKombination instead of being merged. Example: if V1
                                    ' yields nothing and V2 yields 3 combinations, the loop ends
                                    ' with those 3 and V3 is never scaled. If no variation yields
                                    ' anything, the result of the last variation examined remains.
                                    If .m_ModulVariationAbbrechenNachErstenFund Then
                                        BerechneKombination = m_HochskallierenThread.Ergebnis()
                                        If Not BerechneKombination Is Nothing AndAlso
                                       Not BerechneKombination.getKombinationen Is Nothing AndAlso
                                       BerechneKombination.getKombinationen.Count > 0 Then
                                            Exit For
                                        End If
                                        Continue For
                                    End If

                                    ' Without stop-after-first-find, every non-empty result is
                                    ' appended to the group list, exactly as in the parallel
                                    ' branch.
                                    If Not m_HochskallierenThread.Ergebnis() Is Nothing AndAlso
                                           Not m_HochskallierenThread.Ergebnis() Is Nothing AndAlso
                                           Not m_HochskallierenThread.Ergebnis().getKombinationen Is Nothing AndAlso
                                           m_HochskallierenThread.Ergebnis().getKombinationen.Count > 0 Then

                                        If BerechneKombination Is Nothing Then BerechneKombination = New Galnelio.Auslegung.Kombination.DataList

                                        ' Hochskallierung
                                        For Each tmpKombination As Galnelio.Auslegung.Kombination.Data In m_HochskallierenThread.Ergebnis().getKombinationen
                                            If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                                getKombinationen = Nothing
                                                Exit Function
                                            End If

                                            BerechneKombination.addKombination(tmpKombination, tmpKombination.getAnzahlPVModule(False), True, 0, False, Nothing)
                                        Next tmpKombination
                                    End If

                                Next liste_Dach

                            End If

                            ' The optional external filter receives the threshold for single-phase
                            ' feed-in and the AC imbalance threshold. It runs only on a non-empty
                            ' list, and its return value replaces the list, so it may come back as
                            ' Nothing or empty, which the next check handles.
                            If Not BerechneKombination Is Nothing AndAlso
                                       Not BerechneKombination.getKombinationen() Is Nothing AndAlso
                                       BerechneKombination.getKombinationen.Count > 0 AndAlso
                                       Not p_UebergabeParameter_getKombinationen.m_FiltereKombination Is Nothing Then

                                BerechneKombination = p_UebergabeParameter_getKombinationen.m_FiltereKombination.Invoke(BerechneKombination, p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleFuerEinPhasigeEinspeisung, p_UebergabeParameter_getKombinationen.m_MaximaleSchwelleACSchieflast_kVA)
                            End If

                            If Not BerechneKombination Is Nothing AndAlso
                               Not BerechneKombination.getKombinationen() Is Nothing AndAlso
                               BerechneKombination.getKombinationen.Count > 0 Then

                                ' The shared result list is created by the first group that still
                                ' has combinations after filtering.
                                If m_Kombinationen Is Nothing Then
                                    m_Kombinationen = New Galnelio.Auslegung.Kombination.DataList
                                End If

                                ' Vorsortierung vor der Begrenzung
                                BerechneKombination.getKombinationen.Sort(AddressOf CompareKombiNachAnzWR)

                                ' The cap applies per maker group. Example: with
                                ' m_MaxAnzahlErgebnisse = 5 and 12 sorted combinations, only
                                ' indices 0 to 4 are added. A value of 0 or less means no cap.
                                If p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse > 0 AndAlso
                                   BerechneKombination.getKombinationen.Count > p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse Then
                                    ' die sortierte DataList kann sofort mit ihren ersten m_MaxAnzahlErgebnisse verwendet werden.

                                    For i_Kombination As Integer = 0 To p_UebergabeParameter_getKombinationen.m_MaxAnzahlErgebnisse - 1
                                        ' Wiring lists are expanded only for combinations that are
                                        ' actually handed on. This capped loop has no per-item
                                        ' cancel check.
                                        If .m_KombinationExpandieren Then
                                            BerechneKombination.getKombination(i_Kombination).ExpandiereVerschaltungsliste()
                                        End If
                                        ' Unlike the merge into BerechneKombination, here the AC
                                        ' imbalance settings are passed, so addKombination gets
                                        ' the phase-imbalance rules for the final list.
                                        m_Kombinationen.addKombination(BerechneKombination.getKombination(i_Kombination), 0, .m_PhasenSchieflastACseitigignorieren, .m_MaximaleSchwelleACSchieflast_kVA, True, Nothing)
                                    Next i_Kombination
                                Else
                                    ' alle neuen Kombinationen werden einzelen geprüft
                                    For Each kombination As Galnelio.Auslegung.Kombination.Data In BerechneKombination.getKombinationen
                                        ' In the uncapped branch every combination is checked for
                                        ' cancel before it is expanded and added.
                                        If p_UebergabeParameter_getKombinationen.m_AuslegungCancel Is Nothing OrElse p_UebergabeParameter_getKombinationen.m_AuslegungCancel.Cancel() Then
                                            getKombinationen = Nothing
                                            Exit Function
                                        End If

                                        If .m_KombinationExpandieren Then
                                            kombination.ExpandiereVerschaltungsliste()
                                        End If

                                        m_Kombinationen.addKombination(kombination, 0, .m_PhasenSchieflastACseitigignorieren, .m_MaximaleSchwelleACSchieflast_kVA, True, Nothing)
                                    Next kombination
                                End If
                            End If

                        End With
                    Next key_WRHersteller

                    ' IDs and names are assigned once, over the combined result of all maker
                    ' groups, and only if at least one combination exists.
                    If Not m_Kombinationen Is Nothing Then
                        SetID_and_Name_kombination(m_Kombinationen)
                    End If

                    ' The combination debug string is written even when m_Kombinationen is
                    ' Nothing; it then receives Nothing.
                    If .m_schreibeDebugstringKombinatonen Then
                        Galnelio.Auslegung.Module.Debug.schreibeKombinationslisteMehereDaecherInString(m_Kombinationen, .m_ListeDachInfo, .m_DebugstringKombinatonen)
                    End If
                    Return m_Kombinationen
                End With
            Catch ex As Exception
                ' The message box shows the exception text, the localized message 980 and the
                ' stack trace. The Nothing return afterwards looks the same to the caller as a
                ' cancel or an empty result.
                MsgBox(ex.Message & Language.Language_Dictionary_Message.GetValue(980) & ex.StackTrace)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Vergleich zweier Verschaltungen nach Wechselrichterleistung im Sinne einer absteigenden Sortierung
        ''' </summary>
        ''' <param name="x">Verschaltung</param>
        ''' <param name="y">Verschaltung</param>
        ''' <remarks>-1 wenn x vor y rangiert, 1 wenn y vor x rangiert, 0 bei Gleichheit</remarks>
        Private Function CompareVerschlatungNachWRLeistung(ByVal x As Object, ByVal y As Object) As Integer
            ' Example: x with 5000 VA and y with 8000 VA gives 1, so y is placed before x and
            ' larger inverters come first.
            If CType(x, Verschaltung).Wechselrichter.PacMax_VA < CType(y, Verschaltung).Wechselrichter.PacMax_VA Then
                Return 1
            ElseIf CType(x, Verschaltung).Wechselrichter.PacMax_VA = CType(y, Verschaltung).Wechselrichter.PacMax_VA Then
                Return 0
            ElseIf CType(x, Verschaltung).Wechselrichter.PacMax_VA > CType(y, Verschaltung).Wechselrichter.PacMax_VA Then
                Return -1
            End If
        End Function

    End Module
End Namespace
