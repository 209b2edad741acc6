Option Explicit On
Option Strict On

Imports Galnelio.Berechnung
Imports Galnelio.Typ
Imports Galnelio.Auslegung.[Module].Suche.Subfunktionen
Imports Galnelio.Helper.ArrayIndexExtension

Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace MehrereDaecher
    Partial Public Module ModHochskallieren


        ''' <summary>
        ''' Gibt die Anzahl der Kombinationen zurück.
        ''' Ist diese <= 0 so wurde nichts gefunden.
        ''' </summary>
        Private Function verschalteModulanzahlAufEinenWRTyp(ByVal p_Modulanzahl As Integer,
                                                            ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                                                            ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                                                            ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                            ByRef r_KombiList As Auslegung.Kombination.DataList,
                                                            ByVal p_BeachteMaxAnzahlBeiHochskallieren As Boolean,
                                                            ByVal p_AnzahlKombinationenProFunktion As Integer,
                                                            ByVal p_AuslegungCancel As Object) As Integer

            ' Used only as the threshold that decides whether the second, divisor-based pass runs.
            Const c_MaximaleWiederholungDesSelbenWRs1 As Integer = 5


            'Die einfachste Lösung. Ein Typ ganz oft wiederholt:


            'Prüfe ob alle Module übernommen werden können, total blöd, aber die einfachste
            'Lösung, theoretisch müssten alle Module in einem Zweig sein, aber nähert sich dem
            'Wert extrem an.
            Dim anzGefundeneKombinationen As Integer = 0
            ' The LINQ filter builds a new list; the caller's list is not changed.
            Dim tmpVerschaltungsliste As List(Of Verschaltung) = p_Verschaltungsliste
            If tmpVerschaltungsliste IsNot Nothing Then
                tmpVerschaltungsliste = (From curV In tmpVerschaltungsliste _
                                         Where curV.ArrAnschlussklemmen.getAnzahlModule = p_Modulanzahl).ToList
            End If

            If tmpVerschaltungsliste IsNot Nothing AndAlso tmpVerschaltungsliste.Count > 0 Then
                For Each curTmpVerschaltung As Verschaltung In tmpVerschaltungsliste

                    ' On cancel the count is reported as 0, but combinations already added remain
                    ' in r_KombiList.
                    If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

                    Dim copyVerschaltung = curTmpVerschaltung.copy
                    If curTmpVerschaltung.ArrAnschlussklemmen.getAnzahlModule = p_Modulanzahl Then
                        Dim curKombi As New Kombination.Data
                        curKombi.addVerschaltung(copyVerschaltung, 1)

                        r_KombiList.addKombination(curKombi, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, DirectCast(p_AuslegungCancel, AuslegungCancel))
                        anzGefundeneKombinationen += 1


                        ' With a limit of 0 or less, the function returns right after the first
                        ' combination.
                        If anzGefundeneKombinationen >= p_AnzahlKombinationenProFunktion Then Return anzGefundeneKombinationen
                    End If
                Next
            End If


            'falls vorher noch kein Ergebniss durch die einfache Methode aufgetreten ist, muss in der folgenden
            'Methode nach stringentere Lösungen gesucht werden:
            'die Vorgehensweise kann nur falls genug Module vorhanden sind durchgeführt werden, um Fehler zu vermeiden
            If anzGefundeneKombinationen <= c_MaximaleWiederholungDesSelbenWRs1 OrElse
                p_BeachteMaxAnzahlBeiHochskallieren = False Then

                ' Reached when the first pass found at most c_MaximaleWiederholungDesSelbenWRs1
                ' combinations or p_BeachteMaxAnzahlBeiHochskallieren is False. The list is
                ' refiltered from the full input, so exact matches from the first pass also pass
                ' the Mod test here unless they are left out by the filter below.
                tmpVerschaltungsliste = p_Verschaltungsliste
                If tmpVerschaltungsliste IsNot Nothing Then
                    tmpVerschaltungsliste = (From curV In tmpVerschaltungsliste _
                                             Where curV.ArrAnschlussklemmen.getAnzahlModule <> 0 AndAlso _
                                                   curV.ArrAnschlussklemmen.getAnzahlModule <> p_Modulanzahl).ToList
                End If

                ' A null input, or one with only zero-module or exact-match layouts, ends the
                ' search here with the first-pass count.
                If tmpVerschaltungsliste Is Nothing OrElse tmpVerschaltungsliste.Count = 0 Then Return anzGefundeneKombinationen

                For Each curTmpVerschaltung As Verschaltung In tmpVerschaltungsliste

                    Dim anzModProVerSchalt As Integer

                    Dim copyVerschaltung = curTmpVerschaltung.copy
                    If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

                    anzModProVerSchalt = curTmpVerschaltung.ArrAnschlussklemmen.getAnzahlModule
                    If anzModProVerSchalt > 0 AndAlso p_Modulanzahl Mod anzModProVerSchalt = 0 Then

                        ' Example: 60 panels and a layout with 12 modules give one combination of
                        ' that layout repeated 5 times. A layout with 7 modules fails the Mod test
                        ' and is skipped.
                        Dim anzDerJeweiligenVerschaltung As Integer = CInt(p_Modulanzahl \ anzModProVerSchalt)
                        Dim curKombi As New Kombination.Data
                        curKombi.addVerschaltung(copyVerschaltung, anzDerJeweiligenVerschaltung)

                        r_KombiList.addKombination(curKombi, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, DirectCast(p_AuslegungCancel, AuslegungCancel))
                        anzGefundeneKombinationen += 1

                        If anzGefundeneKombinationen >= p_AnzahlKombinationenProFunktion Then Return anzGefundeneKombinationen
                    End If

                Next
            End If

            Return anzGefundeneKombinationen
        End Function

        ''' <summary>
        ''' Gibt die Anzahl der Kombinationen zurück.
        ''' Ist diese <= 0 so wurde nichts gefunden.
        ''' </summary>
        ''' <param name="p_maxAnzVerschaltungB">Die maximale Anzahl erster + weiterer Verschaltungen</param>
        Private Function verschalteModulanzahlAufZweiWRTypen(ByVal p_Modulanzahl As Integer,
                                                        ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                                                        ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                                                        ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                        ByRef r_KombiList As Auslegung.Kombination.DataList,
                                                        ByVal p_maxAnzVerschaltungB As Integer,
                                                        ByVal p_VerschiebungsFaktor As Double,
                                                        ByVal p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                                                        ByVal p_AnzahlKombinationenProFunktion As Integer,
                                                        ByVal p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                                                        ByVal p_AuslegungCancel As Object) As Integer

            '29.10.2015 > max. Anzahl pro WR der selben Verschaltung wird ignoriert

            'Die einfachste Lösung. Ein Typ ganz oft wiederholt + ein anderer Typ:
            'Ist leider aufgrund der Menge an Kombination viel zu langsam
            'Die gröbste Lösung damit in geringer zeit eine Endlösung hergestellt werden kann
            'Trick: Aus Geschwindigkeitsgründen wird zunächst die Minimalanzahlverschaltung
            'gebildet, um dann zu pürfen wie viele solcher MinimalAnz. noch draufpassen
            'dann wird "nur" p_anzahlverschiebung mehr oder weniger gefahren, anstatt alle Module durchzugehen

            Dim anzGefundeneKombinationen As Integer = 0

            If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

            Dim anzModProAVerschalt As Integer
            Dim anzModProBVerschalt As Integer
            Dim anzAVerschaltungen As Integer                'Misst wie oft die A-Modulkonfig öfter wiederholt werden kann

            Dim modulAnzAVerschaltung As Integer
            Dim startmodulAnzahlVerschaltungA As Integer


            Dim tmpB1ist5Variante = 1

            Dim MinPrzMinValue As Double = 1 - p_ProzentualeAbweichungEinzelnerVerschaltungen


            ' p_Verschaltungsliste must not be Nothing here; unlike the one-type function there is
            ' no null check.
            For Each curVerschaltungsArt As Verschaltung In p_Verschaltungsliste

                If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0


                'jetzt nach Anzahl der maximal anzuhängenden Module Suchen
                anzModProAVerschalt = curVerschaltungsArt.ArrAnschlussklemmen.getAnzahlModule


                'wie viele Verschaltungen von A passen rein?
                If (anzModProAVerschalt <> 0) Then
                    'wie viele A-Verschaltungen passen in p_Modulanzahl rein?
                    anzAVerschaltungen = CInt(Math.Ceiling(p_Modulanzahl / CDbl(anzModProAVerschalt)))

                    ' Only A counts from the ceiling down to about 85% of it are tried, which
                    ' bounds the search. Example: 100 panels with 12 per A give a ceiling of 9 and
                    ' CInt(7.65) = 8, so counts 9 and 8 are tried. CInt rounds halves to even, so
                    ' 10 * 0.85 = 8.5 gives 8.
                    startmodulAnzahlVerschaltungA = CInt(anzAVerschaltungen * 0.85)
                    If anzAVerschaltungen > 1 Then
                        ' Keeps at least two A counts in the range when more than one fits. For a
                        ' ceiling of 2, CInt(1.7) = 2 is lowered to 1.
                        startmodulAnzahlVerschaltungA = Math.Min(startmodulAnzahlVerschaltungA, anzAVerschaltungen - 1)
                    End If
                    ' A ceiling of 0 would give a start of 0. With 1 the loop from 0 down to 1
                    ' does not run at all.
                    If startmodulAnzahlVerschaltungA = 0 Then startmodulAnzahlVerschaltungA = 1


                    ' A's ratio is computed once and splits the B candidates in the variants
                    ' below.
                    Dim prozentLeistungsVerhaeltnisA As Double = curVerschaltungsArt.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

                    Dim copyVerschaltung = curVerschaltungsArt.copy


                    Dim wechselrichterTypA = curVerschaltungsArt.Wechselrichter.Typ
                    Dim wechselrichterHerstellerA = curVerschaltungsArt.Wechselrichter.Hersteller

                    'angefangen mit anzAVerschaltungen nach unten Suchen
                    For curAnzahlVerschaltungB As Integer = anzAVerschaltungen To startmodulAnzahlVerschaltungA Step -1

                        If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

                        ' curAnzahlVerschaltungB is the repeat count of layout A here; curAnzB
                        ' below is the repeat count of layout B.
                        Dim modulAnzVerschaltungA As Integer = curAnzahlVerschaltungB * anzModProAVerschalt
                        Dim modulAnzahlVerschaltungBSuchrest As Integer = p_Modulanzahl - modulAnzVerschaltungA

                        ' Lower bound for curAnzB. It stays 1, so B counts run from
                        ' p_maxAnzVerschaltungB down to 1, and no B is tried if that maximum is
                        ' below 1.
                        tmpB1ist5Variante = 1

                        'Der nachfolgende 2. Block sucht nach einen 2ten WR-Typ dieser Modulanzahl
                        For WiederholungVariante As Integer = 1 To 3

                            For curAnzB As Integer = p_maxAnzVerschaltungB To tmpB1ist5Variante Step -1
                                'das bedeutet, es ist OK wenn B1 diese Anzahl hat desshalb schafft es schneller eine Lösung zu generieren

                                'wie viele B-Verschaltungen passen rein?
                                Dim arrB_Verschaltungen As List(Of Verschaltung) = Nothing
                                Select Case WiederholungVariante
                                    ' Variants 1 and 2 together cover every layout of another
                                    ' inverter type, split at A's ratio. Only Typ is compared, not
                                    ' Hersteller.
                                    Case 1 'immer ist kleiner oder gleich dem Ziel am nächsten.
                                        arrB_Verschaltungen = (From curV In p_Verschaltungsliste _
                                                               Where curV.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) <= prozentLeistungsVerhaeltnisA AndAlso _
                                                                     curV.Wechselrichter.Typ <> wechselrichterTypA).ToList
                                    Case 2 'Bei Wiederholung 2 werden die kleineren sichtste von vorne bearbeitet.
                                        arrB_Verschaltungen = (From curV In p_Verschaltungsliste _
                                                               Where curV.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) > prozentLeistungsVerhaeltnisA AndAlso _
                                                                     curV.Wechselrichter.Typ <> wechselrichterTypA).ToList
                                    ' Unlike variants 1 and 2, this one does not exclude A's
                                    ' inverter type. A can therefore be paired with its own type
                                    ' or with itself, and the matches overlap those of variants 1
                                    ' and 2.
                                    Case 3 'Alle anderen sind in der Regel sehr unwahrscheinlich.
                                        arrB_Verschaltungen = (From curV In p_Verschaltungsliste _
                                                               Where Math.Abs(curV.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) - prozentLeistungsVerhaeltnisA) <= p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent).ToList
                                End Select


                                If arrB_Verschaltungen Is Nothing OrElse arrB_Verschaltungen.Count = 0 Then
                                    'die gibt es wohl nicht
                                Else
                                    For Each curVerschaltungB As Verschaltung In arrB_Verschaltungen


                                        ' A B layout with no modules is skipped below, since any
                                        ' count of it adds nothing to the total.
                                        anzModProBVerschalt = curVerschaltungB.ArrAnschlussklemmen.getAnzahlModule

                                        'wenn die B-Verschaltung leer ist wird sie nicht beachtet.
                                        If anzModProBVerschalt = 0 Then Continue For


                                        ' Example: A with 12 modules repeated 8 times gives 96 of
                                        ' 100 panels, and B has 4 modules. With
                                        ' p_maxAnzVerschaltungB = 3, curAnzB 3 gives 108 and 2
                                        ' gives 104, both over, and 1 gives exactly 100.
                                        modulAnzAVerschaltung = (curAnzahlVerschaltungB * anzModProAVerschalt) + (curAnzB * anzModProBVerschalt)
                                        ' Exit For leaves only the loop over arrB_Verschaltungen.
                                        ' The next smaller curAnzB is still tried with the full
                                        ' list.
                                        If modulAnzAVerschaltung > p_Modulanzahl Then
                                            'Modulkonfig > Modul => alle "weiteren Schritte nach oben für B können übersprungen werden
                                            Exit For

                                        ElseIf modulAnzAVerschaltung = p_Modulanzahl Then

                                            Dim copyVerschaltung2 = curVerschaltungB.copy

                                            Dim curKombi As New Kombination.Data
                                            ' The same copy of A goes into every combination built
                                            ' for this layout A, while B gets a fresh copy per
                                            ' hit.
                                            curKombi.addVerschaltung(copyVerschaltung, curAnzahlVerschaltungB)
                                            curKombi.addVerschaltung(copyVerschaltung2, curAnzB)

                                            'Beim hinzufügen der Lösung zu den Kombinationen wird diese Kombination
                                            'ggf. gecloned!
                                            r_KombiList.addKombination(curKombi, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, DirectCast(p_AuslegungCancel, AuslegungCancel))
                                            anzGefundeneKombinationen += 1

                                            'immer wenn eine Verschaltung hinzugefügt wurde:
                                            'prüfe ob die Anzahl der gewünschten Funktions-Lösungen bereits erreicht wurde
                                            If anzGefundeneKombinationen >= p_AnzahlKombinationenProFunktion Then Return anzGefundeneKombinationen

                                            ' After one hit, further B layouts for this curAnzB
                                            ' are not tried. The search goes on with the next
                                            ' smaller curAnzB, so one A count can still yield
                                            ' several hits.
                                            Exit For

                                        End If
                                    Next
                                End If
                            Next
                        Next
                    Next

                End If
            Next

            ' Cancel after the search also returns 0, though combinations already added stay in
            ' r_KombiList.
            If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

            Return anzGefundeneKombinationen
        End Function


        Private Function verschalteModulanzahlAufDreiWRTypen(ByVal p_Modulanzahl As Integer,
                                                ByVal p_PhasenSchieflastACseitigignorieren As Boolean,
                                                ByVal p_MaximaleSchwelleACSchieflast_kVA As Double,
                                                ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                ByRef r_KombiList As Auslegung.Kombination.DataList,
                                                ByVal p_wieVieleLeistungsverhaeltinsseSchlechter As Integer,
                                                ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer,
                                                ByVal p_VerschiebungsFaktor As Double,
                                                ByVal p_AnzahlKombinationenProFunktion As Integer,
                                                ByVal p_AuslegungCancel As Object) As Integer
            Dim realLeistungVerschaltungB As Integer
            Dim anzVerschaltungenB As Integer
            Dim newModulAnzahlVerschaltung As Integer


            Dim anzGefundeneKombinationen As Integer = 0

            If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0


            Dim arrIgnoreKeys As List(Of String) = Nothing

            'Es werden maximal *3* WRs verschaltet.
            For wieVieleLeistungsverhaeltinsseSchlechter As Integer = 0 To p_wieVieleLeistungsverhaeltinsseSchlechter Step 1

                If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

                Dim tieferVerschaltungA As New Verschaltung
                Dim tieferVerschaltungB As New Verschaltung
                Dim tieferVerschaltungC As New Verschaltung

                ' A is the layout with the highest ratio among those not yet ignored, so each
                ' round tries the next-best A.
                tieferVerschaltungA = getBesteVerschaltungAusFlacherTabelle(p_Modulanzahl,
                                                                        p_Verschaltungsliste,
                                                                        p_VerschiebungsFaktor,
                                                                        p_AuslegungCancel,
                                                                        arrIgnoreKeys)

                ' No A means none is left, all are ignored or the search was cancelled; the round
                ' then adds no ignore key.
                If tieferVerschaltungA Is Nothing Then Continue For

                ' Copied so the combinations hold a copy rather than the list entry.
                tieferVerschaltungA = tieferVerschaltungA.copy

                Dim modProVerschaltungA As Integer = tieferVerschaltungA.ArrAnschlussklemmen.getAnzahlModule
                If (modProVerschaltungA = 0) Then Continue For

                'wie viele Verschaltungen von A passen rein?
                anzVerschaltungenB = CInt(Math.Floor(p_Modulanzahl / tieferVerschaltungA.ArrAnschlussklemmen.getAnzahlModule))
                ' Starts with as many A layouts as fit and steps one down per round. Example: 50
                ' panels with 12 per A: 4 A leave 2, 3 A leave 14, and so on; 0 A is skipped
                ' below.
                For sprungweite As Integer = 0 To anzVerschaltungenB Step 1

                    Dim VerschaltungA_String = tieferVerschaltungA.ToString

                    realLeistungVerschaltungB = CInt(Math.Floor(p_Modulanzahl / modProVerschaltungA) - sprungweite)

                    If realLeistungVerschaltungB > 0 Then

                        newModulAnzahlVerschaltung = p_Modulanzahl - realLeistungVerschaltungB * modProVerschaltungA

                        ' A remainder of 0 means A alone covers all panels. That case is skipped
                        ' here, since this search needs two more layouts.
                        If newModulAnzahlVerschaltung > 0 Then

                            'die restlichen Module werden auf zwei weitere Verschaltungen aufgeteilt
                            Dim anzahlVerschaltungB As Integer = 0
                            ' The callee first tries layouts of A's inverter type and
                            ' manufacturer and loosens the tier only when no pair is found. A call
                            ' without a hit leaves B and C as they were.
                            If istModulanzahlVerschaltbarAufZweiVerschaltungen(newModulAnzahlVerschaltung,
                                                                               p_Verschaltungsliste,
                                                                               anzahlVerschaltungB,
                                                                               tieferVerschaltungB,
                                                                               tieferVerschaltungC,
                                                                               p_MaxAnzahlWechselrichterDesZweitenTypes,
                                                                               p_VerschiebungsFaktor,
                                                                               p_AuslegungCancel,
                                                                               tieferVerschaltungA.Wechselrichter.Typ,
                                                                               tieferVerschaltungA.Wechselrichter.Hersteller) Then

                                Dim curKombi As New Kombination.Data
                                curKombi.addVerschaltung(tieferVerschaltungA, realLeistungVerschaltungB)

                                If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return 0

                                ' B goes in anzahlVerschaltungB times and C once. Example: a
                                ' remainder of 14 can be 2 times a 4-module B plus one 6-module C.
                                curKombi.addVerschaltung(tieferVerschaltungB, anzahlVerschaltungB)
                                curKombi.addVerschaltung(tieferVerschaltungC, 1)

                                ' Only this function creates the list. The one- and two-type
                                ' functions call addKombination directly and need r_KombiList to
                                ' be set.
                                If r_KombiList Is Nothing Then r_KombiList = New Auslegung.Kombination.DataList

                                'Beim hinzufügen der Lösung zu den Kombinationen wird diese Kombination
                                'ggf. gecloned!
                                r_KombiList.addKombination(curKombi, p_Modulanzahl, p_PhasenSchieflastACseitigignorieren, p_MaximaleSchwelleACSchieflast_kVA, False, DirectCast(p_AuslegungCancel, AuslegungCancel))
                                anzGefundeneKombinationen += 1


                                If anzGefundeneKombinationen >= p_AnzahlKombinationenProFunktion Then Return anzGefundeneKombinationen
                            End If
                        End If
                    End If
                Next

                'die bereits verwendete Verschaltung A wird beim nächsten Durchlauf ignoriert:
                If tieferVerschaltungA IsNot Nothing Then
                    ' The list is created on first use. While it is Nothing,
                    ' getBesteVerschaltungAusFlacherTabelle excludes no layout.
                    If arrIgnoreKeys Is Nothing Then
                        arrIgnoreKeys = New List(Of String)
                        arrIgnoreKeys.Add(tieferVerschaltungA.ToString(True, p_VerschiebungsFaktor))
                    Else
                        arrIgnoreKeys.Add(tieferVerschaltungA.ToString(True, p_VerschiebungsFaktor))
                    End If
                End If
            Next

            Return anzGefundeneKombinationen

        End Function


        ''' <summary>
        ''' Looks for one layout repeated i times (1 to p_MaxAnzahlWechselrichterDesZweitenTypes)
        ''' plus one other layout whose modules add up to p_Modulanzahl exactly. The pair with the
        ''' highest mixed ratio is returned through the ByRef parameters.
        ''' </summary>
        Private Function istModulanzahlVerschaltbarAufZweiVerschaltungen(ByVal p_Modulanzahl As Integer,
                                                ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                ByRef p_AnzahlVerschaltungAWennAufNurEinenWRTyp As Integer,
                                                ByRef p_VerschaltungA As Verschaltung,
                                                ByRef p_VerschaltungB As Verschaltung,
                                                ByVal p_MaxAnzahlWechselrichterDesZweitenTypes As Integer,
                                                ByVal p_VerschiebungsFaktor As Double,
                                                ByVal p_AuslegungCancel As Object,
                                                ByVal p_WechselrichterTyp As Object,
                                                ByVal p_WechselrichterHersteller As Object) As Boolean

            ' Both must be String or Nothing, or DirectCast throws InvalidCastException.
            Dim wechselrichterTyp As String = DirectCast(p_WechselrichterTyp, String)
            Dim wechselrichterHersteller As String = DirectCast(p_WechselrichterHersteller, String)

            Dim ersterWREinspeiseverhaeltnis_prozent As Double
            Dim istVerschaltbar As Boolean = False

            Dim priorisierteVerschaltungsListe As List(Of Verschaltung) = Nothing

            If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return False


            'durchgehen: ersterWR_Einspeiseverhaeltnis_prozent (In Abhängigkeit von VerschiebungsFaktor)
            '*gleicher Typ* weniger als die doppelte anzahl Module
            'zweiter WR-Anzahl und erstes WR-Anzahl sollen ganzzahlig sein >> ein gewisser bereich soll gelassen werden
            'dann werden alle Kombinationen nach den geringsten Abweichung von ersterWR-anzahl=
            'sollte > ZweitWrAnzahl keine Lösung gefunden werden, so werden alle Verschaltungen prioritätslos durchsucht

            For curReihenfolge As Integer = 1 To 3

                ' Tiers loosen step by step: same inverter type and manufacturer, then same type
                ' only, then all layouts.
                Select Case curReihenfolge
                    Case 1
                        priorisierteVerschaltungsListe = (From curVerschaltung In p_Verschaltungsliste _
                                        Where curVerschaltung.Wechselrichter.Typ = wechselrichterTyp AndAlso _
                                        curVerschaltung.Wechselrichter.Hersteller = wechselrichterHersteller).ToList

                    Case 2
                        priorisierteVerschaltungsListe = (From curVerschaltung In p_Verschaltungsliste _
                                        Where curVerschaltung.Wechselrichter.Typ = wechselrichterTyp).ToList
                    Case 3
                        priorisierteVerschaltungsListe = p_Verschaltungsliste
                End Select

                ' Reset per tier. Starting at Double.MinValue makes the first match in a tier win,
                ' and the strict comparison below keeps the earlier of equal values.
                Dim maxleistungsverhaeltnisMitAnzModulVerdoppelt As Double = Double.MinValue
                For Each curVerschaltung As Verschaltung In priorisierteVerschaltungsListe

                    Dim curModulAnzahl As Integer = curVerschaltung.ArrAnschlussklemmen.getAnzahlModule
                    Dim curModulAnzahlPVLeistung As Double = curVerschaltung.getGesamtPVLeistung_W(False)

                    ersterWREinspeiseverhaeltnis_prozent = curVerschaltung.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor)

                    If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return False

                    ' Both loops run over the same tier list, so a layout can be paired with
                    ' itself.
                    For Each curVerschaltungGegensatz As Verschaltung In priorisierteVerschaltungsListe
                        If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return False


                        ' With a maximum below 1 no pair is ever found.
                        For i As Integer = 1 To p_MaxAnzahlWechselrichterDesZweitenTypes
                            If i * curModulAnzahl + curVerschaltungGegensatz.ArrAnschlussklemmen.getAnzahlModule = p_Modulanzahl Then
                                'nun wird geprüft ob in dieser Kombination das Leistungsverhältniss des Verschaltungs-Sets 
                                'größer ist als das beste bisher bekannte set von Verschaltungen

                                istVerschaltbar = True

                                Dim cur_PVLeistungsverhaeltnisGegensatz As Double = curVerschaltungGegensatz.getGesamtPVLeistung_W(False)

                                Dim Mischleistungsverhaeltniss As Double = (ersterWREinspeiseverhaeltnis_prozent * i * curModulAnzahlPVLeistung + curVerschaltungGegensatz.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor) * cur_PVLeistungsverhaeltnisGegensatz) /
                                                           (i * curModulAnzahlPVLeistung + cur_PVLeistungsverhaeltnisGegensatz)

                                If maxleistungsverhaeltnisMitAnzModulVerdoppelt < Mischleistungsverhaeltniss Then
                                    p_AnzahlVerschaltungAWennAufNurEinenWRTyp = i
                                    p_VerschaltungA = curVerschaltung.copy
                                    p_VerschaltungB = curVerschaltungGegensatz.copy
                                    maxleistungsverhaeltnisMitAnzModulVerdoppelt = Mischleistungsverhaeltniss
                                End If

                            End If
                        Next
                    Next
                Next


                ' Returns as soon as a tier found a pair; otherwise the next, looser tier is
                ' searched.
                If istVerschaltbar Then

                    Return istVerschaltbar

                End If

            Next

            Return istVerschaltbar
        End Function

        ''' <summary>
        ''' Returns the layout with the highest ratio among those with at most p_Modulanzahl modules
        ''' whose ToString is not in p_arrIgnoreKeys. It returns Nothing for an empty list, when no
        ''' candidate is left, or on cancel.
        ''' </summary>
        Private Function getBesteVerschaltungAusFlacherTabelle(ByVal p_Modulanzahl As Integer,
                                                         ByVal p_Verschaltungsliste As List(Of Verschaltung),
                                                         ByVal p_VerschiebungsFaktor As Double,
                                                         ByVal p_AuslegungCancel As Object,
                                                         ByVal p_arrIgnoreKeys As List(Of String)) As Verschaltung

            Dim bestmoegliche_Verschaltung As Verschaltung = Nothing

            Dim tmpVerschaltungsliste As List(Of Verschaltung) = p_Verschaltungsliste
            If tmpVerschaltungsliste IsNot Nothing Then
                tmpVerschaltungsliste = (From curV As Verschaltung In tmpVerschaltungsliste _
                                         Where curV.ArrAnschlussklemmen.getAnzahlModule <= p_Modulanzahl).ToList
            End If

            ' A null input or an empty filtered list yields Nothing.
            If tmpVerschaltungsliste Is Nothing OrElse tmpVerschaltungsliste.Count = 0 Then Return bestmoegliche_Verschaltung

            For Each curVerschaltung As Verschaltung In tmpVerschaltungsliste

                If DirectCast(p_AuslegungCancel, AuslegungCancel).Cancel Then Return Nothing

                If curVerschaltung.ArrAnschlussklemmen.getAnzahlModule <= p_Modulanzahl Then

                    'unwichtig welcher Art-WR flach suchen

                    'Es wird die Verschaltung mit dem größten Leistungsverhältnis gesucht:
                    If p_arrIgnoreKeys Is Nothing Then
                        If bestmoegliche_Verschaltung Is Nothing Then
                            bestmoegliche_Verschaltung = curVerschaltung
                        Else   'Leistungsverhaeltnis of 2 WR
                            ' Strict less-than keeps the earlier layout when ratios are equal.
                            If bestmoegliche_Verschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) <
                               curVerschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) Then
                                bestmoegliche_Verschaltung = curVerschaltung
                            End If
                        End If

                    ElseIf Not p_arrIgnoreKeys.Contains(curVerschaltung.ToString) Then

                        If bestmoegliche_Verschaltung Is Nothing Then
                            bestmoegliche_Verschaltung = curVerschaltung
                        Else   'Leistungsverhaeltnis of 2 WR
                            If bestmoegliche_Verschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) <
                               curVerschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) Then
                                bestmoegliche_Verschaltung = curVerschaltung
                            End If
                        End If
                    End If
                End If
            Next

            Return bestmoegliche_Verschaltung
        End Function

    End Module
End Namespace
