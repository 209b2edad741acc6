' Builds inverter combinations that split the modules of several roofs among three circuits, and
' adds each accepted trio to the DataList passed ByRef. Both searchers pick a first circuit that
' spans every roof and count its copies down from the largest number all roofs can hold. They then
' take a second circuit from candidates filtered in three passes, count it down the same way, and
' hand the per-roof remainders to findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt to
' choose the third. The unsymmetric searcher draws its lists from a SkalierungsVerwaltung by key
' and lets later circuits leave out roofs with nothing left. The symmetric searcher works from one
' list and requires modules to remain on every roof after each of the first two circuits. Both
' stop on cancellation, on a loop-count limit or on reaching the requested number of combinations,
' and after each success they move on to the next first circuit.
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.MehrereDaecher.GeneratorverschaltungHelfer
Imports Galnelio.Berechnung
Imports Galnelio.Interface
Imports Galnelio.Typ

Namespace MehrereDaecher
Partial Public Module ModHochskallieren

    ''' <summary>
    ''' Returns how many combinations were added to r_KombiList, or 0 when p_SKV is Nothing.
    ''' p_AuslegungCancel must hold an UebergabeParameter.AuslegungCancel, because it is cast and
    ''' its Cancel flag is read at entry and inside the loops. A cancel seen after some combinations
    ''' were added still returns 0, and those combinations stay in r_KombiList.
    ''' </summary>
    Private Function verschalteAlleTeilgeneratorenUnSymetrischAufDreiWRTypen(
                            ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo),
                            ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                            ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                            ByVal p_SKV As Object,
                            ByRef r_KombiList As DataList,
                            ByVal p_VerschiebungsFaktor As Double,
                            ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                            ByVal p_AnzahlKombinationenProFunktion As Integer,
                            ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                            ByVal p_MaxAnazahlSchleifendurchlaeufe As Integer, ByVal p_AuslegungCancel As Object) As Integer

        If p_SKV Is Nothing Then Return 0

        If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then Return 0

        Dim lAnzahlHinzugefuegterKombinationen As Integer = 0
        ' Smallest per-roof copy count for the current first circuit. -1 means no roof has been
        ' measured yet, and the value is reset before each candidate.
        Dim lMinAnzahlModuleWRAlleDaecher_Div As Integer = -1
        ' Set once a trio has been added, so that each enclosing loop exits in turn up to the
        ' first circuit's count loop. It is cleared again at the end of each first circuit.
        Dim lAbbruchAeussereSchleife As Boolean = False

        ' Counts second-circuit candidates tried during the whole call. It is compared with
        ' p_MaxAnazahlSchleifendurchlaeufe only before each first circuit.
        Dim lAnzahlInternerdurchlauefe As Integer = 0
        ' Counts passes of the second circuit's count loop during the whole call. It is checked on
        ' every pass, and once it exceeds the limit the count added so far is returned.
        Dim lAnzahlDurchlaeufeKomplettesSetUmkopiert As Integer = 0

        Dim lAbweichungModulanzahl_Factor As Double
        ' Factor for the lower end of every count-down loop. With
        ' p_ProzentualeAbweichungEinzelnerVerschaltungen at 0.2 the factor is 0.8, so a maximum of
        ' 7 copies is tried down to CInt(5.6) = 6, that is 7 and 6.
        lAbweichungModulanzahl_Factor = 1.0# - p_ProzentualeAbweichungEinzelnerVerschaltungen

        ' Each key of the SkalierungsVerwaltung supplies its own candidate list for the first
        ' circuit. Keys are visited in the order getKeys yields them.
        For Each lKey In CType(p_SKV, SkalierungsVerwaltung).getKeys

            'Verschaltungsliste für aktuellen um eingergiestlle
            Dim lTeilVerschaltungsliste As List(Of Verschaltung) = CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(lKey)

            For lLaufindexDach = 0 To p_ListeDachInfo.Count - 1

                ' After the pass for each roof, only circuits that put at least one module per
                ' copy on that roof remain. The first circuit therefore spans all roofs, and
                ' dividing by its per-copy count later never meets zero. ToList runs the lambda at
                ' once, so it reads the current roof index.
                If Not lTeilVerschaltungsliste Is Nothing Then lTeilVerschaltungsliste = lTeilVerschaltungsliste.Where(Function(Verschaltung) Verschaltung.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID) > 0).ToList

            Next

            ' A key with no list, or with no circuit covering every roof, adds nothing and the
            ' next key is taken.
            If lTeilVerschaltungsliste Is Nothing OrElse lTeilVerschaltungsliste.Count = 0 Then

            Else 'if teilverschaltungsliste.count = 0 

                For Each r_TypVerschaltung In lTeilVerschaltungsliste

                    ' Because the candidate counter is only tested here, the limit ends the search
                    ' between first circuits, never in the middle of one.
                    If lAnzahlInternerdurchlauefe > p_MaxAnazahlSchleifendurchlaeufe Then
                        Return lAnzahlHinzugefuegterKombinationen
                    End If

                    If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then Return 0

                    ' Reset so that the minimum for this candidate is not bounded by the previous
                    ' one.
                    lMinAnzahlModuleWRAlleDaecher_Div = -1

                    Dim lWRModuleAusreichendVorhanden As Boolean = True

                    '1.Schleife ist Kleinste mulle MOdulanzaul Berechung
                    '2 Schleife Um anzahl Module Alle Daecher zu bekommen und zu speichern
                    For lLaufindexDach = 0 To p_ListeDachInfo.Count - 1

                        Dim lAnzahl_Module_je_Verschaltung_intern_DIV As Integer =
                            r_TypVerschaltung.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID)

                        If lAnzahl_Module_je_Verschaltung_intern_DIV > 0 Then
                            ' Largest whole number of copies this roof can hold. For example, 23
                            ' modules at 4 per copy gives 5. The smallest value over all roofs
                            ' becomes the shared count, because every copy needs its share on each
                            ' roof.
                            Dim lMaxAnzahlVerschaltungen As Integer =
                                Math.Floor(p_ListeDachInfo(lLaufindexDach).AnzahlModule / lAnzahl_Module_je_Verschaltung_intern_DIV)

                            ' A roof too small for even one copy rules out this first circuit.
                            If lMaxAnzahlVerschaltungen = 0 Then

                                lWRModuleAusreichendVorhanden = False
                                Exit For
                            Else
                                If lMinAnzahlModuleWRAlleDaecher_Div < 0 Then lMinAnzahlModuleWRAlleDaecher_Div = lMaxAnzahlVerschaltungen
                                If lMinAnzahlModuleWRAlleDaecher_Div > lMaxAnzahlVerschaltungen Then lMinAnzahlModuleWRAlleDaecher_Div = lMaxAnzahlVerschaltungen

                            End If 'lMaxAnzahlVerschaltungen = 0 Then
                        End If

                    Next

                    'Berechnung
                    If lMinAnzahlModuleWRAlleDaecher_Div > 0 Then

                        If lWRModuleAusreichendVorhanden = True Then

                            ' CInt rounds to the nearest integer, with ties going to the even one.
                            ' A maximum of 5 at factor 0.9 gives 4.5, which rounds to 4, so 5 and
                            ' 4 are tried. A result of 0 is raised to 1 so at least one count is
                            ' tried.
                            Dim lMinAnzahlModuleWRAlleDaecher_MitOffset As Integer = CInt(lMinAnzahlModuleWRAlleDaecher_Div * lAbweichungModulanzahl_Factor)

                            If lMinAnzahlModuleWRAlleDaecher_MitOffset = 0 Then lMinAnzahlModuleWRAlleDaecher_MitOffset = 1

                            ' Tries the shared copy count from the largest downwards, so the first
                            ' circuit takes as many modules as possible before the other two are
                            ' searched.
                            For lAnzahlTeilgeneratoren As Integer = lMinAnzahlModuleWRAlleDaecher_Div To lMinAnzahlModuleWRAlleDaecher_MitOffset Step -1
                                Dim lNettoModuleJeDach As List(Of Integer)

                                Dim lKombinationOK As Boolean = True

                                lNettoModuleJeDach = New List(Of Integer)

                                For lLaufindexDach = 0 To p_ListeDachInfo.Count - 1

                                    Dim lAnzahlModul_je_Verschaltung_intern_DIV As Integer =
                                        r_TypVerschaltung.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID)

                                    ' Modules left on the roof after the first circuit. Since the
                                    ' count never exceeds the per-roof maximum, the remainder
                                    ' stays at zero or above. A zero remainder is accepted here,
                                    ' and later circuits may leave that roof out.
                                    Dim lRestmodulanzahlDach As Integer =
                                            p_ListeDachInfo(lLaufindexDach).AnzahlModule - (lAnzahlModul_je_Verschaltung_intern_DIV * lAnzahlTeilgeneratoren)

                                    If lRestmodulanzahlDach < 0 Then
                                        lKombinationOK = False
                                        lNettoModuleJeDach = New List(Of Integer)
                                        Exit For
                                    End If

                                    lNettoModuleJeDach.Add(p_ListeDachInfo(lLaufindexDach).AnzahlModule - (lAnzahlModul_je_Verschaltung_intern_DIV * lAnzahlTeilgeneratoren))

                                Next

                                If Not lKombinationOK Then

                                Else

                                    ' Every key is searched for the second circuit, including the
                                    ' key that supplied the first.
                                    For Each lKey2 In CType(p_SKV, SkalierungsVerwaltung).getKeys

                                        'Erster WR
                                        Dim lTypWechselrichter1 As String = r_TypVerschaltung.Wechselrichter.Typ
                                        Dim lHerstellerWechselrichter1 As String = r_TypVerschaltung.Wechselrichter.Hersteller

                                        ' Three filter passes are tried in turn. Each starts from
                                        ' the full list of lKey2 and judges candidates with a
                                        ' fresh UnsymetrischeSkalierung built from the current
                                        ' remainders and the roof list.
                                        For i = 1 To 3

                                            Dim lUnsymetrischeSkalierung As New UnsymetrischeSkalierung(lNettoModuleJeDach, p_ListeDachInfo)

                                            Dim lTeilVerschaltungsliste2 As List(Of Verschaltung) = CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(lKey2)

                                            ' The pass predicate is applied once per roof index.
                                            ' The loop stops as soon as no candidate is left.
                                            For lLaufindexDach = 0 To lNettoModuleJeDach.Count - 1

                                                Select Case i
                                                    Case 1
                                                        If Not lTeilVerschaltungsliste2 Is Nothing Then lTeilVerschaltungsliste2 = lTeilVerschaltungsliste2.Where(Function(Verschaltung) lUnsymetrischeSkalierung.inTeilverschaltungMinModul1(Verschaltung)).ToList
                                                    Case 2
                                                        If Not lTeilVerschaltungsliste2 Is Nothing Then lTeilVerschaltungsliste2 = lTeilVerschaltungsliste2.Where(Function(Verschaltung) lUnsymetrischeSkalierung.inTeilverschaltungMinModul2(Verschaltung)).ToList
                                                    Case 3
                                                        If Not lTeilVerschaltungsliste2 Is Nothing Then lTeilVerschaltungsliste2 = lTeilVerschaltungsliste2.Where(Function(Verschaltung) lUnsymetrischeSkalierung.inTeilverschaltungMinModul3(Verschaltung)).ToList
                                                End Select

                                                If lTeilVerschaltungsliste2 Is Nothing OrElse lTeilVerschaltungsliste2.Count = 0 Then
                                                    Exit For
                                                End If
                                            Next

                                            If Not lTeilVerschaltungsliste2 Is Nothing AndAlso lTeilVerschaltungsliste2.Count >= 1 Then

                                                ' Each surviving candidate is tried as the second
                                                ' circuit and counts towards the candidate limit.
                                                For Each r_TypVerschaltung2 In lTeilVerschaltungsliste2

                                                    lAnzahlInternerdurchlauefe = lAnzahlInternerdurchlauefe + 1

                                                    If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then Return 0

                                                    Dim lSSkalierungFertig As Boolean = True

                                                    Dim lInnereMindestmoduleAnzahlModuleVersatzVh As Integer = -1

                                                    '1.Schleife ist Kleinste mulle MOdulanzaul Berechung
                                                    '2 Schleife Um anzahl Module Alle Daecher zu bekommen und zu speichern
                                                    For lLaufindexDach = 0 To lNettoModuleJeDach.Count - 1

                                                        'TEST da auch 0 Ensprechend der Verschaltung vorkommen kann
                                                        Dim lAnzahl_Module_je_Verschaltung_intern_DIV_2 As Integer =
                                                            r_TypVerschaltung2.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID)

                                                        ' A second circuit with no modules on a roof that
                                                        ' still holds modules is rejected. As a result,
                                                        ' every roof with modules left receives part of the
                                                        ' second circuit.
                                                        If lAnzahl_Module_je_Verschaltung_intern_DIV_2 = 0 AndAlso lNettoModuleJeDach(lLaufindexDach) > 0 Then
                                                            lSSkalierungFertig = False
                                                            Exit For
                                                        End If

                                                        If lAnzahl_Module_je_Verschaltung_intern_DIV_2 > 0 Then
                                                            ' As for the first circuit, the smallest whole copy
                                                            ' count over the roofs it covers bounds the second
                                                            ' circuit. For example, remainders of 6 and 0 at 2
                                                            ' and 0 per copy give a maximum of 3, and the empty
                                                            ' roof is left out of the minimum.
                                                            Dim lMaxAnzahlVerschaltungen_2 As Integer = Math.Floor(CDbl(lNettoModuleJeDach(lLaufindexDach)) /
                                                                                                                   CDbl(lAnzahl_Module_je_Verschaltung_intern_DIV_2))
                                                            If lMaxAnzahlVerschaltungen_2 = 0 Then
                                                                lSSkalierungFertig = False
                                                                Exit For
                                                            End If

                                                            If lInnereMindestmoduleAnzahlModuleVersatzVh < 0 Then lInnereMindestmoduleAnzahlModuleVersatzVh = lMaxAnzahlVerschaltungen_2
                                                            If lInnereMindestmoduleAnzahlModuleVersatzVh > lMaxAnzahlVerschaltungen_2 Then lInnereMindestmoduleAnzahlModuleVersatzVh = lMaxAnzahlVerschaltungen_2
                                                        End If
                                                    Next

                                                    'Berechnung
                                                    If lSSkalierungFertig AndAlso lInnereMindestmoduleAnzahlModuleVersatzVh > 0 Then

                                                        ' Same rounding as for the first circuit: a maximum
                                                        ' of 3 at factor 0.5 gives CInt(1.5) = 2, so counts
                                                        ' 3 and 2 are tried.
                                                        Dim lMinAnzahlModuleWRAlleDaecher_Innere_MitOffsetVersatzVh As Integer = CInt(lInnereMindestmoduleAnzahlModuleVersatzVh * lAbweichungModulanzahl_Factor)

                                                        If lMinAnzahlModuleWRAlleDaecher_Innere_MitOffsetVersatzVh = 0 Then lMinAnzahlModuleWRAlleDaecher_Innere_MitOffsetVersatzVh = 1

                                                        ' Counts the second circuit down from its maximum.
                                                        ' Each pass is counted towards the limit checked
                                                        ' just below.
                                                        For lAnzahlTeilgeneratoren_Innere_SkallierungMitVersatz As Integer = lInnereMindestmoduleAnzahlModuleVersatzVh To lMinAnzahlModuleWRAlleDaecher_Innere_MitOffsetVersatzVh Step -1

                                                            lAnzahlDurchlaeufeKomplettesSetUmkopiert = lAnzahlDurchlaeufeKomplettesSetUmkopiert + 1

                                                            If lAnzahlDurchlaeufeKomplettesSetUmkopiert > p_MaxAnazahlSchleifendurchlaeufe Then
                                                                Return lAnzahlHinzugefuegterKombinationen
                                                            End If

                                                            Dim listAnzahlModuleNachSkallierungNetto As List(Of Integer) = New List(Of Integer)
                                                            lKombinationOK = True
                                                            'Alle Möglichkeiten Skalieren
                                                            For lLaufindexDach = 0 To lNettoModuleJeDach.Count - 1

                                                                Dim lAnzahlmodule_Innere_Versatzskklierung_je_Verschaltung_intern_DIV As Integer =
                                                                    r_TypVerschaltung2.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID)

                                                                ' Modules left on the roof after both circuits. A
                                                                ' roof the second circuit does not cover keeps its
                                                                ' value unchanged.
                                                                Dim lRestmodulanzahlDach_Versatzskalierung As Integer = lNettoModuleJeDach(lLaufindexDach) - (lAnzahlmodule_Innere_Versatzskklierung_je_Verschaltung_intern_DIV * lAnzahlTeilgeneratoren_Innere_SkallierungMitVersatz)

                                                                If lRestmodulanzahlDach_Versatzskalierung < 0 Then
                                                                    lKombinationOK = False
                                                                    listAnzahlModuleNachSkallierungNetto = New List(Of Integer)
                                                                    Exit For
                                                                End If

                                                                listAnzahlModuleNachSkallierungNetto.Add(lNettoModuleJeDach(lLaufindexDach) - (lAnzahlmodule_Innere_Versatzskklierung_je_Verschaltung_intern_DIV * lAnzahlTeilgeneratoren_Innere_SkallierungMitVersatz))

                                                            Next

                                                            If Not lKombinationOK Then
                                                                ' Continue For moves on to the next smaller count of
                                                                ' the second circuit.
                                                                Continue For
                                                            End If

                                                            'Kein 0 Verschaltung
                                                            Dim listStrTeilverschaltungenOK As String = String.Empty

                                                            For i2 = 0 To listAnzahlModuleNachSkallierungNetto.Count - 1
                                                                If listAnzahlModuleNachSkallierungNetto(i2) > 0 Then

                                                                    listStrTeilverschaltungenOK =
                                                                        listStrTeilverschaltungenOK & p_ListeDachInfo(i2).DachID & Trenner1

                                                                End If
                                                            Next
                                                            ' When every roof is used up, the string stays empty
                                                            ' and no third circuit is sought for this count.
                                                            If Not listStrTeilverschaltungenOK = String.Empty Then

                                                                If listStrTeilverschaltungenOK = "" Then
                                                                    Continue For
                                                                End If

                                                                ' Drops the final character, which is the end of the
                                                                ' Trenner1 appended after the last ID.
                                                                listStrTeilverschaltungenOK = listStrTeilverschaltungenOK.Substring(0, listStrTeilverschaltungenOK.Length - 1)

                                                                ' The third circuit is chosen only from the circuits
                                                                ' stored under that roof key. The roof list and the
                                                                ' remainders are both filtered to positive
                                                                ' remainders, so their indexes stay aligned. The
                                                                ' third circuit's copy count may not exceed the
                                                                ' second circuit's count, and its power ratio
                                                                ' reference is the first circuit's ratio.
                                                                Dim lVerschaltung_PV3 =
                                                                        findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(
                                                                        CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(listStrTeilverschaltungenOK),
                                                                        p_ListeDachInfo.Where(Function(Dach As UebergabeParameter.DachInfo, lIndex As Integer) listAnzahlModuleNachSkallierungNetto(lIndex) > 0).ToList,
                                                                        listAnzahlModuleNachSkallierungNetto.Where(Function(Anzahl) Anzahl > 0).ToList,
                                                                        lAnzahlTeilgeneratoren_Innere_SkallierungMitVersatz,
                                                                        r_TypVerschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor),
                                                                        p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent,
                                                                        p_VerschiebungsFaktor,
                                                                        r_TypVerschaltung.Wechselrichter.Typ,
                                                                        r_TypVerschaltung.Wechselrichter.Hersteller)

                                                                If Not lVerschaltung_PV3 Is Nothing Then 'Kombination gefunden

                                                                    Dim lAnzahlTeilgeneratorenVerschaltung3 As Integer = -1
                                                                    ' Re-checks the chosen circuit against the
                                                                    ' unfiltered remainder list, indexed in step with
                                                                    ' p_ListeDachInfo.
                                                                    For lLaufindexDach = 0 To listAnzahlModuleNachSkallierungNetto.Count - 1

                                                                        Dim lAnzahlModule_je_Verschaltung_intern_DIV_3 As Integer =
                                                                                lVerschaltung_PV3.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID)

                                                                        If lAnzahlModule_je_Verschaltung_intern_DIV_3 = 0 Then
                                                                            Continue For
                                                                        End If

                                                                        ' The Integer \ Integer division floors, so only
                                                                        ' whole copies are counted. A roof where the third
                                                                        ' circuit has no modules was skipped above, so the
                                                                        ' first covered roof sets the reference count.
                                                                        If lAnzahlTeilgeneratorenVerschaltung3 < 0 Then lAnzahlTeilgeneratorenVerschaltung3 = listAnzahlModuleNachSkallierungNetto(lLaufindexDach) \
                                                                                                                                                                lAnzahlModule_je_Verschaltung_intern_DIV_3

                                                                        ' Both sides are floored Integer quotients, not
                                                                        ' exact divisions, so 9 modules at 4 per roof counts
                                                                        ' as 2, the same as 10 at 5. The third circuit must
                                                                        ' come out at the same rounded count on every roof
                                                                        ' it covers.
                                                                        If lAnzahlTeilgeneratorenVerschaltung3 <> listAnzahlModuleNachSkallierungNetto(lLaufindexDach) \ lAnzahlModule_je_Verschaltung_intern_DIV_3 Then
                                                                            lKombinationOK = False
                                                                            Exit For
                                                                        End If
                                                                    Next


                                                                    ' The trio is stored with its three counts: the
                                                                    ' first circuit with lAnzahlTeilgeneratoren, the
                                                                    ' second with the inner count, and the third with
                                                                    ' the shared count just checked.
                                                                    If lKombinationOK Then
                                                                        'Hinzufügen
                                                                        Dim lV_PV2 = r_TypVerschaltung.copy
                                                                        Dim lV_PV4 = r_TypVerschaltung2.copy
                                                                        Dim lV_PV3 = lVerschaltung_PV3.copy

                                                                        Dim lMutterPV As New Kombination.Data
                                                                        lMutterPV.addVerschaltung(lV_PV2, lAnzahlTeilgeneratoren)
                                                                        lMutterPV.addVerschaltung(lV_PV4, lAnzahlTeilgeneratoren_Innere_SkallierungMitVersatz)
                                                                        lMutterPV.addVerschaltung(lV_PV3, lAnzahlTeilgeneratorenVerschaltung3)

                                                                        ' addKombination receives the module total from
                                                                        ' getAnzahlPVModule(False), together with the
                                                                        ' phase-imbalance settings and the cancel object.
                                                                        r_KombiList.addKombination(lMutterPV, lMutterPV.getAnzahlPVModule(False), p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, p_AuslegungCancel)

                                                                        lAnzahlHinzugefuegterKombinationen = lAnzahlHinzugefuegterKombinationen + 1
                                                                        ' Reaching p_AnzahlKombinationenProFunktion ends the
                                                                        ' whole call at once, with that count.
                                                                        If lAnzahlHinzugefuegterKombinationen >= p_AnzahlKombinationenProFunktion Then Return lAnzahlHinzugefuegterKombinationen

                                                                        ' Only one trio is kept per first circuit. The flag
                                                                        ' makes the loops below exit one after another, from
                                                                        ' the second circuit's candidates up to the first
                                                                        ' circuit's count loop.
                                                                        lAbbruchAeussereSchleife = True

                                                                        ' 1x WR Typ Deckt Das Dach komplett ab
                                                                        Exit For

                                                                    End If 'Kombination auch beim vergrößern mit den Veschiebungsfaktor LeistungsVerhältnisOK
                                                                End If 'Schluss Finde Passende Verschaltung

                                                            End If 'Keine 0 verschaltung

                                                        Next

                                                        ' Leaves the loop over second-circuit candidates.
                                                        If lAbbruchAeussereSchleife Then
                                                            Exit For
                                                        End If

                                                    End If
                                                Next

                                                ' Leaves the three filter passes.
                                                If lAbbruchAeussereSchleife Then
                                                    Exit For
                                                End If

                                            End If 'Es ist Mindestens eine Passende Verschaltung vorhanden 

                                        Next

                                        ' Leaves the loop over keys for the second circuit.
                                        If lAbbruchAeussereSchleife Then
                                            Exit For
                                        End If

                                    Next

                                    ' Leaves the first circuit's count loop, so smaller counts of
                                    ' this circuit are not tried after a success.
                                    If lAbbruchAeussereSchleife Then
                                        Exit For
                                    End If

                                End If 'if KombiOK
                            Next

                            ' Cleared here so that the next first circuit starts its search
                            ' without the exit signal.
                            lAbbruchAeussereSchleife = False
                        End If
                    End If 'if größer 0

                Next

            End If 'if teilverschaltungsliste.count = 0 

        Next


        ' Reached when every key and candidate has been tried without hitting a limit.
        Return lAnzahlHinzugefuegterKombinationen

    End Function

    ''' <summary>
    ''' Diese Fuinktion erzeugt eine list von kombinationen in denen auf mehreren Dächern unterschiedliche Wechselrichter eingesetzt werdenen.
    ''' das Ziel ist es die dächer Symetrisch mit einer Verschaltung zu belegen.
    ''' </summary>
    ''' <param name="p_ListeDachInfo"> Liste mit Dachinformation auf die Teilverschaltungen verteilt werden sollen</param>
    ''' <param name="p_PhasenSchieflastACseitigignorieren">schalter um phasenschieflast Einzubeziehen</param>
    ''' <param name="p_MaximaleSchwelleACSchieflast_kVA">Maximale Phasenschiflast in kVa</param>
    ''' <param name="p_Verschaltungsliste"> Verschaltungsliste auf deren Basis neue Verschaltungen erzeugt werden sollen</param>
    ''' <param name="r_KombiList">Verschaltungskombination in der Verschaltungen eingefügt werden sollen</param>
    ''' <param name="p_VerschiebungsFaktor">Verschiebungsfaaktor</param>
    ''' <param name="p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent">Maximale Abweichung zwischen Leistungsverhältnissen in %</param>
    ''' <param name="p_AnzahlKombinationenProFunktion">Maximale Anzahl von Kombinaionen die in </param>
    ''' <param name="p_ProzentualeAbweichungEinzelnerVerschaltungen">Prozentuale Abweichung der einzelnen Verschaltungen zueinader </param>
    ''' <returns>Anzahl neuer kombinationen</returns>
    Private Function verschalteAlleTeilgeneratorenSymetrischAufDreiWRTypen(ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo),
                                                                 ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                                                                 ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                                                                 ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                                 ByRef r_KombiList As DataList,
                                                                 ByVal p_VerschiebungsFaktor As Double,
                                                                 ByVal p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double,
                                                                 ByVal p_AnzahlKombinationenProFunktion As Integer,
                                                                 ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                                                                 ByVal p_MaxAnazahlSchleifendurchlaeufe As Integer, ByVal p_AuslegungCancel As Object) As Integer

        If p_ListeDachInfo Is Nothing Then Return 0
        ' Nothing, or an empty list, yields 0 before any work is done.
        If p_Verschaltungsliste Is Nothing OrElse p_Verschaltungsliste.Count = 0 Then Return 0

        Dim lAbweichungModulanzahl_Factor As Double
        lAbweichungModulanzahl_Factor = 1.0# - p_ProzentualeAbweichungEinzelnerVerschaltungen

        Dim lAnzahlHinzugefuegterKombinationen As Integer = 0
        ' -1 marks that no roof has set the minimum yet for the current first circuit.
        Dim lMinAnzahlModuleWRAlleDaecher_Div As Integer = -1


        ' Starts from the caller's list. The Where/ToList filter below replaces this reference
        ' with new lists, so p_Verschaltungsliste keeps all entries and is used again for the
        ' second-circuit passes.
        Dim lVerschaltungsListe As List(Of Verschaltung) = p_Verschaltungsliste
        Dim lLaufindexDach As Integer = 0

        Dim lAbbruchAeussereSchleife As Boolean = False

        ' Counts passes of the first circuit's count loop across all candidates. It is checked on
        ' every pass.
        Dim lAnzahlDurchlaeufeTeilgeneratoren As Integer = 0
        ' Counts passes of the second circuit's count loop.
        Dim lAnzahlDurchlaeufeInterneSchleife As Integer = 0

        For lLaufindexDach = 0 To p_ListeDachInfo.Count - 1

            ' Keeps only circuits with at least one module per copy on this roof. ToList evaluates
            ' the lambda at once, so the captured roof index is the current one.
            If Not lVerschaltungsListe Is Nothing Then lVerschaltungsListe = lVerschaltungsListe.Where(Function(Verschaltung) Verschaltung.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach).DachID) > 0).ToList

            ' If no circuit is left for some roof, no first circuit can span all roofs and the
            ' function returns 0 at once.
            If lVerschaltungsListe Is Nothing OrElse lVerschaltungsListe.Count = 0 Then Return 0

        Next


        ' Counts passes of the second circuit's count loop. It is compared with the limit only
        ' before each first circuit.
        Dim lAnzahlDurchlaeufe As Integer = 0
        For Each lV_PV2 As Verschaltung In lVerschaltungsListe

            If lAnzahlDurchlaeufe > p_MaxAnazahlSchleifendurchlaeufe Then
                Return lAnzahlHinzugefuegterKombinationen
            End If

            If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then Return 0

            lMinAnzahlModuleWRAlleDaecher_Div = -1

            'Berechnung Minimale Anzahl Teilgeneratoren aller Dächer
            For lIndexDach = 0 To p_ListeDachInfo.Count - 1

                Dim lAnzahl_Module_je_Verschaltung_intern_DIV As Integer = lV_PV2.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lIndexDach).DachID)
                ' The filter above makes the per-copy count positive on every roof, so this
                ' division is defined. For example, roofs of 20 and 12 modules at 4 and 3 per copy
                ' give 5 and 4, and the shared maximum is 4.
                Dim lMaxAnzahlVerschaltungen As Integer = Math.Floor(CDbl(p_ListeDachInfo(lIndexDach).AnzahlModule) / CDbl(lAnzahl_Module_je_Verschaltung_intern_DIV))

                If (lMinAnzahlModuleWRAlleDaecher_Div < 0 OrElse lMinAnzahlModuleWRAlleDaecher_Div > lMaxAnzahlVerschaltungen) Then lMinAnzahlModuleWRAlleDaecher_Div = lMaxAnzahlVerschaltungen

            Next


            ' A roof too small for one copy gives 0, and the next first circuit is tried.
            If lMinAnzahlModuleWRAlleDaecher_Div <= 0 Then Continue For

            ' The first circuit's power ratio, with the shift factor applied, is the reference for
            ' the Anderung1 filters and for the third-circuit search.
            Dim lPV2_Leistungsverhaeltnis_Prozent As Double = lV_PV2.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

            lLaufindexDach = 0

            ' One Anderung1 serves all three filter passes for this first circuit.
            Dim lAnderung1 As New Anderung1(lPV2_Leistungsverhaeltnis_Prozent, p_VerschiebungsFaktor, p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, lV_PV2.Wechselrichter.Typ, lV_PV2.Wechselrichter.Hersteller)


            '3 Phasig zu 2 Phasig Differenz ???
            For i = 1 To 3

                ' Each pass starts from the full caller list, not from the list narrowed to
                ' circuits on every roof.
                Dim lVerschaltungsListe2 As List(Of Verschaltung) = p_Verschaltungsliste


                For lLaufindexDach = 0 To p_ListeDachInfo.Count - 1

                    Select Case i
                        Case 1
                            ' Each pass applies its predicate once per roof, passing the roof
                            ' index. The loop stops as soon as no candidate is left.
                            If Not lVerschaltungsListe2 Is Nothing Then lVerschaltungsListe2 = lVerschaltungsListe2.Where(Function(Verschaltung) lAnderung1.WR1Ok1(Verschaltung, lLaufindexDach)).ToList
                        Case 2
                            If Not lVerschaltungsListe2 Is Nothing Then lVerschaltungsListe2 = lVerschaltungsListe2.Where(Function(Verschaltung) lAnderung1.WR1Ok2(Verschaltung, lLaufindexDach)).ToList
                        Case 3
                            If Not lVerschaltungsListe2 Is Nothing Then lVerschaltungsListe2 = lVerschaltungsListe2.Where(Function(Verschaltung) lAnderung1.WR1Ok3(Verschaltung, lLaufindexDach)).ToList
                    End Select

                    If lVerschaltungsListe2 Is Nothing OrElse lVerschaltungsListe2.Count = 0 Then Exit For

                Next


                'Berechnung
                If Not lVerschaltungsListe2 Is Nothing AndAlso lVerschaltungsListe2.Count >= 1 Then

                    ' CInt rounding with ties to even: a maximum of 3 at factor 0.5 gives 1.5,
                    ' which rounds to 2. A result of 0 is raised to 1.
                    Dim lAnzahlTeilgeneratorenMaxVerschaltung1 As Integer = CInt(lMinAnzahlModuleWRAlleDaecher_Div * lAbweichungModulanzahl_Factor)
                    If lAnzahlTeilgeneratorenMaxVerschaltung1 = 0 Then lAnzahlTeilgeneratorenMaxVerschaltung1 = 1


                    ' Counts the first circuit down from the shared maximum. The same range is
                    ' walked for every pass that leaves candidates.
                    For lAnzahlTeilgeneratorenUebertragenVonV_PV2 As Integer = lMinAnzahlModuleWRAlleDaecher_Div To lAnzahlTeilgeneratorenMaxVerschaltung1 Step -1

                        lAnzahlDurchlaeufeTeilgeneratoren = lAnzahlDurchlaeufeTeilgeneratoren + 1
                        ' When this limit is reached, the function returns the number of
                        ' combinations added so far.
                        If lAnzahlDurchlaeufeTeilgeneratoren > p_MaxAnazahlSchleifendurchlaeufe Then
                            Return lAnzahlHinzugefuegterKombinationen
                        End If

                        For Each lV_PV4 As Verschaltung In lVerschaltungsListe2

                            Dim lAbbruch As Boolean = True

                            ' Remainders after the first circuit. A roof with nothing left rejects
                            ' the pairing, because here the second and third circuits must each
                            ' receive modules on every roof.
                            Dim lListRestwerteV_PV2 As New List(Of Integer)
                            For lLaufindexDachV_PV2 = 0 To p_ListeDachInfo.Count - 1

                                Dim lAnzahlModulev_PV2 As Integer = lV_PV2.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDachV_PV2).DachID) * lAnzahlTeilgeneratorenUebertragenVonV_PV2

                                Dim lAnzahlPvModuleProTeildach As Integer = p_ListeDachInfo(lLaufindexDachV_PV2).AnzahlModule - lAnzahlModulev_PV2

                                If lAnzahlPvModuleProTeildach <= 0 Then
                                    lAbbruch = False
                                    lListRestwerteV_PV2 = New List(Of Integer)
                                    Exit For
                                End If

                                lListRestwerteV_PV2.Add(lAnzahlPvModuleProTeildach)

                            Next

                            ' lAbbruch False means a roof ran out, and this candidate is not
                            ' pursued further.
                            If lAbbruch = False Then

                            Else

                                Dim lAnzahlTeilgeneratoren_V_PV_4_je_DachId_DIV As Integer = -1
                                ' Smallest whole number of second-circuit copies across the
                                ' remainders. A roof that cannot take one copy rejects the
                                ' candidate.
                                For lLaufindexDachV_PV4 = 0 To lListRestwerteV_PV2.Count - 1

                                    Dim lAnzahl_Module_je_Verschaltung_V_PV4_intern_DIV As Integer = lV_PV4.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDachV_PV4).DachID)
                                    Dim lAnzahlTeilgeneratoren_V_PV4_je_Dach_DIV As Integer = Math.Floor(CDbl(lListRestwerteV_PV2(lLaufindexDachV_PV4)) / CDbl(lAnzahl_Module_je_Verschaltung_V_PV4_intern_DIV))

                                    If lAnzahlTeilgeneratoren_V_PV4_je_Dach_DIV = 0 Then
                                        lAbbruch = False
                                        Exit For
                                    End If

                                    If (lAnzahlTeilgeneratoren_V_PV_4_je_DachId_DIV < 0 OrElse lAnzahlTeilgeneratoren_V_PV_4_je_DachId_DIV > lAnzahlTeilgeneratoren_V_PV4_je_Dach_DIV) Then lAnzahlTeilgeneratoren_V_PV_4_je_DachId_DIV = lAnzahlTeilgeneratoren_V_PV4_je_Dach_DIV

                                Next

                                ' Continue For moves on to the next second-circuit candidate.
                                If lAbbruch = False Then Continue For

                                ' Same rounding rule and minimum of 1 as for the first circuit.
                                Dim lAnzahlTeilgeneratorenMaxVerschlatung3 As Integer = CInt(lAnzahlTeilgeneratoren_V_PV_4_je_DachId_DIV * lAbweichungModulanzahl_Factor)

                                If lAnzahlTeilgeneratorenMaxVerschlatung3 = 0 Then lAnzahlTeilgeneratorenMaxVerschlatung3 = 1

                                ' Counts the second circuit down from its maximum.
                                For lAnzahlTeilgeneratorenV_PV4 As Integer = lAnzahlTeilgeneratoren_V_PV_4_je_DachId_DIV To lAnzahlTeilgeneratorenMaxVerschlatung3 Step -1

                                    lAnzahlDurchlaeufe = lAnzahlDurchlaeufe + 1
                                    lAnzahlDurchlaeufeInterneSchleife = lAnzahlDurchlaeufeInterneSchleife + 1

                                    Dim lKombiOK As Boolean = True

                                    ' Remainders after both circuits must stay positive on every
                                    ' roof, because the third circuit needs at least one module
                                    ' per copy on each roof.
                                    Dim lListRestwerte As New List(Of Integer)
                                    For lLaufindexDach2 = 0 To lListRestwerteV_PV2.Count - 1

                                        Dim lAnzahlModule_Verschaltung4_je_Dach As Integer = lV_PV4.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDach2).DachID) * lAnzahlTeilgeneratorenV_PV4

                                        Dim lAnzahlModule_Dach_2_Restwert_Netto As Integer = lListRestwerteV_PV2(lLaufindexDach2) - lAnzahlModule_Verschaltung4_je_Dach

                                        If lAnzahlModule_Dach_2_Restwert_Netto <= 0 Then
                                            lKombiOK = False
                                            lListRestwerte = New List(Of Integer)
                                            Exit For
                                        End If

                                        lListRestwerte.Add(lAnzahlModule_Dach_2_Restwert_Netto)

                                    Next
                                    If lKombiOK = False Then
                                        Continue For
                                    End If

                                    ' The third circuit is taken from the same filtered list as
                                    ' the second. Its copy count is capped by the first circuit's
                                    ' count, whereas the unsymmetric search caps it by the
                                    ' second's.
                                    Dim lV_PV3 As Verschaltung =
                                            findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(
                                            lVerschaltungsListe2,
                                            p_ListeDachInfo,
                                            lListRestwerte,
                                            lAnzahlTeilgeneratorenUebertragenVonV_PV2,
                                            lPV2_Leistungsverhaeltnis_Prozent,
                                            p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent,
                                            p_VerschiebungsFaktor,
                                            lV_PV2.Wechselrichter.Typ,
                                            lV_PV2.Wechselrichter.Hersteller)

                                    If Not lV_PV3 Is Nothing Then

                                        'siehe Rechnung für alle WR auf dach wegen gleichmäßen Pv Modulverteilung wird überpüft ob alle Verschaltungen die gleiche Anzahl Teilverschaltung haben 

                                        Dim lAnzahlTeilgeneratorenV_PV3 As Integer = -1
                                        ' The finder returns only circuits with a positive
                                        ' per-copy count on each roof it was given, so the integer
                                        ' division below is defined on every roof.
                                        For lLaufindexDachTeilverschaltungKquivalent = 0 To lListRestwerte.Count - 1

                                            Dim lAnzahlModule_je_Verschaltung_intern_DIV3 As Integer = lV_PV3.getAnzahlModuleAufInternerVerschaltungen(p_ListeDachInfo(lLaufindexDachTeilverschaltungKquivalent).DachID)
                                            ' Same rounding as in the unsymmetric variant: the
                                            ' quotient is floored to whole copies, so a
                                            ' remainder that does not divide evenly can still
                                            ' match another roof's count.
                                            Dim lAnzahlTeilgeneratoren_V_PV3_je_dach As Integer = lListRestwerte(lLaufindexDachTeilverschaltungKquivalent) \ lAnzahlModule_je_Verschaltung_intern_DIV3


                                            ' The first roof sets the reference count. Any later
                                            ' roof with a different floored count rejects the
                                            ' trio.
                                            If lAnzahlTeilgeneratorenV_PV3 < 0 Then
                                                lAnzahlTeilgeneratorenV_PV3 = lAnzahlTeilgeneratoren_V_PV3_je_dach
                                            Else
                                                If lAnzahlTeilgeneratorenV_PV3 <> lAnzahlTeilgeneratoren_V_PV3_je_dach Then
                                                    lKombiOK = False
                                                    Exit For
                                                End If
                                            End If

                                        Next


                                        If lKombiOK = True Then

                                            ' Builds the combination from the three circuits with
                                            ' their copy counts, in the order first, second,
                                            ' third.
                                            Dim lKombi As New Kombination.Data
                                            lKombi.addVerschaltung(lV_PV2.copy, lAnzahlTeilgeneratorenUebertragenVonV_PV2)
                                            lKombi.addVerschaltung(lV_PV4.copy, lAnzahlTeilgeneratorenV_PV4)
                                            lKombi.addVerschaltung(lV_PV3.copy, lAnzahlTeilgeneratorenV_PV3)

                                            r_KombiList.addKombination(lKombi, lKombi.getAnzahlPVModule(False), p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, p_AuslegungCancel)


                                            lAnzahlHinzugefuegterKombinationen = lAnzahlHinzugefuegterKombinationen + 1
                                            ' Reaching the requested number of combinations ends
                                            ' the call at once.
                                            If lAnzahlHinzugefuegterKombinationen >= p_AnzahlKombinationenProFunktion Then Return lAnzahlHinzugefuegterKombinationen

                                            ' The flag ends the second circuit's count loop, the
                                            ' candidate loop and the first circuit's count loop.
                                            ' It is then cleared before the filter passes are
                                            ' left, so one trio is kept per first circuit.
                                            lAbbruchAeussereSchleife = True

                                            Exit For

                                        End If 'if abruch KombiOk - abbruch False

                                    End If

                                Next

                                If lAbbruchAeussereSchleife Then
                                    Exit For
                                End If

                            End If
                        Next

                        If lAbbruchAeussereSchleife Then
                            Exit For
                        End If
                    Next

                End If 'Es ist Mindestens eine Passende Verschaltung vorhanden 
                ' Clearing the flag here keeps it from ending the next first circuit's search.
                If lAbbruchAeussereSchleife Then
                    lAbbruchAeussereSchleife = False
                    Exit For
                End If
            Next

        Next

        ' Reached when every first circuit has been tried without hitting a limit.
        Return lAnzahlHinzugefuegterKombinationen

    End Function

    ''' <summary>
    ''' Returns a circuit whose floored copy count is equal on every roof given and no larger than
    ''' p_AnzahlVorherigerVerschaltung, preferring the smallest such count, or Nothing if none fits.
    ''' p_ListeDachInfo and p_ModulAnzahlen are read by the same index up to p_ModulAnzahlen.Count,
    ''' so callers must pass them aligned.
    ''' </summary>
    Private Function findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(
                                                                ByVal p_ListVerschaltung As List(Of Verschaltung),
                                                                ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo),
                                                                ByVal p_ModulAnzahlen As List(Of Integer),
                                                                ByVal p_AnzahlVorherigerVerschaltung As Integer,
                                                                ByVal p_LeistungsverhhaeltnissVorherigeVeschatung As Double,
                                                                ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                                                                ByVal p_VerschiebungsFaktor As Double,
                                                                ByVal p_WechselrichterTyp As Object, ByVal p_WechselrichterHersteller As Object) As Verschaltung

        ' Best match so far together with its copy count. -1 means no match yet.
        Dim lBestePassendeVerschaltung As Verschaltung = Nothing
        Dim lAnzahlTeilverschaltungenBesteKombination As Integer = -1

        '5 Telmverschaltungen und j Verschaltungen je 3 Module 
        ' Finde verschaltung mit 15 module je 5 Modlue auf jedem Dach
        ' Wenn keine Kombination gefunden wird muss eine Verschaltung mit 3 Teilverschaltungen a 5 Module Genommen werden.

        Dim lModAnzahl3 As Integer

        Dim lAbbdeckungsAnzahlOk As Boolean

        ' Tier of the per-roof limit, running from 1 to 3.
        Dim lV_PV3_ListEnnummer As Integer = 1

        Dim lListPvVerschaltung As IEnumerable(Of Verschaltung)
        Dim lListPvVerschaltungList As List(Of Verschaltung)

        ' Each tier starts again from the full list and tightens the per-roof limit. Tier 1 needs
        ' one copy to fit on each roof, tier 2 two copies and tier 3 three. For example, a
        ' remainder of 11 allows at most 11, 5 or 3 modules per copy.
        Do


            lListPvVerschaltung = p_ListVerschaltung
            For lLaufindexDach = 0 To p_ModulAnzahlen.Count - 1

                Dim lDachID As Integer = p_ListeDachInfo(lLaufindexDach).DachID

                'alle Verschaltungen testen ob Passt
                Select Case lV_PV3_ListEnnummer

                    Case 1
                        ' Circuits with no modules on a roof are dropped here, so every circuit
                        ' that reaches the check below covers every roof passed in.
                        If Not lListPvVerschaltung Is Nothing Then lListPvVerschaltung = lListPvVerschaltung.Where(Function(Verschaltung) Verschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID) > 0 AndAlso Verschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID) <= p_ModulAnzahlen(lLaufindexDach)).ToList
                    Case 2
                        If Not lListPvVerschaltung Is Nothing Then lListPvVerschaltung = lListPvVerschaltung.Where(Function(Verschaltung) Verschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID) > 0 AndAlso Verschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID) <= p_ModulAnzahlen(lLaufindexDach) \ 2).ToList
                    Case 3
                        If Not lListPvVerschaltung Is Nothing Then lListPvVerschaltung = lListPvVerschaltung.Where(Function(Verschaltung) Verschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID) > 0 AndAlso Verschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID) <= p_ModulAnzahlen(lLaufindexDach) \ 3).ToList
                End Select

                ' Stops filtering once the list is empty. That tier then yields nothing.
                If lListPvVerschaltung Is Nothing OrElse lListPvVerschaltung.Count = 0 Then Exit For

            Next


            If Not lListPvVerschaltung Is Nothing AndAlso lListPvVerschaltung.Count <> 0 Then

                lListPvVerschaltungList = lListPvVerschaltung.ToList


                ' For each candidate, the floored copy count must agree on all roofs. Remainders
                ' of 10 and 15 at 2 and 3 per copy give 5 and 5 and pass, while 5 and 5 per copy
                ' give 2 and 3 and fail.
                For Each lPvVerschaltung In lListPvVerschaltungList

                    Dim lModVergleich As Integer = -1

                    lAbbdeckungsAnzahlOk = True

                    For lLaufindexDach = 0 To p_ModulAnzahlen.Count - 1

                        Dim lDachID As Integer = p_ListeDachInfo(lLaufindexDach).DachID

                        lModAnzahl3 = lPvVerschaltung.getAnzahlModuleAufInternerVerschaltungen(lDachID)

                        If lModAnzahl3 > 0 Then

                            If lModVergleich < 0 Then

                                lModVergleich = Math.Floor(CDbl(p_ModulAnzahlen(lLaufindexDach)) / CDbl(lModAnzahl3))

                            Else

                                Dim lModVergleich2 As Integer = Math.Floor(CDbl(p_ModulAnzahlen(lLaufindexDach)) / CDbl(lModAnzahl3))
                                If lModVergleich <> lModVergleich2 Then
                                    lAbbdeckungsAnzahlOk = False
                                    Exit For
                                End If

                            End If

                        End If

                    Next
                    'MaxTeilgeneratorAnzahl check
                    If lAbbdeckungsAnzahlOk AndAlso (lModVergleich <= p_AnzahlVorherigerVerschaltung) Then


                        If lBestePassendeVerschaltung Is Nothing Then

                            lBestePassendeVerschaltung = lPvVerschaltung
                            lAnzahlTeilverschaltungenBesteKombination = lModVergleich

                        Else
                            ' Only a strictly smaller count replaces the best match, so on ties
                            ' the earlier candidate in the list is kept.
                            If lAnzahlTeilverschaltungenBesteKombination > lModVergleich Then
                                lBestePassendeVerschaltung = lPvVerschaltung
                                lAnzahlTeilverschaltungenBesteKombination = lModVergleich

                            End If 'besteKombinalionanzahl>anzahlteilverschaltungen

                        End If 'If Beste Kombination Is Nothing Then
                    End If 'if lAbbdeckungsanzahlOk and lmodvergleich <=vorherige anzahl
                Next

                ' A match in one tier ends the search, so a later tier is reached only when the
                ' earlier one found nothing.
                If Not lBestePassendeVerschaltung Is Nothing Then Exit Do

            End If

            lV_PV3_ListEnnummer = lV_PV3_ListEnnummer + 1

        Loop While lV_PV3_ListEnnummer <= 3

        ' Nothing when no tier produced a match.
        Return lBestePassendeVerschaltung

    End Function


End Module
End Namespace
