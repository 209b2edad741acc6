' Builds wiring combinations for several roofs, giving each roof its own wiring variant and then
' joining the per-roof results into combinations that span all roofs. Berechne folds the roofs in
' list order. For each roof, verschalteModulanzahlAufEinenWRTyp collects the candidates from that
' roof's variant list, which SkalierungsVerwaltung supplies. Each existing combination is then
' paired with the candidate of the next roof whose power ratio is closest to it within the allowed
' difference. The result is kept in m_Ergebnis, which is Nothing if some roof gives no result or
' no pair survives. Ergebnis reads it only after Berechne and drops combinations that mix more
' than one matching design variant.
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.Interface

Namespace MehrereDaecher


Public Class VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltungThread
    Implements IHochskallieren
    ''' <summary>
    ''' The list order sets the order in which the roofs are folded, and the first roof with results
    ''' becomes the base for all pairing.
    ''' </summary>
    Private ReadOnly m_ListeDachInfo As List(Of MehrereDaecher.UebergabeParameter.DachInfo)
    Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
    Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
    Private ReadOnly m_BeachteMaxAnzahlBeiHochskallieren As Boolean
    Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
    ''' <summary>
    ''' Polled inside the candidate loops so that a cancelled run returns the candidates gathered so
    ''' far.
    ''' </summary>
    Private ReadOnly m_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel

    ''' <summary>
    ''' Holds the wiring variants per roof, looked up by the roof's DachID as a string.
    ''' </summary>
    Private m_SkV As SkalierungsVerwaltung
    ''' <summary>
    ''' Starts as an empty DataList. It is replaced by the folded result or set to Nothing when a
    ''' roof or a pairing step yields nothing.
    ''' </summary>
    Private m_Ergebnis As Kombination.DataList = Nothing

    ''' <summary>
    ''' Passed on unchanged to the variant count check in Ergebnis.
    ''' </summary>
    Private m_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante)

    Private m_AllgemeineMethoden As AllgemeineMethoden


    ''' <summary>
    ''' Auslegung für mehrere Dächer, jedoch wird einer Verschalungung für die Al
    ''' </summary>
    Public Sub New(p_ListeDachInfo As List(Of MehrereDaecher.UebergabeParameter.DachInfo),
                   p_MaximaleSchwelleACSchieflast_kVA As Double,
                   p_Verschaltungsliste As List(Of Verschaltung),
                   p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                   p_BeachteMaxAnzahlBeiHochskallieren As Boolean,
                   p_AnzahlKombinationenProFunktion As Integer, p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel, p_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante))
        m_ListeDachInfo = p_ListeDachInfo

        m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
        m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
        m_BeachteMaxAnzahlBeiHochskallieren = p_BeachteMaxAnzahlBeiHochskallieren

        m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
        m_AuslegungCancel = p_AuslegungCancel

        ' Built from the full wiring list handed in, and each roof draws its own subset from it.
        m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)

        m_Ergebnis = New Kombination.DataList

        m_AllgemeineMethoden = New AllgemeineMethoden

        m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
    End Sub

    ''' <summary>
    ''' Runs the fold into m_Ergebnis, which Ergebnis reads afterwards.
    ''' </summary>
    Public Sub Berechne() Implements IHochskallieren.Berechne
        Dim startDatum = DateTime.Now

        VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung()

        Dim endDatum = DateTime.Now
        Dim diff = endDatum - startDatum
        Dim count = 0

        If m_Ergebnis IsNot Nothing AndAlso m_Ergebnis.getKombinationen IsNot Nothing Then
            count = m_Ergebnis.getKombinationen.Count
        End If
    End Sub

    Private Sub VerschalteMehereDaecherJeweilsEinzelnAufEineVerschaltung()
        If m_SkV Is Nothing Then
            Exit Sub
        End If

        ' Pre-check: if any roof has no variant list, the method exits before folding and
        ' m_Ergebnis stays the empty DataList from the constructor rather than Nothing.
        For i As Integer = 0 To m_ListeDachInfo.Count - 1
            If m_SkV.getVerschaltungsliste(m_ListeDachInfo(i).DachID.ToString()) Is Nothing Then
                Exit Sub
            End If
        Next

        Dim ergebnisDataListRoot As Kombination.DataList = Nothing

        For i As Integer = 0 To m_ListeDachInfo.Count - 1
            ' Passes True, so AC-side phase imbalance is ignored when candidates are added for a
            ' single roof.
            Dim ergebnisDataListFürEineVerschaltung = verschalteModulanzahlAufEinenWRTyp(m_ListeDachInfo(i).AnzahlModule, True, m_MaximaleSchwelleAcSchieflast_KVa, m_SkV.getVerschaltungsliste(m_ListeDachInfo(i).DachID.ToString()), m_BeachteMaxAnzahlBeiHochskallieren, m_AnzahlKombinationenProFunktion, m_AuslegungCancel)

            If ergebnisDataListFürEineVerschaltung IsNot Nothing AndAlso
               ergebnisDataListFürEineVerschaltung.getKombinationen IsNot Nothing AndAlso
               ergebnisDataListFürEineVerschaltung.getKombinationen.Count > 0 Then
                ' The first roof's candidates are taken unchanged as the base, and later roofs are
                ' merged into this base one at a time.
                If ergebnisDataListRoot Is Nothing Then
                    ergebnisDataListRoot = ergebnisDataListFürEineVerschaltung
                    m_Ergebnis = ergebnisDataListRoot
                Else
                    Dim ergebnisDataListRootNeu As Kombination.DataList = New Kombination.DataList

                    ' Each base combination receives at most one partner from the current roof.
                    ' Base combinations that find no partner are dropped, so the list can shrink
                    ' with every roof.
                    For Each ergebnisKombinationRoot In ergebnisDataListRoot.getKombinationen
                        Dim kombiErgebnisNew As Kombination.Data = Nothing

                        For Each ergebnisKombination In ergebnisDataListFürEineVerschaltung.getKombinationen
                            ' A candidate that Kombination.Data.Equals treats as the same as the
                            ' base combination is not paired with it.
                            If Kombination.Data.Equals(ergebnisKombinationRoot, ergebnisKombination) Then
                                Continue For
                            End If

                            ' Example: base ratio 95 % and candidate 102 % give a diff of 7. With
                            ' a maximum of 5 the candidate is skipped, while with 10 it stays
                            ' eligible.
                            Dim diff As Double = Math.Abs(ergebnisKombinationRoot.getLeistungsverhaeltnis_prozent(True, True, 1.0) - ergebnisKombination.getLeistungsverhaeltnis_prozent(True, True, 1.0))

                            If diff > m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent Then
                                Continue For
                            End If

                            ' The first eligible candidate is taken, and a later one replaces it
                            ' when its ratio lies closer to the base combination's ratio.
                            If kombiErgebnisNew Is Nothing Then
                                kombiErgebnisNew = ergebnisKombination
                            ElseIf diff < Math.Abs(ergebnisKombinationRoot.getLeistungsverhaeltnis_prozent(True, True, 1.0) - kombiErgebnisNew.getLeistungsverhaeltnis_prozent(True, True, 1.0)) Then
                                diff = Math.Abs(ergebnisKombinationRoot.getLeistungsverhaeltnis_prozent(True, True, 1.0) - kombiErgebnisNew.getLeistungsverhaeltnis_prozent(True, True, 1.0))
                                kombiErgebnisNew = ergebnisKombination
                            End If
                        Next

                        If kombiErgebnisNew IsNot Nothing Then
                            ' The merged combination holds the base wirings and the partner's
                            ' wirings, each with its own repeat count, so after n roofs it carries
                            ' wirings from all n roofs.
                            Dim neueVerschaltung = New Kombination.Data
                            neueVerschaltung.addVerschaltungRange(ergebnisKombinationRoot.getVerschaltungen(False), ergebnisKombinationRoot.m_listVerschaltungenWieOft)
                            neueVerschaltung.addVerschaltungRange(kombiErgebnisNew.getVerschaltungen(False), kombiErgebnisNew.m_listVerschaltungenWieOft)
                            ergebnisDataListRootNeu.addKombination(neueVerschaltung)
                        End If
                    Next
                    ' If no base combination found a partner, the whole result is discarded and no
                    ' further roofs are processed.
                    If ergebnisDataListRootNeu Is Nothing OrElse
                       ergebnisDataListRootNeu.getKombinationen Is Nothing OrElse
                       ergebnisDataListRootNeu.getKombinationen.Count <= 0 Then
                        m_Ergebnis = Nothing
                        Exit Sub
                    End If
                    ergebnisDataListRoot = ergebnisDataListRootNeu
                    m_Ergebnis = ergebnisDataListRoot
                End If
            Else
                ' A roof with no candidates makes a combined result impossible, so the result
                ' becomes Nothing.
                m_Ergebnis = Nothing
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' liefert Kombinationen die das aufzuteilende Modul (p_Modulanzahl) verschaltbar haben 
    ''' </summary>
    Private Function verschalteModulanzahlAufEinenWRTyp(p_Modulanzahl As Integer,
                                                        p_PhasenSchieflastACseitigignorieren As Boolean,
                                                        p_MaximaleSchwelleAcSchieflastKVa As Double,
                                                        p_Verschaltungsliste As List(Of Verschaltung),
                                                        p_BeachteMaxAnzahlBeiHochskallieren As Boolean,
                                                        p_AnzahlKombinationenProFunktion As Integer,
                                                        p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel
                                                       ) As Kombination.DataList


        ' Counts the combinations handed to addKombination across both passes. Reaching
        ' p_AnzahlKombinationenProFunktion returns at once.
        Dim counter As Integer = 0

        Dim ergebnisDataList As New Kombination.DataList


        Dim liste As List(Of Verschaltung) = p_Verschaltungsliste
        ' First pass, step one: keep only the variants whose getAnzahlModule(True) equals the
        ' roof's module count.
        If liste IsNot Nothing Then

            'alle Möglichkeiten bei denen die Anzahl der String */48 ganzzahlig aufgeht 
            liste = (From bal In liste
                     Where bal.ArrAnschlussklemmen.getAnzahlModule(True) = p_Modulanzahl).ToList
        End If

        'Solange p_AnzahlKombinationenProFunktion noch nicht erreicht wurde
        If (liste IsNot Nothing AndAlso liste.Count > 0) Then

            ' First pass: variants that take the whole module count in a single block.
            For Each verschaltungEintrag In liste

                ' On cancel, returns the partial list instead of throwing.
                If p_AuslegungCancel.Cancel() Then
                    Return ergebnisDataList
                End If

                ' The copy is what goes into the combination, so the entry in the shared list is
                ' not placed into the result.
                Dim kopieVerschaltung As Verschaltung = verschaltungEintrag.copy

                'es gibt zwei Formen der Verschaltungen
                '1. aus mehreren Modulen können Strings gebildet werden und jeder Strings wird mit X */48 abgeschlossen
                '2. aus einem String können mehrere Strings gebildet werden 
                'hier 1. ...aus mehreren Modulen  einen String gebildet, der mit */48 abgeschlossen ist
                If verschaltungEintrag.ArrAnschlussklemmen.getAnzahlModule(False) = p_Modulanzahl Then
                    ' Added once with a repeat count of 1, because this variant already covers all
                    ' p_Modulanzahl modules.
                    Dim kd As Kombination.Data = New Kombination.Data
                    kd.addVerschaltung(kopieVerschaltung, 1)
                    ergebnisDataList.addKombination(kd, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleAcSchieflastKVa, False, p_AuslegungCancel)

                    counter += 1
                    If counter >= p_AnzahlKombinationenProFunktion Then
                        Return ergebnisDataList
                    End If
                End If
            Next


        End If

        'Wir wollen immer mögl. mehrere Möglichkeiten bereitstellen
        If (counter <= 5 OrElse p_BeachteMaxAnzahlBeiHochskallieren = False) Then
            ' Second pass: runs when the first pass gave at most five combinations, or always when
            ' the maximum is not to be kept to.
            liste = New List(Of Verschaltung)

            If liste IsNot Nothing Then
                ' Keeps the variants whose getAnzahlModule(False) divides the module count without
                ' a remainder. The check for > 0 keeps Mod from running with zero.
                liste = (From bal In p_Verschaltungsliste
                         Where bal.ArrAnschlussklemmen.getAnzahlModule(False) > 0 AndAlso p_Modulanzahl Mod bal.ArrAnschlussklemmen.getAnzahlModule(False) = 0).ToList
            End If

            ' With no divisible variant there is nothing to repeat, so the first-pass results are
            ' returned.
            If liste Is Nothing OrElse liste.Count = 0 Then
                Return ergebnisDataList
            End If
            For Each verschaltungEintrag In liste
                Dim modulanzahlVerschaltung As Integer
                Dim kopieVerschaltung As Verschaltung = verschaltungEintrag.copy
                If p_AuslegungCancel.Cancel() Then
                    Return ergebnisDataList
                End If
                'es gibt zwei Formen der Verschaltungen
                '1. aus mehreren Modulen können Stringsbulided und jeder Strings ist mit Xund=48 abgeschlossen
                '2. aus einem String können mehere Strings gebildet Werden. Hier wird der String als mit Modulanzahl 1 versehen dargestellt. 


                '2. ... es kann mehr als ein (1) Modul in einem String verschaltet werden: 
                'Anzahl Termien(Polpäärche) prüfen ob es ohne Rest ganzzahlig aufgeht möglich ist
                ' noch nicht der erste if aufruf, da p_Modulanzahl < pAnzahlModule wäre u.U. interessant 4 in 2 klemmen (beide chanelFrei)? 
                ' hier ist es eine Kombination (aus einem String) auch für mehr als p_Modulanzahl Module möglich
                modulanzahlVerschaltung = verschaltungEintrag.ArrAnschlussklemmen.getAnzahlModule(False)

                'hier 2. Prüfung auf Kombinationen bei denen mehre Module in einem String verschaltet werden

                If modulanzahlVerschaltung > 0 AndAlso p_Modulanzahl Mod modulanzahlVerschaltung = 0 AndAlso
                   Not (modulanzahlVerschaltung = p_Modulanzahl AndAlso verschaltungEintrag.ArrAnschlussklemmen.getAnzahlModule(True) = p_Modulanzahl) Then
                    ' Example: 24 modules and a variant with 8 give 3 repeats. The Not clause
                    ' skips a variant whose two counts both equal p_Modulanzahl, since the first
                    ' pass already added it.
                    Dim anzahlStringsProMpp = p_Modulanzahl \ modulanzahlVerschaltung
                    Dim kombidata As Kombination.Data = New Kombination.Data
                    kombidata.addVerschaltung(kopieVerschaltung, anzahlStringsProMpp)
                    ergebnisDataList.addKombination(kombidata, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleAcSchieflastKVa, False, p_AuslegungCancel)

                    counter += 1
                    ' The same cap as in the first pass, counted on the shared counter.
                    If counter >= p_AnzahlKombinationenProFunktion Then
                        Return ergebnisDataList
                    End If
                End If
            Next
        End If

        ' Can be empty, and the caller treats an empty list as no result for this roof.
        Return ergebnisDataList
    End Function

    ''' <summary>
    ''' Keeps only the combinations where the count of the given AuslegungsVariante is at most 1.
    ''' Returns Nothing when m_Ergebnis is Nothing or when no combination passes, because the list
    ''' is created only for the first kept entry.
    ''' </summary>
    Public Function Ergebnis() As Kombination.DataList Implements IHochskallieren.Ergebnis
        If Me.m_Ergebnis Is Nothing Then

            Return Nothing
        End If

        Dim ergebnisKombination As Kombination.DataList = Nothing

        For Each kombi In m_Ergebnis.getKombinationen
            If kombi.GetAnzahlAuslegunsvariantenInKombination(m_AuslegungsVariantenDic, m_AllgemeineMethoden, AuslegungsVariante.KostalBA) > 1 Then
                Continue For
            End If
            If ergebnisKombination Is Nothing Then
                ergebnisKombination = New Kombination.DataList
            End If

            ergebnisKombination.addKombination(kombi)
        Next

        Return ergebnisKombination
    End Function

End Class


End Namespace
