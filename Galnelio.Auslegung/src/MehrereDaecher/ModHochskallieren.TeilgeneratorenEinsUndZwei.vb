' Builds candidate wiring combinations for several roofs (DachInfo entries) and collects them in a
' Kombination.DataList that is passed ByRef. The two subs build a candidate list for each roof
' separately. They then merge the lists roof by roof, pairing each accumulated combination with
' the roof candidate whose power ratio is nearest within a tolerance. The three functions instead
' search one Verschaltung list, or the lists a SkalierungsVerwaltung holds under DachID keys, for
' one or two Verschaltungen that cover the module counts; they return how many combinations they
' added and honour the AuslegungCancel flag. Option Strict Off lets the Integer functions return
' False or Nothing as 0, and lets Double products narrow to Integer implicitly.
Option Strict Off

Imports Galnelio.Auslegung.Verschaltung.Funktion
Imports Galnelio.Auslegung.Verschaltung
Imports Galnelio.Helper.Rechnen
Imports Galnelio.Helper.Rechnen.Statistik
Imports Galnelio.Auslegung.Berechnung
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.Modulfeldanzahl
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter


Namespace MehrereDaecher

    Partial Public Module ModHochskallieren

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Versucht eine Modulanzahl auf zwei Wechselrichtertypne jeweils einzeln zu Verschalten
        ''' </summary>
        Private Sub VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung(ByVal p_ListeDachInfo As List(Of DachInfo), _
                                                                             ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                                                                             ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                                                                             ByVal p_SKV As Object, _
                                                                             ByRef r_KombiList As Auslegung.Kombination.DataList, _
                                                                             ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean, _
                                                                             ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
                                                                             ByVal p_maxAnzVerschaltungB As Integer, _
                                                                             ByVal p_VerschiebungsFaktor As Double, _
                                                                             ByVal p_AnzahlKombinationenProFunktion As Integer, _
                                                                             ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double, _
                                                                             ByVal p_AuslegungCancel As Object)

            ' Without a SkalierungsVerwaltung there is nothing to look up, so r_KombiList keeps
            ' whatever value the caller passed in.
            If p_SKV Is Nothing Then Return


            '1. Verschaltungsliste
            Dim i As Integer
            ' Every roof must have a Verschaltung list stored under its DachID string. If even one
            ' is missing, the sub returns before building anything and r_KombiList stays
            ' unchanged.
            For i = 0 To p_ListeDachInfo.Count - 1
                If CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(p_ListeDachInfo.Item(i).DachID.ToString) Is Nothing Then
                    Return
                End If
            Next

            ' Accumulated result, holding combinations that cover all roofs handled so far. It
            ' stays Nothing until the first roof has produced candidates.
            Dim akt_WR1_KombiList As Auslegung.Kombination.DataList = Nothing 'Jenachdem wieviele Werchselrichtertypen sich eignen


            ' Roofs are merged strictly in list order. Each pass can only keep or shrink the
            ' number of accumulated combinations, because each existing combination gets at most
            ' one partner.
            For i = 0 To p_ListeDachInfo.Count - 1

                'DachInfo
                Dim DachInfo As DachInfo = p_ListeDachInfo.Item(i)

                '2. Für jedes Dach eine eigene Kombiliste erstellen
                Dim akt_iDach_KombiList As New Auslegung.Kombination.DataList
                ' Fills this roof's own candidate list from its module count and from the
                ' Verschaltung list stored under its DachID.
                verschalteModulanzahlAufZweiWRTypen(DachInfo.AnzahlModule, _
                                                    True, p_MaximaleSchwelleACSchieflast_kVA, CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(DachInfo.DachID.ToString), _
                                                    akt_iDach_KombiList, _
                                                    p_maxAnzVerschaltungB, p_VerschiebungsFaktor, p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, _
                                                    p_AnzahlKombinationenProFunktion, p_ProzentualeAbweichungEinzelnerVerschaltungen, p_AuslegungCancel)

                ' A roof without any candidate makes a common result impossible, so the Else
                ' branch clears r_KombiList.
                If akt_iDach_KombiList IsNot Nothing AndAlso akt_iDach_KombiList.getKombinationen IsNot Nothing AndAlso akt_iDach_KombiList.getKombinationen.Count > 0 Then

                    '3. Die Kombilisten der einzelnen Dächer miteinander verrechnen.

                    'neue Kombinationsliste, die die aktuell Anzahl an Dächern nhält
                    Dim akt_neu_KombiList As New Auslegung.Kombination.DataList

                    ' The first roof seeds the accumulation by reference. r_KombiList and the
                    ' roof's list are then the same object, so later additions to one show in the
                    ' other.
                    If akt_WR1_KombiList Is Nothing Then
                        akt_WR1_KombiList = akt_iDach_KombiList
                        r_KombiList = akt_WR1_KombiList
                    Else

                        'ein übergebnes Datenset wurde schon durch die mehrfache Anwendung der Schleife optimiert worden
                        'die Zeilen die grottenschlecht sind, dürfen als nicht vorhanden betrachtet werden, da die Schleife ja so 
                        'für Zeilen nicht mehr gerechnet wird.
                        'Es werden die Grundwerte, wenn nicht anders angebenen, übernommen, die jeweiligen sind aber weil Referenzen die selben
                        'unabhängig von ihrer tpye bezeichnung
                        Dim akt_Grundkombination As Auslegung.Kombination.Data
                        Dim akt_Kombination2 As Auslegung.Kombination.Data
                        Dim akt_neue_Kombination As Auslegung.Kombination.Data
                        Dim akt_distance As Double 'Grundwert Alle werden gerechnet. Da wir Grundwert haben, erst ganz am Ende wenn man eine passende Kombination hat.)


                        Dim kombination2_List As New Auslegung.Kombination.DataList


                        ' Each accumulated combination is paired with at most one candidate of the
                        ' current roof. Base combinations without a partner are dropped from the
                        ' next accumulation.
                        For Each akt_Grundkombination In akt_WR1_KombiList.getKombinationen
                            Dim kombination2 As Auslegung.Kombination.Data = Nothing

                            For Each akt_Kombination2 In akt_iDach_KombiList.getKombinationen
                                ' A candidate that the two-argument Equals of Data reports as
                                ' equal to the base combination is never used as its partner.
                                If akt_Grundkombination.Equals(akt_Grundkombination, akt_Kombination2) Then
                                    Continue For
                                End If

                                ' Both ratios are requested with the arguments (True, True, 1), so
                                ' the distance compares like with like in percentage points.
                                akt_distance = Math.Abs(akt_Grundkombination.getLeistungsverhaeltnis_prozent(True, True, 1) - akt_Kombination2.getLeistungsverhaeltnis_prozent(True, True, 1))

                                ' The tolerance is inclusive. With a limit of 5, a distance of
                                ' exactly 5.0 still qualifies.
                                If akt_distance <= p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent Then
                                    If kombination2 Is Nothing Then
                                        kombination2 = akt_Kombination2
                                    Else
                                        ' Keeps the nearest candidate. Example: base 95 %,
                                        ' candidates 92 %, 97 % and 101 %, limit 5. First 92
                                        ' (distance 3) is taken, then 97 (distance 2 < 3) replaces
                                        ' it, and 101 (distance 6) is skipped by the limit.
                                        If akt_distance < Math.Abs(akt_Grundkombination.getLeistungsverhaeltnis_prozent(True, True, 1) - kombination2.getLeistungsverhaeltnis_prozent(True, True, 1)) Then
                                            ' akt_distance is recomputed at the start of the next
                                            ' inner iteration, so only the comparison against
                                            ' kombination2's distance decides the choice.
                                            akt_distance = Math.Abs(akt_Grundkombination.getLeistungsverhaeltnis_prozent(True, True, 1) - kombination2.getLeistungsverhaeltnis_prozent(True, True, 1))
                                            kombination2 = akt_Kombination2
                                        End If
                                    End If
                                End If

                            Next

                            ' The merged Data receives the base's Verschaltungen and then the
                            ' partner's, each with its own multiplicity list.
                            If kombination2 IsNot Nothing Then
                                akt_neue_Kombination = New Auslegung.Kombination.Data
                                akt_neue_Kombination.addVerschaltungRange(akt_Grundkombination.getVerschaltungen, akt_Grundkombination.m_listVerschaltungenWieOft)
                                akt_neue_Kombination.addVerschaltungRange(kombination2.getVerschaltungen, kombination2.m_listVerschaltungenWieOft)
                                akt_neu_KombiList.addKombination(akt_neue_Kombination)
                            End If

                        Next

                        ' At least one base combination found a partner, so the merged list
                        ' becomes the new accumulation and the result.
                        If akt_neu_KombiList IsNot Nothing AndAlso akt_neu_KombiList.getKombinationen IsNot Nothing AndAlso akt_neu_KombiList.getKombinationen.Count > 0 Then
                            akt_WR1_KombiList = akt_neu_KombiList
                            r_KombiList = akt_WR1_KombiList
                        Else
                            ' No base combination matched this roof, so no combination covers all
                            ' roofs and the result is cleared.
                            r_KombiList = Nothing
                            Return
                        End If

                    End If

                Else
                    ' Exit For falls through to the final Return with r_KombiList set to Nothing.
                    r_KombiList = Nothing
                    Exit For
                End If

            Next
            ' On success r_KombiList refers to the last accumulated list, where each entry joins
            ' one candidate from every roof.
            Return

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Versucht eine Modulanzahl auf drei Wechselrichtertypne jeweils einzeln zu Verschalten
        ''' </summary>
        Private Sub VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung(ByVal p_ListeDachInfo As List(Of DachInfo), _
                                                                             ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                                                                             ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                                                                             ByVal p_SKV As Object, _
                                                                             ByRef r_KombiList As Auslegung.Kombination.DataList, _
                                                                             ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean, _
                                                                             ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
                                                                             ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer, _
                                                                             ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer, _
                                                                             ByVal p_VerschiebungsFaktor As Double, _
                                                                             ByVal p_AnzahlKombinationenProFunktion As Integer, _
                                                                             ByVal p_AuslegungCancel As Object)

            ' Same precondition as the two-type variant: without a SkalierungsVerwaltung,
            ' r_KombiList is left untouched.
            If p_SKV Is Nothing Then Return


            '1. Verschaltungsliste
            Dim i As Integer
            ' Aborts when any roof lacks a Verschaltung list under its DachID string, again
            ' without changing r_KombiList.
            For i = 0 To p_ListeDachInfo.Count - 1
                If CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(p_ListeDachInfo.Item(i).DachID.ToString) Is Nothing Then
                    Return
                End If
            Next

            Dim akt_KombiList As New List(Of Auslegung.Kombination.DataList) 'Jenachdem wieviele Werchselrichtertypen sich eignen

            Dim akt_WR1_KombiList As Auslegung.Kombination.DataList = Nothing 'Jenachdem wieviele Werchselrichtertypen sich eignen


            For i = 0 To p_ListeDachInfo.Count - 1

                'DachInfo
                Dim DachInfo As DachInfo = p_ListeDachInfo.Item(i)

                '2. Für jedes Dach eine eigene Kombiliste erstellen
                Dim akt_iDach_KombiList As New Auslegung.Kombination.DataList
                ' Per-roof candidates here come from the three-type search, which additionally
                ' receives how many power ratios may be worse and the cap on inverters of the
                ' second type.
                verschalteModulanzahlAufDreiWRTypen(DachInfo.AnzahlModule, True, p_MaximaleSchwelleACSchieflast_kVA, CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(DachInfo.DachID.ToString), akt_iDach_KombiList, p_wieVieleLeistungsverhaeltinsseSchlechter, p_MaxAnzahlWechselrichterDesZweitenTypes, p_VerschiebungsFaktor, p_AnzahlKombinationenProFunktion, p_AuslegungCancel)


                ' Any roof with no three-type candidate clears the whole result (see the Else
                ' branch).
                If akt_iDach_KombiList IsNot Nothing AndAlso akt_iDach_KombiList.getKombinationen IsNot Nothing AndAlso akt_iDach_KombiList.getKombinationen.Count > 0 Then

                    Dim akt_iDachFirstWRType_KombiList As New Auslegung.Kombination.DataList


                    '3. Die Kombilisten der einzelnen Dächer miteinander verrechnen.

                    'neue Kombinationsliste, die die aktuell Anzahl an Dächern nhält
                    Dim akt_neu_KombiList As New Auslegung.Kombination.DataList

                    ' The first successful roof seeds the accumulation, shared by reference with
                    ' r_KombiList.
                    If akt_WR1_KombiList Is Nothing Then
                        akt_WR1_KombiList = akt_iDach_KombiList
                        r_KombiList = akt_WR1_KombiList
                    Else

                        'ein übergebnes Datenset wurde schon durch die mehrfache Anwendung der Schleife optimiert worden
                        'die Zeilen die grottenschlecht sind, dürfen als nicht vorhanden betrachtet werden, da die Schleife ja so 
                        'für Zeilen nicht mehr gerechnet wird.
                        'Es werden die Grundwerte, wenn nicht anders angebenen, übernommen, die jeweiligen sind aber weil Referenzen die selben
                        'unabhängig von ihrer tpye bezeichnung
                        Dim akt_Grundkombination As Auslegung.Kombination.Data
                        Dim akt_Kombination2 As Auslegung.Kombination.Data
                        Dim akt_neue_Kombination As Auslegung.Kombination.Data
                        Dim akt_distance As Double 'Grundwert Alle werden gerechnet. Da wir Grundwert haben, erst ganz am Ende wenn man eine passende Kombination hat.)


                        Dim kombination2_List As New Auslegung.Kombination.DataList


                        ' Merging follows the same nearest-ratio pairing as the two-type sub: at
                        ' most one partner per accumulated combination.
                        For Each akt_Grundkombination In akt_WR1_KombiList.getKombinationen
                            Dim kombination2 As Auslegung.Kombination.Data = Nothing

                            For Each akt_Kombination2 In akt_iDach_KombiList.getKombinationen
                                ' Partners equal to the base under Data's two-argument Equals are
                                ' skipped.
                                If akt_Grundkombination.Equals(akt_Grundkombination, akt_Kombination2) Then
                                    Continue For
                                End If

                                ' The distance between the two combinations' ratios is in
                                ' percentage points, queried with (True, True, 1).
                                akt_distance = Math.Abs(akt_Grundkombination.getLeistungsverhaeltnis_prozent(True, True, 1) - akt_Kombination2.getLeistungsverhaeltnis_prozent(True, True, 1))

                                If akt_distance <= p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent Then
                                    If kombination2 Is Nothing Then
                                        kombination2 = akt_Kombination2
                                    Else
                                        ' A strictly smaller distance replaces the current
                                        ' partner, so on a tie the earlier candidate in the roof
                                        ' list wins.
                                        If akt_distance < Math.Abs(akt_Grundkombination.getLeistungsverhaeltnis_prozent(True, True, 1) - kombination2.getLeistungsverhaeltnis_prozent(True, True, 1)) Then
                                            akt_distance = Math.Abs(akt_Grundkombination.getLeistungsverhaeltnis_prozent(True, True, 1) - kombination2.getLeistungsverhaeltnis_prozent(True, True, 1))
                                            kombination2 = akt_Kombination2
                                        End If
                                    End If
                                End If

                            Next

                            ' The new Data concatenates the Verschaltungen and multiplicities of
                            ' base and partner.
                            If kombination2 IsNot Nothing Then
                                akt_neue_Kombination = New Auslegung.Kombination.Data
                                akt_neue_Kombination.addVerschaltungRange(akt_Grundkombination.getVerschaltungen, akt_Grundkombination.m_listVerschaltungenWieOft)
                                akt_neue_Kombination.addVerschaltungRange(kombination2.getVerschaltungen, kombination2.m_listVerschaltungenWieOft)
                                akt_neu_KombiList.addKombination(akt_neue_Kombination)
                            End If

                        Next

                        ' An empty merge means no combination spans all roofs processed so far, so
                        ' the sub returns with Nothing.
                        If akt_neu_KombiList IsNot Nothing AndAlso akt_neu_KombiList.getKombinationen IsNot Nothing AndAlso akt_neu_KombiList.getKombinationen.Count > 0 Then
                            akt_WR1_KombiList = akt_neu_KombiList
                            r_KombiList = akt_WR1_KombiList
                        Else
                            r_KombiList = Nothing
                            Return
                        End If

                    End If


                Else
                    ' This roof produced nothing, so the result is cleared and the loop ends.
                    r_KombiList = Nothing
                    Exit For
                End If

            Next
            Return

        End Sub


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Stellt über die Verschaltung aller Teilgeneratoren an einen WR sicher, dass alle Module verschaltet sind
        ''' </summary>
        ''' <param name="p_ListeDachInfo">Liste der Dachinfos</param>
        ''' <param name="p_Verschaltungsliste">Liste die Verschaltungen, die diese Anforderung erfüllen können.</param>
        ''' <param name="r_KombiList">Liste mit verschiedenen Kombinationen.</param>
        Private Function verschalteAlleTeilgeneratorenAufEinenWRTyp(ByVal p_ListeDachInfo As List(Of DachInfo), _
                                                                    ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                                                                    ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                                                                    ByVal p_Verschaltungsliste As List(Of Verschaltung), _
                                                                    ByRef r_KombiList As Auslegung.Kombination.DataList, _
                                                                    ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean, _
                                                                    ByVal p_AnzahlKombinationenProFunktion As Integer, _
                                                                    ByVal p_AuslegungCancel As Object) As Integer
            ' With Option Strict Off, Return False in this Integer function yields 0.
            Dim ListeDachInfo As List(Of DachInfo) = p_ListeDachInfo
            If ListeDachInfo Is Nothing Then Return False

            ' An empty or missing list yields 0 and r_KombiList is not touched.
            If p_Verschaltungsliste Is Nothing Then Return False
            If p_Verschaltungsliste.Count = 0 Then Return False

            ' Counts attempts in the first pass and additions in the second; compared against
            ' p_AnzahlKombinationenProFunktion.
            Dim anzahlGefundenerKombinationen As Integer = 0

            'Wenn es mehrere Werte gibt, die sich mit Modulanzahl teilen

            'Zuerst die nicht parallele Verschaltung



            Dim filteredList As List(Of Verschaltung) = p_Verschaltungsliste

            Dim i As Integer
            ' Keeps only Verschaltungen that put a nonzero number of modules on every roof and
            ' whose count divides that roof's module total. AndAlso makes sure Mod never runs with
            ' a zero divisor. ToList evaluates each pass at once, and each pass narrows the result
            ' of the previous one.
            For i = 0 To ListeDachInfo.Count - 1
                Dim tempi As Integer = i

                filteredList = (From verSuchliste In filteredList Where verSuchliste.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(tempi).DachID) <> 0 AndAlso ListeDachInfo.Item(tempi).AnzahlModule Mod verSuchliste.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(tempi).DachID) = 0).ToList
            Next


            Dim ver As Verschaltung
            ' First pass: every surviving Verschaltung is added once, with multiplicity 1,
            ' whatever the quotient of roof modules to its modules is.
            For Each ver In filteredList
                anzahlGefundenerKombinationen += 1

                ' The counter has already been increased, but on cancel the function reports 0.
                ' Combinations added earlier stay in r_KombiList.
                If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then
                    Return 0
                End If

                ' A copy is stored so the combination does not share the Verschaltung object held
                ' in the input list.
                Dim newVer As Verschaltung = ver.copy
                Dim verDataNew As New Auslegung.Kombination.Data

                verDataNew.addVerschaltung(newVer, 1)
                ' The module total handed to addKombination comes from the Verschaltung's own
                ' terminal array, not from the roofs.
                r_KombiList.addKombination(verDataNew, ver.ArrAnschlussklemmen.getAnzahlModule(False), p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, True, CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel))

                ' Stops as soon as the per-function quota is reached; with a quota of 1 only the
                ' first match is added.
                If anzahlGefundenerKombinationen >= p_AnzahlKombinationenProFunktion Then
                    Return anzahlGefundenerKombinationen
                End If

            Next ver


            '2. Parallele Verschaltung
            'Wenn es mehrere Werte gibt, die sich mit Modulanzahl teilen

            'Es darf nie eine Verschaltung kommen, wo ein Wert in der internen Verschaltung größer ist als die Modulanzahl
            'also nur gute Verschaltungen anzeigen, die auch für alle Dachinfos funktionieren

            If anzahlGefundenerKombinationen <= 5 OrElse Not p_BeachteMaxAnzahlBeiHochskallieren Then
                ' The second pass runs only when few combinations were found or the cap is not to
                ' be honoured. It rebuilds the same divisibility filter from the full input list,
                ' so a Verschaltung already added once can be added again with a higher
                ' multiplicity.
                filteredList = p_Verschaltungsliste

                For i = 0 To ListeDachInfo.Count - 1
                    Dim tempi As Integer = i
                    filteredList = (From verSuchliste In filteredList Where verSuchliste.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(tempi).DachID) <> 0 AndAlso ListeDachInfo.Item(tempi).AnzahlModule Mod verSuchliste.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(tempi).DachID) = 0).ToList
                Next

                ' Second pass: a Verschaltung qualifies only if the same number of parallel copies
                ' fills every roof exactly.
                For Each ver In filteredList

                    'Wenn alle Werte in der Internen Verschaltung Sich mit der Anzahl Dachinfo.Anzahlmodule teilen, dann ist es ok
                    Dim passend As Boolean = True
                    ' -1 marks "not yet set"; it stays -1 when ListeDachInfo is empty, and the
                    ' check below then skips the entry.
                    Dim anzParallelgeschaltet As Integer = -1

                    Dim j As Integer
                    For j = 0 To ListeDachInfo.Count - 1
                        If anzParallelgeschaltet < 0 Then
                            ' The first roof fixes the required parallel count, as an integer
                            ' quotient.
                            anzParallelgeschaltet = ListeDachInfo.Item(j).AnzahlModule \ ver.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(j).DachID)
                        End If

                        ' Example: roofs with 20 and 30 modules and a Verschaltung using 4 and 6
                        ' give 5 and 5, so it fits with 5 copies. Using 2 and 6 gives 10 and 5, so
                        ' it is rejected.
                        If anzParallelgeschaltet <> ListeDachInfo.Item(j).AnzahlModule \ ver.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(j).DachID) Then
                            passend = False
                            Exit For
                        End If
                    Next

                    ' Rejects mismatched quotients and the unset or zero case.
                    If Not passend OrElse anzParallelgeschaltet <= 0 Then Continue For


                    Dim newVer As Verschaltung = ver.copy
                    Dim verDataNew As New Auslegung.Kombination.Data


                    ' The copy is added with the common quotient as its multiplicity.
                    verDataNew.addVerschaltung(newVer, anzParallelgeschaltet)
                    r_KombiList.addKombination(verDataNew, ver.ArrAnschlussklemmen.getAnzahlModule(False), p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, True, CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel))

                    ' In this pass the counter rises only after a successful addition.
                    anzahlGefundenerKombinationen += 1

                    ' The quota is shared with the first pass, so a first pass that filled it
                    ' never reaches this point.
                    If anzahlGefundenerKombinationen >= p_AnzahlKombinationenProFunktion Then
                        Return anzahlGefundenerKombinationen
                    End If


                Next ver

            End If

            ' Returns the total over both passes; it can be lower than the quota when candidates
            ' ran out.
            Return anzahlGefundenerKombinationen

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Stellt über die Verschaltung aller Teilgeneratoren an einen WR sicher, dass alle Module verschaltet sind
        ''' </summary>
        ''' <param name="p_ListeDachInfo">Liste der Dachinfos</param>
        ''' <param name="p_Verschaltungsliste">Liste die Verschaltungen, die diese Anforderung erfüllen können.</param>
        ''' <param name="r_KombiList">Liste mit verschiedenen Kombinationen.</param>
        Private Function verschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen(ByVal p_ListeDachInfo As List(Of DachInfo), _
                                                                   ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                                                                   ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                                                                   ByVal p_Verschaltungsliste As List(Of Verschaltung), _
                                                                   ByRef r_KombiList As Auslegung.Kombination.DataList, _
                                                                   ByVal p_VerschiebungsFaktor As Double, _
                                                                   ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
                                                                   ByVal p_AnzahlKombinationenProFunktion As Integer, _
                                                                   ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double, _
                                                                   ByVal p_AuslegungCancel As Object) As Integer


            ' No roofs, no list or an empty list each yield 0 without touching r_KombiList.
            Dim ListeDachInfo As List(Of DachInfo) = p_ListeDachInfo
            If ListeDachInfo Is Nothing Then Return 0

            If p_Verschaltungsliste Is Nothing Then Return 0
            If p_Verschaltungsliste.Count = 0 Then Return 0

            ' Lower bound, as a fraction, for how far the first Verschaltung's multiplicity may
            ' drop below its maximum. Example: a deviation of 0.2 gives 0.8.
            Dim minimaleModulAnzahlImVerhältnisWR1WR2 As Double = 1 - p_ProzentualeAbweichungEinzelnerVerschaltungen
            Dim anzahlGefundenerKombinationen As Integer = 0
            Dim maxAnzWR2 As Integer = -1

            ' Return Nothing in an Integer function yields 0.
            If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then
                Return Nothing
            End If

            '0. Anhand der Leistungsverhältnisse die Typen Wechdelrichter bestimmen.
            Dim filteredList As List(Of Verschaltung) = p_Verschaltungsliste
            Dim i As Integer
            ' A Verschaltung survives only if its ratio, queried with (True, False,
            ' p_VerschiebungsFaktor), lies within ± tolerance of every roof's ratio. Example:
            ' roofs at 90 % and 100 % with tolerance 8 leave the band 92–98 %.
            For i = 0 To ListeDachInfo.Count - 1
                Dim openi As Integer = i
                If filteredList IsNot Nothing Then
                    filteredList = (From verSuchliste In filteredList Where verSuchliste.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) >= ListeDachInfo.Item(openi).Leistungsverhaeltnis_prozent - p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent AndAlso verSuchliste.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) <= ListeDachInfo.Item(openi).Leistungsverhaeltnis_prozent + p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent).ToList
                End If
            Next
            ' Returns 0 (via Nothing) when no Verschaltung fits every roof's ratio band.
            If filteredList Is Nothing OrElse filteredList.Count = 0 Then Return Nothing

            Dim ver1 As Verschaltung
            ' Each ver1 is tried as the first inverter type; at most one combination is produced
            ' per ver1.
            For Each ver1 In filteredList

                maxAnzWR2 = -1
                Dim passend As Boolean = True
                Dim m As Integer

                ' Computes the largest multiplicity of ver1 that fits on every roof, as the
                ' minimum over the roofs.
                For m = 0 To ListeDachInfo.Count - 1
                    Dim anzWR2 As Integer
                    anzWR2 = ver1.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(m).DachID)
                    ' In the symmetric case ver1 must occupy every roof; a roof it leaves empty
                    ' rejects it.
                    If anzWR2 = 0 Then
                        passend = False
                        Exit For
                    End If

                    ' Example: roofs with 40 and 25 modules, ver1 using 6 and 4: floor(40/6) = 6
                    ' and floor(25/4) = 6, so the maximum is 6.
                    Dim aktMaxAnzWR2 = Math.Floor(ListeDachInfo.Item(m).AnzahlModule / anzWR2)
                    If aktMaxAnzWR2 = 0 Then
                        passend = False
                        Exit For
                    End If


                    ' The first roof initialises the value and later roofs can only lower it.
                    If maxAnzWR2 < 0 Then maxAnzWR2 = aktMaxAnzWR2
                    If maxAnzWR2 > aktMaxAnzWR2 Then maxAnzWR2 = aktMaxAnzWR2

                Next m

                ' Skips ver1 when no roof was evaluated or no copy fits.
                If maxAnzWR2 <= 0 Then Continue For

                If passend Then

                    ' Implicit Double to Integer conversion rounds to nearest, ties to even.
                    ' Example: 6 × 0.8 = 4.8 becomes 5, and 5 × 0.9 = 4.5 becomes 4.
                    Dim maxAnzWR2_2 As Integer = maxAnzWR2 * minimaleModulAnzahlImVerhältnisWR1WR2

                    ' Keeps at least one copy as the lower bound of the descending search.
                    If maxAnzWR2_2 = 0 Then maxAnzWR2_2 = 1

                    ' Tries multiplicities from the largest downwards; the first one that yields a
                    ' complete combination ends the search for this ver1.
                    For i2 = maxAnzWR2 To maxAnzWR2_2 Step -1

                        Dim passendZaehler As Boolean = True

                        '2te Verschaltung Bestimmen
                        Dim listAnzahlModulenverblieben As New List(Of Integer)
                        Dim j As Integer
                        ' Remaining modules per roof after i2 copies of ver1, in the same order as
                        ' ListeDachInfo. Example: with i2 = 6 the roofs with 40 and 25 modules
                        ' keep 4 and 1.
                        For j = 0 To ListeDachInfo.Count - 1

                            Dim anzModule1 As Integer = ver1.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(j).DachID) * i2

                            Dim verbliebenAnzahlN As Integer = ListeDachInfo.Item(j).AnzahlModule - anzModule1
                            ' The symmetric variant needs a positive remainder on every roof for
                            ' the second type; zero or negative rejects this i2.
                            If verbliebenAnzahlN <= 0 Then
                                passendZaehler = False
                                listAnzahlModulenverblieben = New List(Of Integer)
                                Exit For
                            End If

                            listAnzahlModulenverblieben.Add(ListeDachInfo.Item(j).AnzahlModule - anzModule1)
                        Next j

                        If Not passendZaehler Then Continue For
                        ' The partner is searched in the full input list, not the ratio-filtered
                        ' one. The search receives the remainders, i2, ver1's ratio, the tolerance
                        ' and ver1's inverter Typ and Hersteller.
                        Dim ver2 As Verschaltung = findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(p_Verschaltungsliste, ListeDachInfo, listAnzahlModulenverblieben, i2, ver1.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor), p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, p_VerschiebungsFaktor, ver1.Wechselrichter.Typ, ver1.Wechselrichter.Hersteller)
                        If ver2 Is Nothing Then Continue For

                        Dim wieoftPassendesverhältnis_AnzahlGleichgeschaltete As Integer = -1

                        ' ver2's multiplicity must be the same integer quotient on every roof.
                        ' Example: remainders 4 and 1 with ver2 using 4 and 1 give 1 and 1.
                        For m = 0 To listAnzahlModulenverblieben.Count - 1
                            Dim anzModule2 As Integer = ver2.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(m).DachID)
                            If wieoftPassendesverhältnis_AnzahlGleichgeschaltete < 0 Then wieoftPassendesverhältnis_AnzahlGleichgeschaltete = listAnzahlModulenverblieben.Item(m) \ anzModule2

                            If wieoftPassendesverhältnis_AnzahlGleichgeschaltete <> listAnzahlModulenverblieben.Item(m) \ anzModule2 Then
                                passendZaehler = False
                                ' Continue For here only advances the roof loop; the flag set just
                                ' before makes the check after the loop skip this i2.
                                Continue For
                            End If

                        Next m

                        ' A disagreeing quotient discards this i2 and tries the next smaller one.
                        If Not passendZaehler Then Continue For

                        'Nun eine neue Kombination erstellen
                        Dim v1 As Verschaltung = ver1.copy
                        ' Both Verschaltungen are copied so the stored combination does not share
                        ' objects with the input list.
                        Dim v2 As Verschaltung = ver2.copy

                        ' The combination holds ver1 i2 times and ver2 with the common quotient.
                        ' In the example that is ver1 ×6 and ver2 ×1.
                        Dim d1 As New Auslegung.Kombination.Data
                        d1.addVerschaltung(v1, i2)
                        d1.addVerschaltung(v2, wieoftPassendesverhältnis_AnzahlGleichgeschaltete)

                        ' Here the module total comes from the combination itself rather than from
                        ' a single Verschaltung.
                        r_KombiList.addKombination(d1, d1.getAnzahlPVModule(False), p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, True, CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel))

                        ' Only successful additions count toward the quota.
                        anzahlGefundenerKombinationen += 1
                        'Auf Anzahl Durchläufe beschränken. Die Kombinationen machen nach hinten hin einfach keinen sinn
                        If anzahlGefundenerKombinationen >= p_AnzahlKombinationenProFunktion Then
                            Return anzahlGefundenerKombinationen
                        End If

                        ' After one successful combination, smaller multiplicities of the same
                        ' ver1 are not tried.
                        Exit For

                    Next i2

                Else

                    Continue For
                End If


            Next ver1

            ' A cancel during the search is reported as 0 (Nothing), although combinations already
            ' added remain in r_KombiList.
            If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then
                Return Nothing
            End If

            ' Count of combinations added; zero when no ver1 found a fitting partner.
            Return anzahlGefundenerKombinationen

        End Function

        ''' <summary>
        ''' Versucht Generatoren an zwei verschiedene WR Typen an zu Schließen.
        ''' </summary>
        ''' <param name="p_ListeDachInfo">Liste mit Infos über die einzelnen Dächer</param>
        ''' <param name="p_SKV">Infos die WR Typ Kombinationen enthaltn.</param>
        ''' <param name="r_KombiList">ByRef Liste der Kombinationen. Als Return verwendbar</param>
        Private Function verschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen(ByVal p_ListeDachInfo As List(Of DachInfo), _
                                                           ByVal p_PhasenSchieflastACseitigignorieren As Boolean, _
                                                           ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, _
                                                           ByVal p_SKV As Object, _
                                                           ByRef r_KombiList As Auslegung.Kombination.DataList, _
                                                           ByVal p_VerschiebungsFaktor As Double, _
                                                           ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, _
                                                           ByVal p_AnzahlKombinationenProFunktion As Integer, _
                                                           ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double, _
                                                           ByVal p_AuslegungCancel As Object) As Integer

            ' Unlike the other functions, ListeDachInfo is used without a Nothing check.
            Dim ListeDachInfo As List(Of DachInfo) = p_ListeDachInfo
            ' Without a SkalierungsVerwaltung no key can be searched and 0 is returned.
            If p_SKV Is Nothing Then Return 0

            ' An early cancel returns 0 through Nothing.
            If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then
                Return Nothing
            End If

            Dim anzahlGefundenerKombinationen As Integer = 0
            Dim maxAnzWR2 As Integer = -1

            ' Same lower-bound fraction as in the symmetric variant; for example 0.2 gives 0.8.
            Dim minimaleModulAnzahlImVerhältnisWR1WR2 As Double = 1 - p_ProzentualeAbweichungEinzelnerVerschaltungen

            'Bis 3 WR eignen sich für gleiches Verschaltungsverhältnis.


            'Start Die Verschaltung auf eine optimale Leistung hinsichtlich der Wechselrichterverschaltung ausgleichen.
            Dim strkey As String
            ' Each key of the SkalierungsVerwaltung supplies its own list of candidates for the
            ' first inverter type.
            For Each strkey In CType(p_SKV, SkalierungsVerwaltung).getKeys()

                'verschaltungsliste
                Dim filteredList As List(Of Verschaltung) = CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(strkey)

                '0. Anhand der Leistungsverhältnisse die Typen Wechdelrichter bestimmen.
                Dim i As Integer
                ' Same ratio-band intersection as the symmetric variant, except the ratio is
                ' queried with (True, True, p_VerschiebungsFaktor).
                For i = 0 To ListeDachInfo.Count - 1
                    Dim openi As Integer = i
                    If filteredList IsNot Nothing Then
                        filteredList = (From verSuchliste In filteredList Where verSuchliste.getLeistungsverhaeltnis_prozent(True, True, p_VerschiebungsFaktor) >= ListeDachInfo.Item(openi).Leistungsverhaeltnis_prozent - p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent AndAlso verSuchliste.getLeistungsverhaeltnis_prozent(True, True, p_VerschiebungsFaktor) <= ListeDachInfo.Item(openi).Leistungsverhaeltnis_prozent + p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent).ToList
                    End If
                Next

                ' Keys with no Verschaltung in the band are skipped instead of ending the
                ' function.
                If filteredList Is Nothing OrElse filteredList.Count = 0 Then Continue For


                Dim ver1 As Verschaltung
                ' Each ver1 from this key is tried once; at most one combination is produced per
                ' ver1.
                For Each ver1 In filteredList

                    maxAnzWR2 = -1
                    Dim passend As Boolean = True
                    Dim m As Integer

                    ' Only roofs on which ver1 places modules limit its multiplicity, so ver1 may
                    ' leave some roofs entirely to the second type.
                    For m = 0 To ListeDachInfo.Count - 1
                        Dim anzWR2 As Integer = ver1.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(m).DachID)
                        If anzWR2 > 0 Then

                            ' Example: ver1 uses 8 modules on a roof of 30 and none on a roof of
                            ' 20. Only the first roof counts, giving a maximum of 3.
                            Dim aktMaxAnzWR2 = Math.Floor(ListeDachInfo.Item(m).AnzahlModule / anzWR2)
                            If aktMaxAnzWR2 = 0 Then
                                passend = False
                                Exit For
                            End If

                            If maxAnzWR2 < 0 Then maxAnzWR2 = aktMaxAnzWR2
                            If maxAnzWR2 > aktMaxAnzWR2 Then maxAnzWR2 = aktMaxAnzWR2
                        End If
                    Next m

                    ' A ver1 that occupies no roof keeps -1 and is skipped.
                    If maxAnzWR2 <= 0 Then Continue For

                    If passend Then

                        ' Implicit narrowing rounds to nearest, ties to even; for example 3 × 0.8
                        ' = 2.4 becomes 2.
                        Dim maxAnzWR2_2 As Integer = maxAnzWR2 * minimaleModulAnzahlImVerhältnisWR1WR2

                        If maxAnzWR2_2 = 0 Then maxAnzWR2_2 = 1

                        ' Multiplicities are tried from the largest down to the rounded lower
                        ' bound.
                        For i2 = maxAnzWR2 To maxAnzWR2_2 Step -1

                            Dim passendZaehler As Boolean = True

                            '2te Verschaltung Bestimmen
                            Dim listAnzahlModulenverblieben As New List(Of Integer)
                            Dim j As Integer
                            ' A remainder of zero is allowed here, so a roof fully covered by ver1
                            ' simply needs nothing from the second type. Only a negative remainder
                            ' rejects this i2. In the example, i2 = 3 leaves 6 and 20.
                            For j = 0 To ListeDachInfo.Count - 1

                                Dim anzModule1 As Integer = ver1.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(j).DachID) * i2

                                Dim verbliebenAnzahlN As Integer = ListeDachInfo.Item(j).AnzahlModule - anzModule1
                                If verbliebenAnzahlN < 0 Then
                                    passendZaehler = False
                                    listAnzahlModulenverblieben = New List(Of Integer)
                                    Exit For
                                End If

                                listAnzahlModulenverblieben.Add(ListeDachInfo.Item(j).AnzahlModule - anzModule1)
                            Next j

                            If Not passendZaehler Then Continue For

                            ' Builds the lookup key from the DachIDs that still have modules left.
                            ' Example: roofs with IDs 1, 2 and 3 and remainders 4, 0 and 2 give
                            ' "1,3," before trimming.
                            Dim akt_strkey As String = String.Empty
                            For j = 0 To listAnzahlModulenverblieben.Count - 1
                                If listAnzahlModulenverblieben.Item(j) > 0 Then akt_strkey = akt_strkey & ListeDachInfo.Item(j).DachID & ","
                            Next j
                            ' An empty key means ver1 alone covered every roof. No combination is
                            ' formed for that i2, and the next smaller one is tried.
                            If akt_strkey <> String.Empty Then

                                If akt_strkey = "" Then Continue For

                                ' Drops the trailing comma so the key has the form the
                                ' SkalierungsVerwaltung stores.
                                akt_strkey = akt_strkey.Substring(0, akt_strkey.Length - 1)
                                ' The second type must come from the list registered for exactly
                                ' this set of roofs; without such a list this i2 is skipped.
                                If CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(akt_strkey) IsNot Nothing Then

                                    ' The partner search receives the remainders, i2, ver1's
                                    ' ratio, the tolerance and ver1's Typ and Hersteller.
                                    Dim ver2 As Verschaltung = findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(CType(p_SKV, SkalierungsVerwaltung).getVerschaltungsliste(akt_strkey), ListeDachInfo, listAnzahlModulenverblieben, i2, ver1.getLeistungsverhaeltnis_prozent(True, True, p_VerschiebungsFaktor), p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent, p_VerschiebungsFaktor, ver1.Wechselrichter.Typ, ver1.Wechselrichter.Hersteller)
                                    If ver2 IsNot Nothing Then
                                        Dim wieoftPassendesverhältnis_AnzahlGleichgeschaltete As Integer = -1

                                        ' Only roofs where ver2 places modules take part in the
                                        ' quotient check, so roofs it does not touch impose no
                                        ' condition here.
                                        For m = 0 To listAnzahlModulenverblieben.Count - 1
                                            Dim anzModule2 As Integer = ver2.getAnzahlModuleAufInternerVerschaltungen(ListeDachInfo.Item(m).DachID)
                                            If anzModule2 <> 0 Then
                                                If wieoftPassendesverhältnis_AnzahlGleichgeschaltete < 0 Then wieoftPassendesverhältnis_AnzahlGleichgeschaltete = listAnzahlModulenverblieben.Item(m) \ anzModule2

                                                ' Differing integer quotients across ver2's roofs
                                                ' mark the pair as unusable; Continue For only
                                                ' advances the roof loop.
                                                If wieoftPassendesverhältnis_AnzahlGleichgeschaltete <> listAnzahlModulenverblieben.Item(m) \ anzModule2 Then
                                                    passendZaehler = False
                                                    Continue For
                                                End If
                                            End If

                                        Next m

                                        ' Moves on to the next smaller i2 when ver2 cannot be
                                        ' repeated uniformly.
                                        If Not passendZaehler Then
                                            Continue For
                                        End If

                                        'Nun eine neue Kombination erstellen
                                        Dim v1 As Verschaltung = ver1.copy
                                        Dim v2 As Verschaltung = ver2.copy

                                        ' Stores copies of ver1 (i2 times) and ver2 (common
                                        ' quotient times) in one new combination.
                                        Dim d1 As New Auslegung.Kombination.Data
                                        d1.addVerschaltung(v1, i2)
                                        d1.addVerschaltung(v2, wieoftPassendesverhältnis_AnzahlGleichgeschaltete)

                                        ' The module total passed along is the combination's own
                                        ' PV module count.
                                        r_KombiList.addKombination(d1, d1.getAnzahlPVModule(False), p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, True, CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel))

                                        anzahlGefundenerKombinationen += 1
                                        'Auf Anzahl Durchläufe beschränken. Die Kombinationen machen nach hinten hin einfach keinen sinn
                                        If anzahlGefundenerKombinationen >= p_AnzahlKombinationenProFunktion Then
                                            ' The quota ends the whole search across all keys.
                                            Return anzahlGefundenerKombinationen
                                        End If

                                        ' One combination per ver1: after success, smaller
                                        ' multiplicities are not tried.
                                        Exit For

                                    End If

                                End If


                            End If

                        Next i2

                    End If

                Next ver1


                ' Cancel is checked once per key, after that key's search; the 0 returned ignores
                ' the combinations already added.
                If CType(p_AuslegungCancel, UebergabeParameter.AuslegungCancel).Cancel Then
                    Return Nothing
                End If

            Next strkey


            ' Total additions across all keys; 0 when no key produced a complete pair.
            Return anzahlGefundenerKombinationen

        End Function


    End Module

End Namespace
