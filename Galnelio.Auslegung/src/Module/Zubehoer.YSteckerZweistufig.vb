' Builds, from an interconnection that is already technically possible, a new variant that uses
' two stages of Y connectors, and appends it to the caller's result list only when all four
' connector parts are found. For an inverter with one MPPT, the total string count is spread over
' its terminals in portions of up to four. For an inverter with several MPPTs, the same is done
' per MPPT using a terminals-per-MPPT distribution, and a Tripower shortcut places one string per
' terminal without connectors. While the terminals are filled, the method counts connectors for
' stage 1 and stage 2 and records how many each terminal uses. These feed the two Stufe.YStecker
' objects built from Suche.getYStecker lookups, and a set cancel flag leaves the method without
' touching the result list.
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace [Module]

    Partial Public Class Zubehoer

#Region "YStecker"

        ''' <summary>
        ''' p_ListeVerschaltungenMitZubehoer is ByRef because it may be Nothing on entry; the method
        ''' then creates the list, so the caller receives the new instance.
        ''' p_TechnischMoeglicheVerschaltung is only read, and every result goes into a fresh
        ''' Verschaltung. p_Chance and p_getYStecker are passed unchanged to every Suche.getYStecker
        ''' call.
        ''' </summary>
        Public Sub SetzeYSteckerZweistufig(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), _
                                           ByVal p_TechnischMoeglicheVerschaltung As Verschaltung, _
                                           ByVal p_ListeVonVerbindern As List(Of [Interface].Elektrik.IVerbindung), _
                                           ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, _
                                           ByVal p_getYStecker As Suche.YSteckerSuche, _
                                           ByVal p_Chance As Integer, _
                                           ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)

            'a) Kopiere technisch ermittelte Verschaltung aber setze nur gleiche Module in einen String (abhängig von der Anzahl pro String)
            'b) Suche Y-Stecker

            'Anzahes der Verbinder
            If (p_ListeVonVerbindern Is Nothing) Then
                ' Without a connector list no Y connector can be looked up, so no variant is built
                ' and the result list stays as it was.
                Return
            End If

            '[Hauptregel] Neue Regelung (1.1.0.2481):
            '   Es wird diese Regelung geprüft, wenn zwei MPP-Tracker vorhanden sind
            '[Hauptregel] (Verschaltung mit Y-Stecker) Im ersten String (0) wird versucht den Einspeisepeak zu erreichen, im zweiten Teil (1) alle ausschöpfen
            'Bsp.: 9 Basismodule, 5 davon im ersten, 4 im zweiten MPPT. Dann ist es sinnvoll zu versuchen im ersten Teil 8 Module einzubauen,
            '       da diese für höhere Leistungen (im Frühjahr) benötigt werden. Im zweiten Teil kann man getrost 1 Modul liegen lassen.
            '       Wenn es einen zweiten MPPT gibt, auf den so viele Module draufpassen, würde man diesen mit einem String von 4 aufwerten
            '       und den ersten entsprechend entlasten.

            If (p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1) Then

                'Regel:
                'Wenn derselbe WR zweimal eingesetzt wird wird versucht 4er-Strings auf den ersten wr anzuwenden
                'andernfalls wird versucht insgesamt (auch auf dem zweiten WR) die MPPT zu füllen.

                Dim anzAnschlussklemmen As Integer
                ' In this branch tilt, azimuth, internal wiring index and module are read once
                ' from terminal 0 and reused for every terminal written below, so all new
                ' terminals share terminal 0's orientation.
                Dim neigung As Double
                Dim ausrichtung As Double
                Dim interneVerschaltung As Integer
                Dim pvModul As [Interface].Elektrik.IPVModul

                ' Total string count of the source interconnection; it is used up in portions as
                ' the terminals are filled.
                Dim anzahlInStrang As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge()
                ' The modules-per-string value of the first terminal is applied to every non-empty
                ' terminal created in this branch.
                Dim anzModuleProString As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen()(0).AnzahlModuleProString
                ' Terminal count of the inverter; it bounds both the feasibility check and the
                ' loop that writes exactly one entry per terminal.
                anzAnschlussklemmen = Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)


                neigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
                ausrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
                interneVerschaltung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
                pvModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

                If Not (p_ListeVonVerbindern Is Nothing) Then
                    ' An empty connector list ends the method here; the multi-MPPT branch has no
                    ' equivalent check.
                    If (p_ListeVonVerbindern.Count = 0) Then Return
                    ' Together with the following check: at least four strings are needed, and
                    ' each terminal takes at most four, so the strings must fit into
                    ' ceiling(strings / 4) terminals. Example: 9 strings on 2 terminals gives
                    ' ceiling(2.25) = 3 > 2, so the method returns; 8 strings on 2 terminals gives
                    ' 2 and continues.
                    If (anzahlInStrang < 4) Then Return

                    'wenn Wechselrichter selbe MPPT hat, dann dürfen nicht mehr als zwei Strings ausgezeichnet werden

                    If (System.Math.Ceiling(anzahlInStrang / 4) > anzAnschlussklemmen) Then Return

                    '-- möglichen Verschaltung erstellen --'
                    Dim possibleVerschaltung As New Verschaltung
                    ' The module comes from the source interconnection, with terminal 0's module
                    ' as fallback when that is Nothing. Its DC connector type selects the Y
                    ' connectors later, so it must be set before the search.
                    possibleVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                    If (possibleVerschaltung.PVModul Is Nothing) Then
                        possibleVerschaltung.PVModul = pvModul
                    End If

                    ' Inverter, symmetry flag, cos phi and peak power per square metre are taken
                    ' from the source; terminals and connector stages are rebuilt below.
                    possibleVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                    possibleVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                    possibleVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                    possibleVerschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                    ' Ensures a terminal list exists, so setAnschlussklemme in the loop has a
                    ' target.
                    If (possibleVerschaltung.ArrAnschlussklemmen Is Nothing) Then
                        possibleVerschaltung.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList()
                    End If

                    ' Stage counters. A terminal with 4 strings adds 1 to stage 1 and 2 to stage
                    ' 2; 3 strings add 1 and 1; 2 strings add 1 and 0; 1 or 0 strings add nothing.
                    Dim anzahl_NeueYStecker1 As Integer = 0
                    Dim anzahl_NeueYStecker2 As Integer = 0
                    ' One entry per terminal, in terminal order, holding that terminal's connector
                    ' count for stage 1 and stage 2; each loop pass appends exactly one entry to
                    ' each list.
                    Dim anzahlModuleInStrings1 As New List(Of Integer)
                    Dim anzahlModuleInStrings2 As New List(Of Integer)

                    '-- Beruecksichtigung der AnzahlStrings --'
                    For i As Integer = 0 To anzAnschlussklemmen - 1
                        ' A cancel request abandons the partly built variant, and nothing is added
                        ' to the result list.
                        If (p_AuslegungCancel.Cancel) Then Return
                        ' Terminals are filled greedily in index order with up to four strings
                        ' each, so the remainder lands on the last filled terminal. Example: 6
                        ' strings on 2 terminals gives terminal 0 four strings (stage 1 = 1, stage
                        ' 2 = 2) and terminal 1 two strings (stage 1 = 2, stage 2 = 2); the lists
                        ' become [1, 1] and [2, 0].
                        If (anzahlInStrang >= 4) Then
                            ' Arguments: terminal count, terminal index, modules per string,
                            ' strings on this terminal, 0 where the multi-MPPT branch passes its
                            ' MPPT index, then wiring index, tilt, azimuth and module.
                            possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                anzAnschlussklemmen, _
                                i, _
                                anzModuleProString, _
                                4, _
                                0, _
                                interneVerschaltung, _
                                neigung, _
                                ausrichtung, _
                                pvModul)
                            ' The reduced remainder decides which case the next terminal takes, so
                            ' each string is assigned once.
                            anzahlInStrang = anzahlInStrang - 4
                            anzahl_NeueYStecker1 = anzahl_NeueYStecker1 + 1
                            anzahl_NeueYStecker2 = anzahl_NeueYStecker2 + 2
                            anzahlModuleInStrings1.Add(1)
                            anzahlModuleInStrings2.Add(2)
                        ElseIf (anzahlInStrang = 3) Then
                            ' Three strings on one terminal count one connector in each stage.
                            possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                anzAnschlussklemmen, _
                                i, _
                                anzModuleProString, _
                                3, _
                                0, _
                                interneVerschaltung, _
                                neigung, _
                                ausrichtung, _
                                pvModul)
                            anzahlInStrang = anzahlInStrang - 3
                            anzahl_NeueYStecker1 = anzahl_NeueYStecker1 + 1
                            anzahl_NeueYStecker2 = anzahl_NeueYStecker2 + 1
                            anzahlModuleInStrings1.Add(1)
                            anzahlModuleInStrings2.Add(1)
                        ElseIf (anzahlInStrang = 2) Then
                            ' Two strings on one terminal count only a stage-1 connector.
                            possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                anzAnschlussklemmen, _
                                i, _
                                anzModuleProString, _
                                2, _
                                0, _
                                interneVerschaltung, _
                                neigung, _
                                ausrichtung, _
                                pvModul)
                            anzahlInStrang = anzahlInStrang - 2
                            anzahl_NeueYStecker1 = anzahl_NeueYStecker1 + 1
                            anzahlModuleInStrings1.Add(1)
                            anzahlModuleInStrings2.Add(0)
                        ElseIf (anzahlInStrang = 1) Then
                            ' A single string goes to the terminal directly, and no connector is
                            ' counted.
                            possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                anzAnschlussklemmen, _
                                i, _
                                anzModuleProString, _
                                1, _
                                0, _
                                interneVerschaltung, _
                                neigung, _
                                ausrichtung, _
                                pvModul)
                            anzahlInStrang = anzahlInStrang - 1
                            anzahlModuleInStrings1.Add(0)
                            anzahlModuleInStrings2.Add(0)
                        Else
                            ' Terminals left over after all strings are placed are still written,
                            ' with zero modules and zero strings, so every terminal index exists
                            ' in the new list.
                            possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(anzAnschlussklemmen, i, 0, 0, 0, interneVerschaltung, neigung, ausrichtung, pvModul)
                            anzahlModuleInStrings1.Add(0)
                            anzahlModuleInStrings2.Add(0)
                        End If
                        If (p_AuslegungCancel.Cancel) Then Return
                    Next

                    ' The module's DC connector type is a key for all four searches. Stage 1 gets
                    ' a plug (ABZWEIGSTECKER) and a socket (ABZWEIGBUCHSE), both looked up with
                    ' stage value 1, together with its counter and per-terminal list.
                    Dim TypDCAnschluss As Typ.Anschluss = possibleVerschaltung.PVModul.TypDCAnschluss
                    possibleVerschaltung.StufeYStecker1 = New Auslegung.Stufe.YStecker( _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 1, p_Chance, p_getYStecker), _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 1, p_Chance, p_getYStecker), _
                                                            anzahl_NeueYStecker1, _
                                                            anzahlModuleInStrings1)

                    ' Stage 2 is looked up the same way with stage value 2, using the stage-2
                    ' counter and list.
                    possibleVerschaltung.StufeYStecker2 = New Auslegung.Stufe.YStecker( _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 2, p_Chance, p_getYStecker), _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 2, p_Chance, p_getYStecker), _
                                                            anzahl_NeueYStecker2, _
                                                            anzahlModuleInStrings2)
                    ' Cancel is checked after the searches, so a cancelled run never reaches the
                    ' result list.
                    If p_AuslegungCancel.Cancel Then Exit Sub

                    'Verschaltung ist möglich
                    If Not (possibleVerschaltung.StufeYStecker1 Is Nothing OrElse possibleVerschaltung.StufeYStecker2 Is Nothing) Then
                        ' If any of the four plug or socket lookups yielded Nothing, the variant
                        ' cannot be built: both stages are cleared and the method returns without
                        ' adding it.
                        If (possibleVerschaltung.StufeYStecker1.YSteckerBuchse Is Nothing OrElse _
                            possibleVerschaltung.StufeYStecker1.YSteckerStecker Is Nothing OrElse _
                            possibleVerschaltung.StufeYStecker2.YSteckerBuchse Is Nothing OrElse _
                            possibleVerschaltung.StufeYStecker2.YSteckerStecker Is Nothing) Then

                            possibleVerschaltung.StufeYStecker1 = Nothing
                            possibleVerschaltung.StufeYStecker2 = Nothing
                            Return
                        End If
                    End If

                    'anzahl_NeueYStecker ist 2, wenn 8 Module da sind, soviele stringpaare werden verwendet
                    If (anzahl_NeueYStecker1 > 0) AndAlso (anzahl_NeueYStecker2 > 0) Then
                        ' In this branch the first terminal always takes four strings, because the
                        ' checks above guarantee at least four strings and at least one terminal.
                        ' Both counters are therefore positive here, and the result list is
                        ' created on demand.
                        If (p_ListeVerschaltungenMitZubehoer Is Nothing) Then
                            p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                        End If
                        p_ListeVerschaltungenMitZubehoer.Add(possibleVerschaltung)
                    End If

                End If

                'Regel: Gleiche MPPT im Fall mehrerer MPPT
            Else

                ' One entry per MPPT, giving the number of terminals assigned to it for this
                ' inverter and variant. Entry k is paired with source terminal k, which is read as
                ' holding that MPPT's strings.
                Dim AnschlussklemmenProMPPT() As Integer = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)

                '- Überprüfung, ob Ystecker überhaupt möglich –'
                Dim NeueGueltigeVerschaltung As Boolean = True
                ' Per-MPPT feasibility: the MPPT's strings, in groups of at most four, must fit
                ' into its terminals. Example: 6 strings on an MPPT with 2 terminals gives
                ' ceiling(1.5) = 2 and passes; with 1 terminal it fails.
                For k As Integer = 0 To AnschlussklemmenProMPPT.GetLength(0) - 1
                    If (p_AuslegungCancel.Cancel) Then Return

                    If (System.Math.Ceiling(p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(k).AnzahlStrings / 4) > AnschlussklemmenProMPPT(k)) Then

                        ' One failing MPPT rejects the whole variant and ends the method.
                        NeueGueltigeVerschaltung = False
                        Return
                    End If
                    If p_AuslegungCancel.Cancel Then Exit Sub
                Next

                ' Reached only when every MPPT passed the check above.
                If (NeueGueltigeVerschaltung = True) Then

                    Dim anzahl_NeueYStecker1 As Integer = 0
                    Dim anzahl_NeueYStecker2 As Integer = 0
                    ' Running index of the target terminal across all MPPTs. It grows by one for
                    ' each terminal of each MPPT, so MPPT 0's terminals come first, then MPPT 1's,
                    ' and so on.
                    Dim zaehler As Integer = 0

                    ' The same settings are taken from the source as in the single-MPPT branch.
                    Dim possibleVerschaltung As New Verschaltung
                    possibleVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                    possibleVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                    possibleVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                    possibleVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                    possibleVerschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                    If (possibleVerschaltung.ArrAnschlussklemmen Is Nothing) Then
                        possibleVerschaltung.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList()
                    End If

                    ' Per-terminal stage-1 and stage-2 connector counts, appended in zaehler
                    ' order.
                    Dim anzahlModuleInStrings1 As New List(Of Integer)
                    Dim anzahlModuleInStrings2 As New List(Of Integer)

                    For i As Integer = 0 To AnschlussklemmenProMPPT.GetLength(0) - 1
                        If (p_AuslegungCancel.Cancel) Then Return

                        ' Unlike the single-MPPT branch, tilt, azimuth, wiring index and module
                        ' come from the MPPT's own source terminal i, so each MPPT keeps its
                        ' orientation.
                        Dim neigung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).Neigung
                        Dim ausrichtung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).Ausrichtung
                        Dim interneVerschaltung As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).InterneVerschaltungsIndex
                        Dim pvModul As [Interface].Elektrik.IPVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).PVModul

                        ' Reassigned for every MPPT. If the source has a module, this value stays
                        ' the same; otherwise the fallback ends up as the last MPPT's terminal
                        ' module.
                        possibleVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                        If (possibleVerschaltung.PVModul Is Nothing) Then
                            possibleVerschaltung.PVModul = pvModul
                        End If

                        ' Strings of MPPT i that are to be spread over its terminals.
                        Dim anzahlInStrang As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlStrings

                        ' Tripower shortcut: when this MPPT's strings fit one per terminal, each
                        ' terminal gets a single string and no connector, so such an MPPT adds
                        ' nothing to either stage counter.
                        If (anzahlInStrang <= AnschlussklemmenProMPPT(i)) AndAlso (anzahlInStrang > 0) AndAlso (p_AuslegungsVariante = AuslegungsVariante.Tripower) Then
                            For k As Integer = 0 To AnschlussklemmenProMPPT(i) - 1
                                If (anzahlInStrang > 0) Then
                                    ' Terminal zaehler is assigned to MPPT i (fifth argument) and
                                    ' takes one string with the modules-per-string value of source
                                    ' terminal i.
                                    possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                        Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                        zaehler, _
                                        p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlModuleProString, _
                                        1, _
                                        i, _
                                        interneVerschaltung, _
                                        neigung, _
                                        ausrichtung, _
                                        pvModul)
                                    anzahlInStrang = anzahlInStrang - 1
                                    anzahlModuleInStrings1.Add(0)
                                    anzahlModuleInStrings2.Add(0)
                                Else
                                    ' The remaining terminals of this MPPT get zero strings but
                                    ' keep the source's modules-per-string value, unlike the empty
                                    ' terminals in the other paths.
                                    possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                        Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                        zaehler, _
                                        p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlModuleProString, _
                                        0, _
                                        i, _
                                        interneVerschaltung, _
                                        neigung, _
                                        ausrichtung, _
                                        pvModul)
                                    anzahlInStrang = 0
                                    anzahlModuleInStrings1.Add(0)
                                    anzahlModuleInStrings2.Add(0)
                                End If
                                ' zaehler advances for every terminal, filled or not, keeping it
                                ' aligned with the entries in both lists.
                                zaehler = zaehler + 1
                            Next
                        Else
                            ' Otherwise this MPPT's terminals get the four/three/two/one pattern.
                            ' Example: distribution [2, 1] with source strings [6, 2] gives
                            ' terminals 0 to 2 with 4, 2 and 2 strings, stage counters 3 and 2,
                            ' and lists [1, 1, 1] and [2, 0, 0].
                            For k As Integer = 0 To AnschlussklemmenProMPPT(i) - 1
                                If (p_AuslegungCancel.Cancel) Then Return
                                If (anzahlInStrang > 0) Then
                                    If (anzahlInStrang >= 4) Then
                                        ' The counting is the same as in the single-MPPT branch,
                                        ' but the MPPT index i is passed and modules per string
                                        ' come from source terminal i.
                                        possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                            Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                            zaehler, _
                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlModuleProString, _
                                            4, _
                                            i, _
                                            interneVerschaltung, _
                                            neigung, _
                                            ausrichtung, _
                                            pvModul)
                                        anzahlInStrang = anzahlInStrang - 4
                                        anzahl_NeueYStecker1 = anzahl_NeueYStecker1 + 1
                                        anzahl_NeueYStecker2 = anzahl_NeueYStecker2 + 2
                                        anzahlModuleInStrings1.Add(1)
                                        anzahlModuleInStrings2.Add(2)
                                    ElseIf (anzahlInStrang = 3) Then
                                        possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                            Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                            zaehler, _
                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlModuleProString, _
                                            3, _
                                            i, _
                                            interneVerschaltung, _
                                            neigung, _
                                            ausrichtung, _
                                            pvModul)
                                        anzahlInStrang = anzahlInStrang - 3
                                        anzahl_NeueYStecker1 = anzahl_NeueYStecker1 + 1
                                        anzahl_NeueYStecker2 = anzahl_NeueYStecker2 + 1
                                        anzahlModuleInStrings1.Add(1)
                                        anzahlModuleInStrings2.Add(1)
                                    ElseIf (anzahlInStrang = 2) Then
                                        possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                            Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                            zaehler, _
                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlModuleProString, _
                                            2, _
                                            i, _
                                            interneVerschaltung, _
                                            neigung, _
                                            ausrichtung, _
                                            pvModul)
                                        anzahlInStrang = anzahlInStrang - 2
                                        anzahl_NeueYStecker1 = anzahl_NeueYStecker1 + 1
                                        anzahlModuleInStrings1.Add(1)
                                        anzahlModuleInStrings2.Add(0)
                                    ElseIf (anzahlInStrang = 1) Then
                                        possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                            Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                            zaehler, _
                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i).AnzahlModuleProString, _
                                            1, _
                                            i, _
                                            interneVerschaltung, _
                                            neigung, _
                                            ausrichtung, _
                                            pvModul)
                                        anzahlInStrang = anzahlInStrang - 1
                                        anzahlModuleInStrings1.Add(0)
                                        anzahlModuleInStrings2.Add(0)
                                    End If
                                Else
                                    ' Terminals with no strings left get zero modules and zero
                                    ' strings, as in the single-MPPT branch.
                                    possibleVerschaltung.ArrAnschlussklemmen.setAnschlussklemme( _
                                        Auslegung.Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                        zaehler, _
                                        0, _
                                        0, _
                                        i, _
                                        interneVerschaltung, _
                                        neigung, _
                                        ausrichtung, _
                                        pvModul)

                                    anzahlModuleInStrings1.Add(0)
                                    anzahlModuleInStrings2.Add(0)
                                End If
                                zaehler = zaehler + 1
                                If p_AuslegungCancel.Cancel Then Exit Sub
                            Next
                        End If
                        If p_AuslegungCancel.Cancel Then Exit Sub
                    Next

                    ' Connector search as in the single-MPPT branch, using the counters and lists
                    ' accumulated over all MPPTs.
                    Dim TypDCAnschluss As Typ.Anschluss = possibleVerschaltung.PVModul.TypDCAnschluss
                    possibleVerschaltung.StufeYStecker1 = New Auslegung.Stufe.YStecker( _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 1, p_Chance, p_getYStecker), _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 1, p_Chance, p_getYStecker), _
                                                            anzahl_NeueYStecker1, _
                                                            anzahlModuleInStrings1)
                    ' Cancel is also polled between the two stage searches.
                    If p_AuslegungCancel.Cancel Then Exit Sub
                    possibleVerschaltung.StufeYStecker2 = New Auslegung.Stufe.YStecker( _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 2, p_Chance, p_getYStecker), _
                                                            Suche.getYStecker(TypDCAnschluss, Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, possibleVerschaltung.Wechselrichter, possibleVerschaltung.PVModul, 2, p_Chance, p_getYStecker), _
                                                            anzahl_NeueYStecker2, _
                                                            anzahlModuleInStrings2)
                    If p_AuslegungCancel.Cancel Then Exit Sub
                    'Verschaltung ist möglich
                    If Not (possibleVerschaltung.StufeYStecker1 Is Nothing OrElse possibleVerschaltung.StufeYStecker2 Is Nothing) Then
                        ' Any missing plug or socket discards the variant: both stages are cleared
                        ' and nothing is added.
                        If (possibleVerschaltung.StufeYStecker1.YSteckerBuchse Is Nothing OrElse _
                            possibleVerschaltung.StufeYStecker1.YSteckerStecker Is Nothing OrElse _
                            possibleVerschaltung.StufeYStecker2.YSteckerBuchse Is Nothing OrElse _
                            possibleVerschaltung.StufeYStecker2.YSteckerStecker Is Nothing) Then

                            possibleVerschaltung.StufeYStecker1 = Nothing
                            possibleVerschaltung.StufeYStecker2 = Nothing
                            Return
                        End If
                    End If

                    ' Stage 2 is positive only if some terminal got three or four strings, so a
                    ' layout where every MPPT took the Tripower shortcut, or had at most two
                    ' strings per terminal, is dropped here.
                    If (anzahl_NeueYStecker1 > 0) AndAlso (anzahl_NeueYStecker2 > 0) Then
                        If (p_ListeVerschaltungenMitZubehoer Is Nothing) Then
                            p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                        End If
                        p_ListeVerschaltungenMitZubehoer.Add(possibleVerschaltung)
                    End If
                End If
            End If

            ' Every path ends here or at an earlier Return; the only output is the possibly
            ' extended ByRef list.
            Return
        End Sub

#End Region

    End Class

End Namespace
