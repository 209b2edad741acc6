' Lays out inverters for several roofs one roof at a time, then chains the per-roof results into
' combined combinations. Berechne works through the roofs in list order. For each roof,
' verschalteModulanzahlAufZweiWRTypen builds combinations of anzahlA inverters of configuration A
' and b inverters of configuration B whose module total exactly equals that roof's module count.
' From the second roof on, each combination built so far is merged with the closest-matching
' combination of the current roof, judged by power ratio, so the result grows by one roof per
' step. The AuslegungCancel object is polled throughout, and Ergebnis filters whatever Berechne
' left in m_Ergebnis.
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.[Interface].Artikel


Namespace MehrereDaecher
    Public Class VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltungThread

#Region "Declaration"
        Implements IHochskallieren



        ''' <summary>
        ''' Roofs are processed in this order, and each roof is merged into the result built from
        ''' all earlier ones.
        ''' </summary>
        Private ReadOnly m_ListeDachInfo As List(Of DachInfo)
        Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
        ''' <summary>
        ''' Upper bound for the count b of the second inverter configuration; b is counted down from
        ''' here to 1, so a value below 1 yields no combinations.
        ''' </summary>
        Private ReadOnly m_MaxAnzahlWechselrichterDesZweitenTypes As Integer
        Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
        Private ReadOnly m_VerschiebungsFaktor As Double
        Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
        Private ReadOnly m_AuslegungCancel As AuslegungCancel

        ''' <summary>
        ''' Built from the full Verschaltung list in the constructor and asked for one list per
        ''' roof, keyed by the DachID string.
        ''' </summary>
        Private m_SkV As SkalierungsVerwaltung

        ''' <summary>
        ''' Starts as an empty DataList, stays so if the run exits early, is set to Nothing when a
        ''' roof or a merge step yields nothing, and otherwise holds the merged result.
        ''' </summary>
        Private m_Ergebnis As DataList

        ''' <summary>
        ''' Used only by the filter in Ergebnis, together with m_AllgemeineMethoden.
        ''' </summary>
        Private m_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante)
        Private m_AllgemeineMethoden As AllgemeineMethoden
#End Region ' Declaration

#Region "Constructor"
        Sub New(p_ListeDachInfo As List(Of DachInfo),
                p_MaximaleSchwelleACSchieflast_kVA As Double,
                p_Verschaltungsliste As List(Of Verschaltung),
                p_MaxAnzahlWechselrichterDesZweitenTypes As Integer,
                p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                p_VerschiebungsFaktor As Double,
                p_AnzahlKombinationenProFunktion As Integer,
                p_AuslegungCancel As AuslegungCancel,
                p_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante))
            m_ListeDachInfo = p_ListeDachInfo
            m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
            m_MaxAnzahlWechselrichterDesZweitenTypes = p_MaxAnzahlWechselrichterDesZweitenTypes
            m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
            m_VerschiebungsFaktor = p_VerschiebungsFaktor
            m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
            m_AuslegungCancel = p_AuslegungCancel
            ' Only the Verschaltung list is handed to SkalierungsVerwaltung; the per-roof lists
            ' are fetched from it later.
            m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)
            m_Ergebnis = New DataList
            m_AllgemeineMethoden = New AllgemeineMethoden
            m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
        End Sub
#End Region ' Constructor

#Region "Methods"

        ''' <summary>
        ''' Starten der Berechung.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Berechne() Implements IHochskallieren.Berechne

            Dim startzeit As DateTime = Now

            ' Leaves its outcome in m_Ergebnis; nothing is returned.
            VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung()

            Dim dauer As TimeSpan = Now - startzeit

            Dim anzahlKombinationen As Integer = 0

            'Wenn Berechnung abgrebrochen wurde, wurde kein Ergebnis erzeugt
            If m_Ergebnis IsNot Nothing AndAlso m_Ergebnis.getKombinationen IsNot Nothing Then
                anzahlKombinationen = m_Ergebnis.getKombinationen.Count
            End If

        End Sub

        ''' <summary>
        ''' Hier erfolgt die eigentliche Berechnung
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub VerschalteMehereDaecherJeweilsEinzelnAufzweiVerschaltung()
            Dim Ergebnis As DataList
            Dim Ergebnis_Old As DataList
            Dim ErgebnisTeilB As DataList

            ' Exits without touching m_Ergebnis, so Ergebnis then sees the empty DataList from the
            ' constructor.
            If m_SkV Is Nothing Then Exit Sub

            'Prüfen, ob für jedes Dach eine Verschaltungsliste existiert
            For dachIndex = 0 To m_ListeDachInfo.Count - 1
                ' A single roof without a list stops the whole run before any roof is calculated.
                If m_SkV.getVerschaltungsliste(m_ListeDachInfo(dachIndex).DachID.ToString) Is Nothing Then Exit Sub
            Next

            Ergebnis = Nothing

            For dachIndex = 0 To m_ListeDachInfo.Count - 1

                ' Holds the result accumulated over all earlier roofs, not just the previous roof
                ' alone.
                Ergebnis_Old = Ergebnis

                ' True is passed so that AC-side phase imbalance is ignored for every roof; the
                ' roof's own Verschaltung list is the search space.
                Ergebnis = verschalteModulanzahlAufZweiWRTypen(m_ListeDachInfo(dachIndex).AnzahlModule, True, m_MaximaleSchwelleAcSchieflast_KVa, m_SkV.getVerschaltungsliste(m_ListeDachInfo(dachIndex).DachID.ToString),
                                                               m_MaxAnzahlWechselrichterDesZweitenTypes, m_VerschiebungsFaktor, m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_AnzahlKombinationenProFunktion, m_AuslegungCancel)

                ' A roof with no valid combination, including a run cancelled before one was
                ' found, leaves no result for the whole set of roofs.
                If Ergebnis Is Nothing OrElse Ergebnis.getKombinationen Is Nothing OrElse Ergebnis.getKombinationen.Count <= 0 Then
                    m_Ergebnis = Nothing
                    Exit Sub
                End If

                'Berechung für den Fall, dass ein Ergebnis für das vorherige Dach existiert
                If Ergebnis_Old IsNot Nothing Then
                    ' Collects one merged combination for each accumulated combination that finds
                    ' a partner on the current roof.
                    ErgebnisTeilB = New DataList

                    For Each kombinationBisher In Ergebnis_Old.getKombinationen
                        Dim DeltaLV As Double
                        ' Reset for each accumulated combination so partners are never carried
                        ' over between them.
                        Dim partnerKombination As Kombination.Data = Nothing
                        For Each kandidat In Ergebnis.getKombinationen
                            'Wenn es eine der bereits im Ergebnis enthaltene Kombination dann überspringen
                            If Kombination.Data.Equals(kombinationBisher, kandidat) Then Continue For

                            ' Both power ratios are taken with the same arguments (True, True, 1),
                            ' so the shift factor is not applied in this comparison.
                            DeltaLV = Math.Abs(kombinationBisher.getLeistungsverhaeltnis_prozent(True, True, 1) - kandidat.getLeistungsverhaeltnis_prozent(True, True, 1))

                            ' Candidates beyond the allowed ratio difference are never partners.
                            ' Example with limit 5 and an accumulated ratio of 95%: a 97%
                            ' candidate becomes the partner first; a later 94% candidate (delta 1
                            ' < |95 − 97| = 2) replaces it.
                            If DeltaLV <= m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent Then
                                'Suchen einer optimalen Kombination
                                If partnerKombination Is Nothing Then
                                    partnerKombination = kandidat
                                ElseIf DeltaLV < Math.Abs(kombinationBisher.getLeistungsverhaeltnis_prozent(True, True, 1) - partnerKombination.getLeistungsverhaeltnis_prozent(True, True, 1)) Then
                                    DeltaLV = Math.Abs(kombinationBisher.getLeistungsverhaeltnis_prozent(True, True, 1) - partnerKombination.getLeistungsverhaeltnis_prozent(True, True, 1))
                                    partnerKombination = kandidat
                                End If
                            End If
                        Next

                        ' Accumulated combinations without a partner are dropped from the result.
                        If partnerKombination Is Nothing Then Continue For

                        Dim vereinigteKombination As New Kombination.Data
                        ' Both sides keep their own Verschaltungen with their counts, so the
                        ' merged combination covers every roof handled so far.
                        vereinigteKombination.addVerschaltungRange(kombinationBisher.getVerschaltungen(False), kombinationBisher.m_listVerschaltungenWieOft)
                        vereinigteKombination.addVerschaltungRange(partnerKombination.getVerschaltungen(False), partnerKombination.m_listVerschaltungenWieOft)
                        ' Added without the module-count and imbalance checks that the per-roof
                        ' search applies.
                        ErgebnisTeilB.addKombination(vereinigteKombination)

                    Next

                    ' ErgebnisTeilB is always created here, so in practice this tests for zero
                    ' pairings, which ends the run with no result.
                    If ErgebnisTeilB Is Nothing OrElse ErgebnisTeilB.getKombinationen Is Nothing OrElse ErgebnisTeilB.getKombinationen.Count <= 0 Then
                        m_Ergebnis = Nothing
                        Exit Sub
                    End If

                    ' The merged set becomes the base that the next roof is paired against.
                    Ergebnis = ErgebnisTeilB
                End If

                ' Updated after every roof, so m_Ergebnis holds the result for all roofs once the
                ' loop completes.
                m_Ergebnis = Ergebnis

            Next

        End Sub

        ''' <summary>
        ''' Die Methode verschalte die Modulanzahl für zwei Typ
        ''' </summary>
        ''' <param name="p_Modulanzahl">Modulanzahl</param>
        ''' <remarks></remarks>
        Private Function verschalteModulanzahlAufZweiWRTypen(ByVal p_Modulanzahl As Integer,
                                                             ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                                                             ByVal p_MaximaleSchwelleAcSchieflastKVa As Double,
                                                             ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                             ByVal p_MaxAnzVerschaltungB As Integer,
                                                             ByVal p_VerschiebungsFaktor As Double,
                                                             ByVal p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double,
                                                             ByVal p_AnzahlKombinationenProFunktion As Integer,
                                                             ByVal p_AuslegungCancel As AuslegungCancel) As DataList


            ' Counts every combination passed to addKombination, whether or not it is accepted,
            ' and caps the work at p_AnzahlKombinationenProFunktion. With a cap of zero or below,
            ' the first add still happens before the cap check returns.
            Dim anzahl_modulanzahlKomb As Integer = 0 'Abbrechen, wenn Anzahl überschritten
            Dim modulanzahlA, maxAnzahlA, minAnzahlA, modulanzahlB As Integer
            Dim x, xLim As Integer

            ' Cancel returns this list as it stands, so the caller can receive a partial result.
            Dim DataList_Ergebnis As New DataList

            'Prüfen, ob abgebrochen werden soll
            If p_AuslegungCancel.Cancel Then Return DataList_Ergebnis

            xLim = 1

#Region "Schleife WR-Typ A"

            For Each verschaltungTest In p_Verschaltungsliste

                If p_AuslegungCancel.Cancel Then Return DataList_Ergebnis

                ' Used as a divisor below, and also as the step size of module counts for
                ' configuration A.
                modulanzahlA = verschaltungTest.ArrAnschlussklemmen.getAnzahlModule(False) 'Anzahl Module / eingang
                If modulanzahlA = 0 Then Continue For ' Division durch 0 verhindern

                ' maxAnzahlA: maximale Anzahl der WR-Typ A
                maxAnzahlA = CInt(Math.Ceiling((p_Modulanzahl) / modulanzahlA)) ' es MUSS aufgerundet werden, da sonst nicht genug PVM energeugt werden kann.

                ' CInt rounds, so 5 * 0.85 = 4.25 gives 4. With 0.85, the range spans about the
                ' top 15% of counts.
                minAnzahlA = CInt(maxAnzahlA * 0.85)

                ' Guarantees at least two counts are tried whenever maxAnzahlA > 1. Example:
                ' maxAnzahlA = 2 gives CInt(1.7) = 2, which is lowered to 1.
                If maxAnzahlA > 1 Then minAnzahlA = Math.Min(minAnzahlA, maxAnzahlA - 1)
                ' Happens only when maxAnzahlA is 0, i.e. a module count of 0. The loop from 0
                ' down to 1 then runs no iterations.
                If minAnzahlA = 0 Then minAnzahlA = 1

                ' Computed once per configuration A with the shift factor. Each B candidate must
                ' lie within the allowed difference of this value.
                Dim Leistungsverhaeltnis_prozent_A As Double = verschaltungTest.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

                ' One copy of A is shared by every combination built for this configuration, while
                ' each B is copied per combination.
                Dim verschaltungTEMPA = verschaltungTest.copy
                Dim typ_A As String = verschaltungTest.Wechselrichter.Typ
                Dim hersteller_A As String = verschaltungTest.Wechselrichter.Hersteller

#Region "Schleife Anzahl der WRTypen A [Min:Max]"
                For anzahlA = maxAnzahlA To minAnzahlA Step -1
                    If p_AuslegungCancel.Cancel Then Return DataList_Ergebnis

                    ' Ermittelt die tatsächliche Anzahl Module, welcher von WR-Typ A angeschlossen werden
                    Dim sumGenutzteModuleA = anzahlA * modulanzahlA

                    ' Zero or negative when anzahlA inverters of A already cover all modules. In
                    ' that case no B candidate can satisfy the filters, so A is never used without
                    ' B. In the 50/12 example, anzahlA = 5 gives −10, and anzahlA = 4 gives 2.
                    Dim Modulaenzahl_B = p_Modulanzahl - sumGenutzteModuleA

                    ' Resets the lower bound of b before each set of passes.
                    xLim = 1
                    ' Pass 1 allows only the same inverter type, pass 2 the same maker, pass 3 any
                    ' inverter. Later passes leave out the candidates of earlier ones.
                    For x = 1 To 3
                        ' Ermittelt die Anzahl WR-Typ B
                        For b = p_MaxAnzVerschaltungB To xLim Step -1

                            If p_AuslegungCancel.Cancel Then Return DataList_Ergebnis

#Region "Schleife WR-TypenB"

                            ' Each pass filters the full list again. The filters require B's
                            ' module count to be positive, to divide the remainder, and to give
                            ' exactly p_Modulanzahl when multiplied by b.
                            Dim vListeB = p_Verschaltungsliste
                            Select Case x
                                Case 1
                                    ' gleicher WR-Typ
                                    vListeB = vListeB.Where(New Func(Of Verschaltung, Boolean)(Function(bal As Verschaltung) _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) <> 0 AndAlso _
                                                            Modulaenzahl_B Mod bal.ArrAnschlussklemmen.getAnzahlModule(False) = 0 AndAlso _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) <= Modulaenzahl_B AndAlso _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) * b + sumGenutzteModuleA = p_Modulanzahl AndAlso _
                                                            Math.Abs(Leistungsverhaeltnis_prozent_A - bal.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)) <= p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent AndAlso _
                                                            bal.Wechselrichter.Typ = typ_A _
                                                            )).ToList
                                Case 2
                                    ' gleicher Hersteller
                                    vListeB = vListeB.Where(New Func(Of Verschaltung, Boolean)(Function(bal As Verschaltung) _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) <> 0 AndAlso _
                                                            Modulaenzahl_B Mod bal.ArrAnschlussklemmen.getAnzahlModule(False) = 0 AndAlso _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) <= Modulaenzahl_B AndAlso _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) * b + sumGenutzteModuleA = p_Modulanzahl AndAlso _
                                                            Math.Abs(Leistungsverhaeltnis_prozent_A - bal.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)) <= p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent AndAlso _
                                                            bal.Wechselrichter.Hersteller = hersteller_A AndAlso _
                                                            bal.Wechselrichter.Typ <> typ_A _
                                                            )).ToList
                                Case 3
                                    ' beliebiger WR
                                    vListeB = vListeB.Where(New Func(Of Verschaltung, Boolean)(Function(bal As Verschaltung) _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) <> 0 AndAlso _
                                                            Modulaenzahl_B Mod bal.ArrAnschlussklemmen.getAnzahlModule(False) = 0 AndAlso _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) <= Modulaenzahl_B AndAlso _
                                                            bal.ArrAnschlussklemmen.getAnzahlModule(False) * b + sumGenutzteModuleA = p_Modulanzahl AndAlso _
                                                            Math.Abs(Leistungsverhaeltnis_prozent_A - bal.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)) <= p_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent AndAlso _
                                                            bal.Wechselrichter.Hersteller <> hersteller_A _
                                                            )).ToList
                            End Select

                            ' A count b with no fitting B in this pass moves on to the next
                            ' smaller b.
                            If vListeB Is Nothing OrElse vListeB.Count = 0 Then Continue For

#Region "Schleife Verschaltungsliste den WR-TypenB"

                            For Each verschaltungTestB In vListeB

                                If p_AuslegungCancel.Cancel Then Return DataList_Ergebnis

                                modulanzahlB = verschaltungTestB.ArrAnschlussklemmen.getAnzahlModule(False)
                                If modulanzahlB = 0 Then Continue For

                                ' After the filter this equals p_Modulanzahl, so the two checks
                                ' below do not skip any filtered candidate.
                                Dim modulanzahlGesamt = anzahlA * modulanzahlA + b * modulanzahlB

                                If modulanzahlGesamt < p_Modulanzahl Then Continue For

                                If modulanzahlGesamt > p_Modulanzahl Then
                                    Exit For
                                End If

                                ' neue Kombination
                                Dim verschaltungTestBClone = verschaltungTestB.copy

                                ' The combination pairs anzahlA inverters of type A with b inverters of
                                ' type B.
                                Dim kombinationAbis = New Kombination.Data
                                kombinationAbis.addVerschaltung(verschaltungTEMPA, anzahlA)
                                ' The same B configuration may reappear with another b or anzahlA,
                                ' because each pairing creates its own combination.
                                kombinationAbis.addVerschaltung(verschaltungTestBClone, b)

                                ' Die Kombination wird zur KombinationsList hinzugefügt, wenn es eine Lösung ist.
                                DataList_Ergebnis.addKombination(kombinationAbis, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, _
                                                                 p_MaximaleSchwelleAcSchieflastKVa, False, _
                                                                 p_AuslegungCancel)

                                ' Counted before acceptance is known, so rejected combinations
                                ' also use up the cap.
                                anzahl_modulanzahlKomb += 1

                                If anzahl_modulanzahlKomb >= p_AnzahlKombinationenProFunktion Then Return DataList_Ergebnis

                                ' Only the first fitting B is taken for each (A, anzahlA, pass,
                                ' b), which keeps the search bounded.
                                Exit For

                            Next 'vListeB
#End Region 'Schleife Verschaltungsliste den WR-TypenB

#End Region 'Schleife WR-TypenB
                        Next 'b-Liste

                    Next 'x :filteren vListeB

                Next 'anzahlA
#End Region ' Schleife Anzahl der WRTypen A

            Next 'verschaltungstest

#End Region ' Schleife WR-Typ A
            ' Reached when every configuration A has been tried without hitting the cap or a
            ' cancel.
            Return DataList_Ergebnis

        End Function

        ''' <summary>
        ''' Ergebnis der Berechnung
        ''' </summary>
        ''' <returns>Kombination</returns>
        ''' <remarks></remarks>
        Public Function Ergebnis() As DataList Implements IHochskallieren.Ergebnis
            ' Set to Nothing when a roof or a merge step found nothing.
            If m_Ergebnis Is Nothing Then Return Nothing

            ' Created only on the first match, so Nothing is returned when no combination passes
            ' the filter.
            Dim ergebnisFiltered As DataList = Nothing

            For Each k In m_Ergebnis.getKombinationen
                ' Keeps combinations that contain at most one of the given AuslegungsVariante,
                ' counted against the variant dictionary passed to the constructor.
                If k.GetAnzahlAuslegunsvariantenInKombination(m_AuslegungsVariantenDic, m_AllgemeineMethoden, AuslegungsVariante.KostalBA) <= 1 Then
                    If ergebnisFiltered Is Nothing Then ergebnisFiltered = New DataList
                    ergebnisFiltered.addKombination(k)
                End If
            Next

            Return ergebnisFiltered
        End Function

#End Region ' Methods


    End Class
End Namespace
