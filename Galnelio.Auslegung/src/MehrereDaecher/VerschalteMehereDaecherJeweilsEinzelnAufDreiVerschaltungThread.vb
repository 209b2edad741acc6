' Builds inverter layouts for several roofs at once by first working out, for each roof on its
' own, combinations that split its module count over three connection variants, then merging them
' roof by roof. VerschalteModulanzahlAufDreiWRTypen picks a main variant through
' getBesteVerschaltungAusFlacherTabelle and hands the leftover modules to
' istModulanzahlVerschaltbarAufZweiVerschaltungen. Berechne must run before Ergebnis, because both
' work through the shared m_Ergebnis field. The merge keeps, for each combination gathered so far,
' only the closest-matching partner from the next roof. Cancellation is polled throughout, and a
' cancelled run returns whatever was collected up to that point.
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Berechnung
Imports Galnelio.Helper
Imports Galnelio.Auslegung.Enum

Namespace MehrereDaecher
    ''' <summary>
    ''' Implements IHochskallieren, so callers run Berechne and then read the filtered combinations
    ''' from Ergebnis.
    ''' </summary>
    Public Class VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltungThread
        Implements IHochskallieren


        ''' <summary>
        ''' Roofs are processed in list order, and each roof's module count is split independently
        ''' of the others.
        ''' </summary>
        Private ReadOnly m_ListeDachInfo As System.Collections.Generic.List(Of DachInfo)
        ''' <summary>
        ''' Passed on to DataList.addKombination for each per-roof combination.
        ''' </summary>
        Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
        ''' <summary>
        ''' Holds the connection variants per roof; they are looked up with DachID.ToString as the
        ''' key.
        ''' </summary>
        Private m_SkV As SkalierungsVerwaltung
        ''' <summary>
        ''' Starts as an empty DataList and is set to Nothing as soon as any roof yields no usable
        ''' combination.
        ''' </summary>
        Private m_Ergebnis As DataList
        Private ReadOnly m_MaxAnzahlWechselrichterDesZweitenTypes As Integer
        ''' <summary>
        ''' Upper limit on the absolute gap between the power ratios of two combinations that the
        ''' merge may pair.
        ''' </summary>
        Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
        ''' <summary>
        ''' Gives the number of extra rounds per roof; the round loop runs this value plus one
        ''' times.
        ''' </summary>
        Private ReadOnly m_WieVieleLeistungsverhaeltinsseSchlechter As Integer

        Private ReadOnly m_VerschiebungsFaktor As Double
        ''' <summary>
        ''' Cap on the number of combinations that VerschalteModulanzahlAufDreiWRTypen produces for
        ''' one roof before it returns.
        ''' </summary>
        Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
        Private ReadOnly m_AuslegungCancel As AuslegungCancel


        Private m_AuslegungsVariantenDic As System.Collections.Generic.Dictionary(Of String, Galnelio.Auslegung.Enum.AuslegungsVariante)
        Private m_AllgemeineMethoden As AllgemeineMethoden


        ''' <summary>
        ''' Only stores the settings. All of the computation waits until Berechne is called.
        ''' </summary>
        Public Sub New(ByVal p_ListeDachInfo As System.Collections.Generic.List(Of DachInfo), ByVal p_MaximaleSchwelleACSchieflast_kVA As Double, ByVal p_Verschaltungsliste As System.Collections.Generic.List(Of Verschaltung), ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer, ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer, ByVal p_VerschiebungsFaktor As Double, ByVal p_AnzahlKombinationenProFunktion As Integer, ByVal p_AuslegungCancel As AuslegungCancel, ByVal p_AuslegungsVariantenDic As System.Collections.Generic.Dictionary(Of String, Galnelio.Auslegung.Enum.AuslegungsVariante))
            m_ListeDachInfo = p_ListeDachInfo
            m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
            m_MaxAnzahlWechselrichterDesZweitenTypes = p_MaxAnzahlWechselrichterDesZweitenTypes
            m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
            m_WieVieleLeistungsverhaeltinsseSchlechter = p_wieVieleLeistungsverhaeltinsseSchlechter
            m_VerschiebungsFaktor = p_VerschiebungsFaktor
            m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
            m_AuslegungCancel = p_AuslegungCancel
            m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)
            m_Ergebnis = New DataList
            m_AllgemeineMethoden = New AllgemeineMethoden
            m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
        End Sub

        ''' <summary>
        ''' The start and end times and the combination count are computed here, but none of them
        ''' affects m_Ergebnis.
        ''' </summary>
        Public Sub Berechne() Implements IHochskallieren.Berechne
            Dim startZeit As DateTime = DateTime.Now
            VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung()
            Dim endZeit As DateTime = DateTime.Now
            Dim dauer As TimeSpan = endZeit - startZeit
            Dim anzahlKombinationen As Integer = 0
            If m_Ergebnis IsNot Nothing Then
                If m_Ergebnis.getKombinationen IsNot Nothing Then
                    anzahlKombinationen = m_Ergebnis.getKombinationen.Count
                End If
            End If
        End Sub

        Private Sub VerschalteMehereDaecherJeweilsEinzelnAufDreiVerschaltung()
            ' Returning early here leaves m_Ergebnis as the empty list created in the constructor.
            If m_SkV Is Nothing Then Exit Sub

            ' Every roof must have a connection list before any work begins; otherwise m_Ergebnis
            ' stays untouched.
            For i As Integer = 0 To m_ListeDachInfo.Count - 1 Step 1
                If m_SkV.getVerschaltungsliste(m_ListeDachInfo(i).DachID.ToString) Is Nothing Then Exit Sub
            Next

            Dim res As DataList = Nothing
            Dim deltaMin As Double
            Dim liste_gefunden As DataList
            For i As Integer = 0 To m_ListeDachInfo.Count - 1 Step 1
                ' Argument True means AC-side phase imbalance is ignored when the combinations are
                ' added.
                liste_gefunden = VerschalteModulanzahlAufDreiWRTypen(m_ListeDachInfo(i).AnzahlModule, True, m_MaximaleSchwelleAcSchieflast_KVa, m_SkV.getVerschaltungsliste(m_ListeDachInfo(i).DachID.ToString), m_WieVieleLeistungsverhaeltinsseSchlechter, m_MaxAnzahlWechselrichterDesZweitenTypes, m_VerschiebungsFaktor, m_AnzahlKombinationenProFunktion, m_AuslegungCancel)
                ' A single roof with no combinations makes the whole multi-roof result Nothing.
                If liste_gefunden Is Nothing OrElse liste_gefunden.getKombinationen Is Nothing OrElse liste_gefunden.getKombinationen.Count <= 0 Then
                    m_Ergebnis = Nothing
                    Exit Sub
                End If

                ' The first roof's list becomes the starting set unchanged; every later roof is
                ' merged into it.
                If res Is Nothing Then
                    res = liste_gefunden
                    m_Ergebnis = res
                    Continue For
                End If

                ' A combination from res that finds no partner is dropped, so each roof can leave
                ' the merged list smaller but never larger.
                Dim neueListe As New DataList
                For Each kombinationBisher As Kombination.Data In res.getKombinationen
                    Dim partnerKombination As Kombination.Data = Nothing

                    ' Searches the current roof's list for the candidate whose two-flag power
                    ' ratio lies closest to that of kombinationBisher.
                    For Each kandidat As Kombination.Data In liste_gefunden.getKombinationen
                        ' Gleiche Kombination kann nicht übernommen werden!
                        If Kombination.Data.Equals(kombinationBisher, kandidat) Then Continue For

                        ' zusammensuchen, wo das Leistungsverhältnis am wenigsten weit weg ist von dem Leistungsverhältnis des Minimums
                        deltaMin = System.Math.Abs(kombinationBisher.getLeistungsverhaeltnis_prozent(True, True) - kandidat.getLeistungsverhaeltnis_prozent(True, True))
                        ' Example: with a limit of 5, ratios of 98 and 101 (gap 3) qualify, while
                        ' 98 and 104 (gap 6) do not.
                        If deltaMin <= m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent Then
                            If partnerKombination Is Nothing Then
                                partnerKombination = kandidat
                            Else
                                ' The candidate replaces the stored partner only when its gap is
                                ' strictly smaller, so on a tie the earlier candidate stays.
                                If deltaMin < System.Math.Abs(kombinationBisher.getLeistungsverhaeltnis_prozent(True, True) - partnerKombination.getLeistungsverhaeltnis_prozent(True, True)) Then
                                    deltaMin = System.Math.Abs(kombinationBisher.getLeistungsverhaeltnis_prozent(True, True) - partnerKombination.getLeistungsverhaeltnis_prozent(True, True))
                                    partnerKombination = kandidat
                                End If
                            End If
                        End If
                    Next
                    If Not partnerKombination Is Nothing Then
                        ' The merged combination holds the connections of both parts along with
                        ' their repeat counts.
                        Dim vereinigteKombination As New Kombination.Data()
                        vereinigteKombination.addVerschaltungRange(kombinationBisher.getVerschaltungen, kombinationBisher.m_listVerschaltungenWieOft)
                        vereinigteKombination.addVerschaltungRange(partnerKombination.getVerschaltungen, partnerKombination.m_listVerschaltungenWieOft)
                        neueListe.addKombination(vereinigteKombination)
                    End If
                Next

                ' If no pairing succeeded for this roof, the overall result becomes Nothing.
                If neueListe Is Nothing OrElse neueListe.getKombinationen Is Nothing OrElse neueListe.getKombinationen.Count <= 0 Then
                    m_Ergebnis = Nothing
                    Exit Sub
                End If
                res = neueListe
                m_Ergebnis = res
            Next
        End Sub

        ''' <summary>
        ''' Produces combinations of the form A times n, plus B times j, plus C once, where B and C
        ''' are the first and second outputs of istModulanzahlVerschaltbarAufZweiVerschaltungen.
        ''' </summary>
        Private Function VerschalteModulanzahlAufDreiWRTypen(ByVal p_Modulanzahl As Integer, ByVal p_PhasenSchieflastACseitigignorieren As Boolean, ByVal p_MaximaleSchwelleAcSchieflastKVa As Double, ByVal p_Verschaltungsliste As System.Collections.Generic.List(Of Verschaltung), ByVal p_WieVieleLeistungsverhaeltinsseSchlechter As Integer, ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer, ByVal p_VerschiebungsFaktor As Double, ByVal p_AnzahlKombinationenProFunktion As Integer, ByVal p_AuslegungCancel As AuslegungCancel) As DataList
            Dim kombination As DataList = New DataList
            Dim vFoundB As Verschaltung
            Dim AnzahlWirklichFehlenderModule As Integer
            Dim vVerschaltungenHergenommen As Integer = 0
            Dim vAnzahlKombinationen As Integer = 0

            ' A cancelled run returns the list in its current state, which may be empty or partly
            ' filled.
            If p_AuslegungCancel.Cancel() Then Return kombination

            Dim ArrIgnoreKeys As List(Of String) = Nothing
            ' Each round tries another main variant A, because variants chosen in earlier rounds
            ' are passed as ignore keys.
            For i As Integer = 0 To p_WieVieleLeistungsverhaeltinsseSchlechter
                If p_AuslegungCancel.Cancel() Then Return kombination
                Dim vFoundA = New Verschaltung
                vFoundB = New Verschaltung
                Dim vFoundC = New Verschaltung
                ' Returns Nothing when no variant fits within p_Modulanzahl, and the round is then
                ' skipped.
                vFoundA = getBesteVerschaltungAusFlacherTabelle(p_Modulanzahl, p_Verschaltungsliste, p_VerschiebungsFaktor, p_AuslegungCancel, ArrIgnoreKeys)
                If vFoundA Is Nothing Then Continue For

                ' The code works on vFoundA.copy instead of the entry stored in the list.
                vFoundA = vFoundA.copy

                Dim anzahlModuleB As Integer = vFoundA.ArrAnschlussklemmen.getAnzahlModule
                ' The zero check keeps a variant without modules out of the division on the next
                ' line.
                If anzahlModuleB = 0 Then Continue For
                Dim upperBound As Integer = CInt(Math.Floor(p_Modulanzahl / vFoundA.ArrAnschlussklemmen.getAnzahlModule))

                ' Goes from the highest possible count of A downward. Example: 50 modules with 12
                ' per A gives counts 4, 3, 2, 1, leaving remainders 2, 14, 26, 38; count 0 is
                ' skipped.
                For ii As Integer = 0 To upperBound
                    AnzahlWirklichFehlenderModule = CInt(Math.Floor(p_Modulanzahl / anzahlModuleB) - ii)
                    If AnzahlWirklichFehlenderModule <= 0 Then Continue For
                    Dim REstModulanzahl As Integer = p_Modulanzahl - (AnzahlWirklichFehlenderModule * anzahlModuleB)
                    ' A remainder of 0, such as 48 modules with 12 per A, is skipped, so A never
                    ' covers every module on its own.
                    If REstModulanzahl <= 0 Then Continue For

                    vVerschaltungenHergenommen = 0

                    ' Restricts B and C by A's inverter type first and then by its manufacturer,
                    ' as the search stages of the called function do.
                    If istModulanzahlVerschaltbarAufZweiVerschaltungen(REstModulanzahl, p_Verschaltungsliste, vVerschaltungenHergenommen, vFoundB, vFoundC, p_MaxAnzahlWechselrichterDesZweitenTypes, p_VerschiebungsFaktor, p_AuslegungCancel, vFoundA.Wechselrichter.Typ, vFoundA.Wechselrichter.Hersteller) Then
                        Dim dat As Kombination.Data = New Kombination.Data
                        dat.addVerschaltung(vFoundA, AnzahlWirklichFehlenderModule)

                        If p_AuslegungCancel.Cancel() Then Return kombination

                        ' vVerschaltungenHergenommen holds the repeat count j that the search
                        ' found for B.
                        dat.addVerschaltung(vFoundB, vVerschaltungenHergenommen)
                        dat.addVerschaltung(vFoundC, 1)
                        kombination.addKombination(dat, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleAcSchieflastKVa, False, p_AuslegungCancel)
                        vAnzahlKombinationen += 1
                        ' The counter rises with every addKombination call, so the cap counts
                        ' attempts, not entries actually kept.
                        If vAnzahlKombinationen >= p_AnzahlKombinationenProFunktion Then Return kombination

                    End If
                Next

                ' Records A's key so that the next round's getBesteVerschaltungAusFlacherTabelle
                ' call can compare it against candidate ToString values.
                If Not vFoundA Is Nothing Then
                    If ArrIgnoreKeys Is Nothing Then
                        ArrIgnoreKeys = New List(Of String)
                        ArrIgnoreKeys.Add(vFoundA.ToString(True, p_VerschiebungsFaktor))
                    Else
                        ArrIgnoreKeys.Add(vFoundA.ToString(True, p_VerschiebungsFaktor))
                    End If
                End If

            Next
            Return kombination
        End Function

        ''' <summary>
        ''' Returns the variant with the highest power ratio, computed with flags True and False and
        ''' the shift factor, among those that do not exceed p_Modulanzahl and are not ignored. It
        ''' returns Nothing when the list is empty or cancellation is seen.
        ''' </summary>
        Private Function getBesteVerschaltungAusFlacherTabelle(ByVal p_Modulanzahl As Integer, ByVal p_Verschaltungsliste As System.Collections.Generic.List(Of Verschaltung), p_VerschiebungsFaktor As Double, ByVal p_AuslegungCancel As AuslegungCancel, ByVal p_ArrIgnoreKeys As List(Of String)) As Verschaltung
            Dim Found As Verschaltung = Nothing

            Dim KandidatenListe As New List(Of Verschaltung)
            If p_Verschaltungsliste IsNot Nothing Then
                ' With a null list, KandidatenListe stays empty and the function returns Nothing.
                KandidatenListe = (From bal In p_Verschaltungsliste Where bal.ArrAnschlussklemmen.getAnzahlModule <= p_Modulanzahl).ToList
            End If
            If KandidatenListe Is Nothing OrElse KandidatenListe.Count = 0 Then Return Found

            For Each bal As Verschaltung In KandidatenListe
                If p_AuslegungCancel.Cancel Then Return Nothing
                If bal.ArrAnschlussklemmen.getAnzahlModule <= p_Modulanzahl Then
                    If p_ArrIgnoreKeys Is Nothing Then
                        If Found Is Nothing Then
                            Found = bal
                        Else
                            ' The comparison is strict, so on equal ratios the earlier variant in
                            ' list order is kept.
                            If Found.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) < bal.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) Then
                                Found = bal
                            End If
                        End If
                    Else
                        ' Candidates are matched against the ignore list with the argument-less
                        ' ToString.
                        If Not p_ArrIgnoreKeys.Contains(bal.ToString) Then
                            If Found Is Nothing Then
                                Found = bal
                            Else
                                If Found.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) < bal.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) Then
                                    Found = bal
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            Return Found
        End Function

        ''' <summary>
        ''' stellt fest, ob die Modulanzahl auf zwei Verschaltungen aufteilbar ist
        ''' </summary>
        Private Function istModulanzahlVerschaltbarAufZweiVerschaltungen(ByVal p_Modulanzahl As Integer, ByVal p_Verschaltungsliste As System.Collections.Generic.List(Of Verschaltung), ByRef p_AnzahlVerschaltungAWennAufNurEinenWRTyp As Integer, ByRef p_VerschaltungA As Verschaltung, ByRef p_VerschaltungB As Verschaltung, ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer, ByVal p_VerschiebungsFaktor As Double, ByVal p_AuslegungCancel As AuslegungCancel, ByVal p_WechselrichterTyp As String, ByVal p_WechselrichterHersteller As String) As Boolean
            ' found reports only whether some split exists; the ByRef outputs keep their incoming
            ' values when it stays False.
            Dim found As Boolean = False


            If p_AuslegungCancel.Cancel() Then Return False

            ' Stage 1 keeps A's inverter type, stage 2 keeps its manufacturer, and stage 3 accepts
            ' every variant. A later stage runs only when the earlier ones found nothing.
            For suchStufe As Integer = 1 To 3 Step 1
                Dim kandidaten As System.Collections.Generic.List(Of Verschaltung) = Nothing
                ' Auf Typ filtern!
                Select Case suchStufe
                    Case 1
                        kandidaten = (From bal In p_Verschaltungsliste Where bal.Wechselrichter.Typ = p_WechselrichterTyp).ToList
                    Case 2
                        kandidaten = (From bal In p_Verschaltungsliste Where bal.Wechselrichter.Hersteller = p_WechselrichterHersteller).ToList
                    Case 3
                        kandidaten = p_Verschaltungsliste
                End Select
                ' Jetzt alle Werte durchlaufen
                Dim hoechstesMischLeistungsverhaeltnis_prozent As Double = Double.MinValue
                ' Every ordered pair is tried, including a variant paired with itself.
                For Each ver_A As Verschaltung In kandidaten
                    Dim _Modulanzahl As Integer = ver_A.ArrAnschlussklemmen.getAnzahlModule
                    Dim _PVLeistungW As Double = ver_A.getGesamtPVLeistung_W
                    Dim _leistungsverhaeltnis_prozent As Double = ver_A.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor)

                    If p_AuslegungCancel.Cancel() Then Return False

                    For Each ver_B As Verschaltung In kandidaten
                        If p_AuslegungCancel.Cancel() Then Return False
                        ' A value of 0 or below for p_MaxAnzahlWechselrichterDesZweitenTypes means
                        ' this loop never runs, so nothing can be found.
                        For j As Integer = 1 To p_MaxAnzahlWechselrichterDesZweitenTypes Step 1
                            ' So ermitteln, ob dann die Anzahl modulen stimmt
                            If j * _Modulanzahl + ver_B.ArrAnschlussklemmen.getAnzahlModule = p_Modulanzahl Then

                                ' Set as soon as the module count matches, before the ratio check;
                                ' the MinValue start makes the first match always get stored.
                                found = True
                                '  Test, ob Mischungsverhältnis sinnvoll ist
                                Dim _PVLeistungW_B As Double = ver_B.getGesamtPVLeistung_W
                                ' Power-weighted average of the two ratios. Example: j=2, 100% at
                                ' 3000 W and 90% at 1200 W gives (600000+108000)/7200 ≈ 98.3%.
                                Dim _leistungsverhaeltnis_prozent_einmischung As Double = (j * _leistungsverhaeltnis_prozent * _PVLeistungW + ver_B.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor) * _PVLeistungW_B) / (j * _PVLeistungW + _PVLeistungW_B)
                                If hoechstesMischLeistungsverhaeltnis_prozent < _leistungsverhaeltnis_prozent_einmischung Then ' nur diese nehmen, da dort den größten Schritt macht!

                                    'Gefunden, also merken, dann schließlich auswählen, nachdem alle alternativen durchgespielt wurden
                                    p_AnzahlVerschaltungAWennAufNurEinenWRTyp = j
                                    p_VerschaltungA = ver_A.copy
                                    p_VerschaltungB = ver_B.copy
                                    hoechstesMischLeistungsverhaeltnis_prozent = _leistungsverhaeltnis_prozent_einmischung

                                End If

                            End If
                        Next
                    Next
                Next
                ' Returns after the first stage that has any match, so a better mix in a wider
                ' stage is never considered.
                If found Then

                    Return found
                End If
            Next

            Return found
        End Function

        ''' <summary>
        ''' Liefert das Ergebnis der Berechnung
        ''' </summary>
        Public Function Ergebnis() As DataList Implements IHochskallieren.Ergebnis
            ' Nothing here means that Berechne ran into a roof without combinations.
            If m_Ergebnis Is Nothing Then Return Nothing

            Dim res As DataList = Nothing
            For Each kombi As Kombination.Data In m_Ergebnis.getKombinationen
                ' Leaves out combinations for which GetAnzahlAuslegunsvariantenInKombination
                ' returns more than 1 for the AuslegungsVariante value passed in, judged against
                ' m_AuslegungsVariantenDic.
                If kombi.GetAnzahlAuslegunsvariantenInKombination(m_AuslegungsVariantenDic, m_AllgemeineMethoden, AuslegungsVariante.KostalBA) > 1 Then Continue For
                If res Is Nothing Then
                    res = New DataList
                End If
                res.addKombination(kombi)
            Next
            ' Returns Nothing rather than an empty list when every combination was filtered out.
            Return res
        End Function
    End Class
End Namespace
