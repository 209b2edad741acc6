' Runs the multi-roof upscaling and gathers partial results from parallel tasks.
' StartHochskalieren checks for cancellation and input, wraps the circuit options from a hashtable
' in a SkalierungsVerwaltung, and then calls either the per-roof routines or the cross-roof
' routines, handing each the same combination list. In the per-roof routine for one circuit type,
' each roof's candidates are paired with the previous roofs' result by the closest power ratio.
' Separately, OnCompleted counts finished tasks and, once m_OpCount is reached, folds the partial
' lists reKombiList1 to reKombiList8 into reKombiList and clears m_NotReady, the flag that Wait
' polls to block until that merge is done.
Namespace MehrereDaecher
Partial Public Module ModHochskallieren

    ''' <summary>
    ''' Every finished task is counted, whatever its end state. The merge below runs once, on the call where
    ''' the count reaches m_OpCount.
    ''' </summary>
    Private Sub OnCompleted(p_Task)
        'Perform required processing here.

        If CType(p_Task, Task).IsCompleted Then
            ' Tasks ending in RanToCompletion, Faulted or Canceled all raise the counter, so the
            ' count reaches m_OpCount once every task has ended.
            m_Counter += 1
        End If

        'check if this is the last andamiento if its true set m_NotReady to false
        If m_Counter = m_OpCount Then
            ' Each partial list is copied only if it exists and holds at least one combination, so
            ' empty or missing task results are skipped without creating anything. The eight
            ' blocks run in fixed order 1 to 8, which fixes the order in which entries reach
            ' reKombiList.
            If reKombiList1 IsNot Nothing AndAlso reKombiList1.getKombinationen IsNot Nothing AndAlso reKombiList1.getKombinationen().Count > 0 Then
                ' reKombiList is created lazily, so it stays Nothing when all eight partial lists
                ' are missing or empty. If it already exists, the new entries are added to
                ' whatever it holds.
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList1.getKombinationen
                    ' Every combination goes through addKombination with its own PV module count
                    ' and the same fixed remaining arguments. This is the same call in all eight
                    ' blocks, so any change to how entries are added must be made in each block.
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                ' The partial field is cleared once its entries have been copied. The next round
                ' of tasks therefore starts from Nothing, and the merged list is the only one
                ' still holding these entries.
                reKombiList1 = Nothing
            End If
            If reKombiList2 IsNot Nothing AndAlso reKombiList2.getKombinationen IsNot Nothing AndAlso reKombiList2.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList2.getKombinationen
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList2 = Nothing
            End If
            If reKombiList3 IsNot Nothing AndAlso reKombiList3.getKombinationen IsNot Nothing AndAlso reKombiList3.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList3.getKombinationen
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList3 = Nothing
            End If
            If reKombiList4 IsNot Nothing AndAlso reKombiList4.getKombinationen IsNot Nothing AndAlso reKombiList4.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList4.getKombinationen()
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList4 = Nothing
            End If
            If reKombiList5 IsNot Nothing AndAlso reKombiList5.getKombinationen IsNot Nothing AndAlso reKombiList5.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList5.getKombinationen()
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList5 = Nothing
            End If
            If reKombiList6 IsNot Nothing AndAlso reKombiList6.getKombinationen IsNot Nothing AndAlso reKombiList6.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList6.getKombinationen
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList6 = Nothing
            End If
            If reKombiList7 IsNot Nothing AndAlso reKombiList7.getKombinationen IsNot Nothing AndAlso reKombiList7.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList7.getKombinationen()
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList7 = Nothing
            End If
            If reKombiList8 IsNot Nothing AndAlso reKombiList8.getKombinationen IsNot Nothing AndAlso reKombiList8.getKombinationen().Count > 0 Then
                If reKombiList Is Nothing Then reKombiList = New Kombination.DataList()
                For Each KO As Kombination.Data In reKombiList8.getKombinationen
                    reKombiList.addKombination(KO, KO.getAnzahlPVModule(False), True, 0, False, Nothing)
                Next
                reKombiList8 = Nothing
            End If

            ' Cleared only after all eight lists have been merged, so a thread blocked in Wait
            ' never sees a half-filled reKombiList.
            m_NotReady = False
        End If
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until OnCompleted has merged all task results. It returns only
    ''' after m_NotReady has been set to False.
    ''' </summary>
    Private Sub Wait()
        While m_NotReady
            ' Polls once per second, so Wait may return up to about one second after the last task
            ' finished.
            Threading.Thread.Sleep(1000)
        End While
    End Sub

    ''' <summary>
    ''' Returns Nothing when cancelled, when the hashtable is missing or empty, or when
    ''' SkalierungsVerwaltung reports that not every roof has a circuit option. Otherwise it returns
    ''' the combination list that the chosen routines filled.
    ''' </summary>
    Private Function StartHochskalieren(ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo), _
                               ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                               ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                               ByVal p_htab As Object, _
                               ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer, _
                               ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
                               ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer, _
                               ByVal p_MaxAnzahlErgebnisse As Integer, _
                               ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean, _
                               ByVal p_VerschiebungsFaktor As Double, _
                               ByVal p_AnzahlKombinationenProFunktion As Integer, _
                               ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double, _
                               ByVal p_MaxAnazahlSchleifendurchlaeufe As Integer, _
                               ByVal p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten As Boolean, _
                               ByVal p_DachUebergreifendVerschalten As Boolean, _
                               ByVal p_AuslegungCancel As Object _
                               ) As Kombination.DataList

        Dim i As Integer = 0
        Dim p_Sum As Integer = 0
        Dim p_AnzahlErgebnisse As Integer = 0
        Dim Enumerator As IDictionaryEnumerator

        Dim StartHochskallierung As String

        'alle kombinationen in diese liste einfügen
        Dim p_KombiList As New Kombination.DataList()

        'wurde Abbruch gedrückt?
        If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then Return Nothing

        ' p_htab must be a Hashtable whose values are Verschaltung objects. Any other type makes
        ' the CType casts below throw.
        If p_htab Is Nothing OrElse CType(p_htab, Hashtable).Count = 0 Then Return Nothing

        Dim liste_verschaltungen As New List(Of Verschaltung)
        Enumerator = CType(p_htab, Hashtable).GetEnumerator
        ' Only the values are collected. Hashtable enumeration order is not defined, so the list
        ' order here is arbitrary until the sort below.
        While Enumerator.MoveNext
            liste_verschaltungen.Add(CType(Enumerator.Value, Verschaltung))
        End While

        Dim SKV As New SkalierungsVerwaltung(liste_verschaltungen)
        ' The roof count passed here is the number of entries in p_ListeDachInfo. A shortfall ends
        ' the run with Nothing before any combination work starts.
        If Not SKV.SindAlleDaecherVerschalten(p_ListeDachInfo.Count) Then Return Nothing
        'jetzt die Liste nach WR Leistung absteigend sortieren
        'das heißt jetzt ist der größte WR als letztes in der Liste
        liste_verschaltungen.Sort(AddressOf CompareVerschlatungNachWRLeistung)

        'wurde Abbruch gedrückt?
        If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then Return Nothing

        ' Builds the key of all roof IDs in list order, joined by ";" with no trailing separator.
        ' For roofs 3, 7 and 9 the key is "3;7;9". The cross-roof routines use it to fetch one
        ' circuit list covering all roofs together.
        StartHochskallierung = String.Empty
        For i = 0 To p_ListeDachInfo.Count - 1
            If p_ListeDachInfo.Count - 1 = i Then
                StartHochskallierung &= p_ListeDachInfo.Item(i).DachID
            Else
                StartHochskallierung &= p_ListeDachInfo.Item(i).DachID & ";"
            End If
        Next

        ' Without cross-roof wiring, the single-circuit case always runs. The two- and
        ' three-circuit cases are added only when the caller allows them.
        If Not p_DachUebergreifendVerschalten Then
            'die daecher einzel versorgen
            'egal ob Zweitdach oder Erstdach 
            VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung( _
                p_ListeDachInfo, _
                p_PhasenSchieflastACseitigignorieren, _
                p_MaximaleSchwelleACSchieflast_kVA, _
                SKV, _
                p_KombiList, _
                p_BeachteMaxAnzahlBeiHochskallieren, _
                p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                p_AnzahlKombinationenProFunktion, _
                p_AuslegungCancel)

            ' The single-circuit routine takes its list ByRef and may have replaced p_KombiList
            ' with a different list or with Nothing. The calls below receive whatever it left
            ' there.
            If p_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten Then
                'Fall 2   2 Verscaltung
                VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung( _
                                     p_ListeDachInfo, _
                                     p_PhasenSchieflastACseitigignorieren, _
                                     p_MaximaleSchwelleACSchieflast_kVA, _
                                     SKV, _
                                     p_KombiList, _
                                     p_BeachteMaxAnzahlBeiHochskallieren, _
                                     p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                                     p_MaxAnzahlWechselrichterDesZweitenTypes, _
                                     p_VerschiebungsFaktor, _
                                     p_AnzahlKombinationenProFunktion, _
                                     p_ProzentualeAbweichungEinzelnerVerschaltungen, _
                                     p_AuslegungCancel)


                'Fall 3 drei verschaltung
                VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung( _
                                                     p_ListeDachInfo, _
                                                     p_PhasenSchieflastACseitigignorieren, _
                                                     p_MaximaleSchwelleACSchieflast_kVA, _
                                                     SKV, _
                                                     p_KombiList, _
                                                     p_BeachteMaxAnzahlBeiHochskallieren, _
                                                     p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                                                     p_wieVieleLeistungsverhaeltinsseSchlechter, _
                                                     p_MaxAnzahlWechselrichterDesZweitenTypes, _
                                                     p_VerschiebungsFaktor, _
                                                     p_AnzahlKombinationenProFunktion, _
                                                     p_AuslegungCancel)

            End If
        Else
            'Dächer übergreifend verschalten
            '1 PV Module Feld mit kleinstem WR (mit String 1) unter Einhaltung der Schieflast verschalten
            verschalteAlleTeilgeneratorenAufEinenWRTyp( _
                                    p_ListeDachInfo, _
                                    p_PhasenSchieflastACseitigignorieren, _
                                    p_MaximaleSchwelleACSchieflast_kVA, _
                                    SKV.getVerschaltungsliste(StartHochskallierung), _
                                    p_KombiList, _
                                    p_BeachteMaxAnzahlBeiHochskallieren, _
                                    p_AnzahlKombinationenProFunktion, _
                                    p_AuslegungCancel)


            '2 Erträge der Dächer aufteilen (kleinsten WR mit String 1 ; zweiten WR mit String 2) unter berücksichtigung eines Verschiebungsfaktors (in die Nähe von 50/50)
            verschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen( _
                                   p_ListeDachInfo, _
                                   p_PhasenSchieflastACseitigignorieren, _
                                   p_MaximaleSchwelleACSchieflast_kVA, _
                                   SKV.getVerschaltungsliste(StartHochskallierung), _
                                   p_KombiList, _
                                   p_VerschiebungsFaktor, _
                                   p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                                   p_AnzahlKombinationenProFunktion, _
                                   p_ProzentualeAbweichungEinzelnerVerschaltungen, _
                                   p_AuslegungCancel)

            '3 Erträge der Dächer aufteilen (kleinsten WR mit String 1 ; zweiten WR mit String 2 ; dritten WR mit String 3) unter berücksichtigung eines Verschiebungsfaktors (in die Nähe von 33/33/33)
            verschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen( _
                                   p_ListeDachInfo, _
                                   p_PhasenSchieflastACseitigignorieren, _
                                   p_MaximaleSchwelleACSchieflast_kVA, _
                                   SKV.getVerschaltungsliste(StartHochskallierung), _
                                   p_KombiList, _
                                   p_VerschiebungsFaktor, _
                                   p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                                   p_AnzahlKombinationenProFunktion, _
                                   p_ProzentualeAbweichungEinzelnerVerschaltungen, _
                                   p_MaxAnazahlSchleifendurchlaeufe, _
                                   p_AuslegungCancel)

            '4 Erträge der Dächer aufteilen (kleinsten WR mit String 1 ; zweiten WR mit String 2) unter berücksichtigung des verbleibendem Sringplatzes im ersten Dach
            verschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen( _
                p_ListeDachInfo, _
                p_PhasenSchieflastACseitigignorieren, _
                p_MaximaleSchwelleACSchieflast_kVA, _
                SKV, _
                p_KombiList, _
                p_VerschiebungsFaktor, _
                p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                p_AnzahlKombinationenProFunktion, _
                p_ProzentualeAbweichungEinzelnerVerschaltungen, _
                p_AuslegungCancel)


            '5 Erträge der Dächer aufteilen (kleinsten WR mit String 1 ; zweiten WR mit String 2 ; dritten WR mit String 3) unter berücksichtigung des verbleibendem Sringplatzes im ersten Dach
            verschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen( _
                                                p_ListeDachInfo, _
                                                p_PhasenSchieflastACseitigignorieren, _
                                                p_MaximaleSchwelleACSchieflast_kVA, _
                                                SKV, _
                                                p_KombiList, _
                                                p_VerschiebungsFaktor, _
                                                p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                                                p_AnzahlKombinationenProFunktion, _
                                                p_ProzentualeAbweichungEinzelnerVerschaltungen, _
                                                p_MaxAnazahlSchleifendurchlaeufe, _
                                                p_AuslegungCancel)

        End If

        p_Sum += p_AnzahlErgebnisse

        ' Can be Nothing when the single-circuit routine found no match for some roof and no later
        ' routine supplied a new list.
        Return p_KombiList
    End Function

    ''' <summary>
    ''' Combines one circuit option per roof into multi-roof combinations, roof by roof. Each step
    ''' keeps at most one merged entry per previous combination, so the result never holds more
    ''' entries than the first productive roof produced. r_KombiList is replaced rather than filled:
    ''' it ends up pointing to the latest merged list, or to Nothing when a roof has no candidates
    ''' or no pairing survives.
    ''' </summary>
    Private Sub VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung(ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo), _
                               ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                               ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                               ByVal p_SKV As Object, _
                               ByRef r_KombiList As Kombination.DataList, _
                               ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean, _
                               ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
                               ByVal p_AnzahlKombinationenProFunktion As Integer, _
                               ByVal p_AuslegungCancel As Object)

        If p_SKV Is Nothing Then Return

        'hat jedes Dach eine Verschaltungsliste?
        For i As Integer = 0 To p_ListeDachInfo.Count - 1
            ' Any roof without a circuit list, looked up by its DachID text, aborts the routine
            ' and leaves r_KombiList unchanged.
            If CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(p_ListeDachInfo.Item(i).DachID.ToString()) Is Nothing Then Return
        Next

        Dim bisherigeListe As Kombination.DataList = Nothing

        For j As Integer = 0 To p_ListeDachInfo.Count - 1
            ' Each roof gets a fresh list, so candidates from different roofs never mix before the
            ' pairing step.
            Dim dachListe As New Kombination.DataList()
            ' The second argument is the constant True, so p_PhasenSchieflastACseitigignorieren is
            ' not forwarded. Each roof is sized on its own module count, AnzahlModule.
            verschalteModulanzahlAufEinenWRTyp( _
                p_ListeDachInfo.Item(j).AnzahlModule, _
                True, _
                p_MaximaleSchwelleACSchieflast_kVA, _
                CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(p_ListeDachInfo.Item(j).DachID.ToString()), _
                dachListe, _
                p_BeachteMaxAnzahlBeiHochskallieren, _
                p_AnzahlKombinationenProFunktion, _
                p_AuslegungCancel)

            If dachListe IsNot Nothing AndAlso dachListe.getKombinationen() IsNot Nothing AndAlso dachListe.getKombinationen().Count > 0 Then
                If bisherigeListe Is Nothing Then
                    ' The first roof that yields candidates becomes the starting result as is,
                    ' without any pairing.
                    bisherigeListe = dachListe
                    r_KombiList = bisherigeListe
                Else
                    Dim neueListe As New Kombination.DataList()
                    ' For every combination so far, the code searches the current roof's
                    ' candidates for the one whose power ratio is closest, among those within the
                    ' allowed difference. Candidates equal to the previous combination are
                    ' skipped.
                    For Each bisherigeKombi As Kombination.Data In bisherigeListe.getKombinationen()
                        Dim besteKombi As Kombination.Data = Nothing
                        For Each dachKombi As Kombination.Data In dachListe.getKombinationen()
                            If Not Kombination.Data.Equals(bisherigeKombi, dachKombi) Then
                                Dim differenz As Double = Math.Abs(bisherigeKombi.getLeistungsverhaeltnis_prozent(True, True, 1) - dachKombi.getLeistungsverhaeltnis_prozent(True, True, 1))
                                ' Candidates outside the allowed difference are never chosen. With
                                ' a limit of 5 and a previous ratio of 95 %, a candidate at 89 %
                                ' (difference 6) is ignored.
                                If differenz <= p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent Then
                                    If besteKombi Is Nothing Then
                                        besteKombi = dachKombi
                                    ElseIf differenz < Math.Abs(bisherigeKombi.getLeistungsverhaeltnis_prozent(True, True, 1) - besteKombi.getLeistungsverhaeltnis_prozent(True, True, 1)) Then
                                        differenz = Math.Abs(bisherigeKombi.getLeistungsverhaeltnis_prozent(True, True, 1) - besteKombi.getLeistungsverhaeltnis_prozent(True, True, 1))
                                        besteKombi = dachKombi
                                    End If
                                End If
                            End If
                        Next

                        ' Previous combinations with no partner within the limit are dropped from
                        ' the next result instead of being carried forward unpaired.
                        If besteKombi IsNot Nothing Then
                            Dim neueKombi As New Kombination.Data()
                            ' The merged combination holds the previous circuits followed by the
                            ' chosen roof's circuits. Each range is added together with its own
                            ' repeat counts from m_listVerschaltungenWieOft.
                            neueKombi.addVerschaltungRange(bisherigeKombi.getVerschaltungen(False), bisherigeKombi.m_listVerschaltungenWieOft)
                            neueKombi.addVerschaltungRange(besteKombi.getVerschaltungen(False), besteKombi.m_listVerschaltungenWieOft)
                            neueListe.addKombination(neueKombi)
                        End If
                    Next

                    ' When no previous combination found a partner on this roof, the whole result
                    ' is discarded and later roofs are not processed.
                    If neueListe IsNot Nothing AndAlso neueListe.getKombinationen() IsNot Nothing AndAlso neueListe.getKombinationen().Count > 0 Then
                        bisherigeListe = neueListe
                        r_KombiList = bisherigeListe
                    Else
                        r_KombiList = Nothing
                        Return
                    End If
                End If
            Else
                ' Any roof that yields no candidates at all, including the first one, ends the
                ' routine with r_KombiList set to Nothing.
                r_KombiList = Nothing
                Exit For
            End If
        Next
    End Sub

End Module
End Namespace
