' Builds accessory-ready copies of a technically possible wiring (Verschaltung). Its strings are
' spread over the inverter's individual connection terminals, and the copy is flagged as needing a
' module distributor once any terminal would carry at least the per-inverter threshold of strings.
' Both Sub variants follow the same path: copy the wiring's base properties into a fresh
' Verschaltung, work out strings per terminal, fill the terminal slots in order, and only then
' append the copy to the caller's ByRef list. With one MPP tracker, terminal 0's strings are
' spread over all terminals; with several, getAnschlussklemmenProMPPTVerteilung first says how
' many terminals each tracker owns and slots are filled tracker by tracker. The shared
' AuslegungCancel object is polled throughout, and every early exit returns before the append, so
' the list never receives a half-filled wiring.
Imports Galnelio.[Interface].Artikel
Imports Galnelio.[Interface].Elektrik
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace [Module]

    Partial Public Class Zubehoer

        ''' <summary>
        ''' Setzt Klemmen der verschiedenen Verschaltung, die eine Verschaltung mit eigenem ModulVerteiler benötigen. 
        ''' </summary>
        ''' <param name="p_ListeVerschaltungenMitZubehoer">ref: Liste, welche alle checked Verschaltungen vorhält</param>
        ''' <param name="p_TechnischMoeglicheVerschaltung">Verschaltung welche mehrere Verschaltungen enthält und geprüft werden soll</param>
        ''' <param name="p_abWievielstraengeProeingangMVBenoetigt">Ab wieviel Straengen pro Eingang ein ModulVerteiler benötigt wird??</param>
        ''' <remarks>Methode ist nur anwendbar beim Reihen- und Strangfview</remarks>
        Public Sub SetzeKlemmenModulverteilerBenoetigt(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung),
                                                       p_TechnischMoeglicheVerschaltung As Verschaltung,
                                                       p_Neigung As Double,
                                                       p_Ausrichtung As Double,
                                                       p_Pvmodul As IPVModul,
                                                       p_abWievielstraengeProeingangMVBenoetigt As Dictionary(Of String, Integer),
                                                       p_AuslegungsVariante As Galnelio.Auslegung.Enum.AuslegungsVariante,
                                                       p_AuslegungCancel As AuslegungCancel)

            ' Checked before any work so a cancelled design leaves the caller's list untouched;
            ' the same check recurs inside every loop, and each early exit skips the final Add.
            If (p_AuslegungCancel.Cancel()) Then Exit Sub

            ' Branches on the inverter's tracker list; with zero trackers neither branch runs and
            ' nothing is appended to the list.
            If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then
                Dim l_AnzahlStrings_Pro_MPPT As Integer
                Dim l_AnzahlStraengeProEingang As Integer
                ' A new Verschaltung is built instead of changing the input, whose terminals are
                ' only read here; just the listed properties are carried over, and all terminal
                ' slots are rebuilt below.
                Dim l_Verschaltung As New Verschaltung()
                l_Verschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                l_Verschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                l_Verschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                l_Verschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                ' Creates the terminal list only if the new Verschaltung does not already provide
                ' one, since every slot below is written through it.
                If l_Verschaltung.ArrAnschlussklemmen Is Nothing Then l_Verschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()

                ' Strings per terminal is the wiring's total string count divided by the
                ' inverter's terminal count, rounded up: 5 strings over 3 terminals gives
                ' ceil(1.67) = 2. The '/' operator yields a Double, so Math.Ceiling rounds the
                ' real quotient before the result is narrowed to Integer.
                l_AnzahlStraengeProEingang = Math.Ceiling((p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge() / Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)))
                ' The threshold is looked up by the inverter's article number, and Item throws
                ' KeyNotFoundException when that number is missing from the dictionary. This
                ' method only ever sets the flag to True, never back to False.
                If l_AnzahlStraengeProEingang >= p_abWievielstraengeProeingangMVBenoetigt.Item(l_Verschaltung.Wechselrichter.Artikelnummer) Then l_Verschaltung.ModulverteilerBenoetigt = True

                ' The pool of strings to hand out is taken from the input's first terminal alone;
                ' it shrinks as slots are filled below.
                l_AnzahlStrings_Pro_MPPT = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlStrings

                ' Greedy fill over every terminal of the inverter: full slots first, then one slot
                ' with the remainder, then empty slots. Tracing 5 strings over 3 terminals at 2
                ' per terminal: slot 0 gets 2 (3 left), slot 1 gets 2 (1 left), slot 2 gets the
                ' last 1.
                For indexMPPT As Integer = 0 To Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter) - 1
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                    If l_AnzahlStrings_Pro_MPPT >= l_AnzahlStraengeProEingang Then
                        ' Full slot. Module count per string, internal index, tilt, azimuth and
                        ' module are all copied from the input's first terminal. The fifth
                        ' argument, which the multi-tracker branch sets to the tracker index, is 0
                        ' here.
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                            indexMPPT,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlModuleProString,
                                                                            l_AnzahlStraengeProEingang,
                                                                            0,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)
                        ' Shrinks the pool so the next slot sees only the strings not yet placed.
                        l_AnzahlStrings_Pro_MPPT -= l_AnzahlStraengeProEingang
                    ElseIf l_AnzahlStrings_Pro_MPPT > 0 Then
                        ' Fewer strings remain than a full slot holds, so this slot takes just the
                        ' remainder, and the pool is then emptied.
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                            indexMPPT,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlModuleProString,
                                                                            l_AnzahlStrings_Pro_MPPT,
                                                                            0,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                                                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)
                        l_AnzahlStrings_Pro_MPPT = 0
                    ElseIf l_AnzahlStrings_Pro_MPPT <= 0 Then

                        ' Slots past the last string are still written, with zero modules and zero
                        ' strings, so every terminal index of the inverter gets an entry that
                        ' carries tilt, azimuth and module.
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                               indexMPPT,
                                                                               0,
                                                                               0,
                                                                               0,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)
                    End If
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                Next

                ' The list is ByRef, so a list created here for a Nothing argument becomes visible
                ' to the caller; the append happens only after every slot is written.
                If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)()
                p_ListeVerschaltungenMitZubehoer.Add(l_Verschaltung)

            ElseIf p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count > 1 Then
                If (p_AuslegungCancel.Cancel()) Then Exit Sub
                ' Kopiere Verschaltung
                Dim l_ArrAnschlussklemmenProMPPT As Integer() = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)
                ' The distribution fetched just above holds, per tracker, how many inverter
                ' terminals it owns, e.g. (2,2) for four terminals on two trackers. Its length
                ' drives the outer loop, and each entry drives the inner loop.
                Dim l_Verschaltung As New Verschaltung()
                l_Verschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                l_Verschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                l_Verschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                l_Verschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                If l_Verschaltung.ArrAnschlussklemmen Is Nothing Then l_Verschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()

                ' Running slot index across all trackers: if tracker 0 owns k terminals it fills
                ' slots 0 to k-1, and tracker 1 continues at k, so slot numbers never restart per
                ' tracker.
                Dim l_LaufendeKlemme As Integer = 0

                ' indexKlemme is a tracker index: it selects the tracker's terminal count in the
                ' distribution and also the input terminal at the same position, whose strings and
                ' settings that tracker's slots receive.
                For indexKlemme As Integer = 0 To l_ArrAnschlussklemmenProMPPT.GetLength(0) - 1
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                    ' Setze Werte der Verschaltung
                    Dim l_AnzahlStrings_pro_MPPT As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).AnzahlStrings
                    ' Strings per terminal are worked out per tracker: 5 strings on a tracker with
                    ' 2 terminals gives ceil(2.5) = 3, so its slots receive 3 and then 2.
                    Dim l_AnzahlStraenge_pro_Eingang As Integer = Math.Ceiling(l_AnzahlStrings_pro_MPPT / l_ArrAnschlussklemmenProMPPT(indexKlemme))

                    ' Any single tracker reaching the threshold flags the whole wiring; a later
                    ' tracker below the threshold does not clear the flag.
                    If l_AnzahlStraenge_pro_Eingang >= p_abWievielstraengeProeingangMVBenoetigt.Item(l_Verschaltung.Wechselrichter.Artikelnummer) Then l_Verschaltung.ModulverteilerBenoetigt = True
                    ' Fills exactly as many consecutive slots as this tracker owns, in the same
                    ' full, remainder, empty order as the single-tracker branch.
                    For Klemme As Integer = 0 To l_ArrAnschlussklemmenProMPPT(indexKlemme) - 1
                        If (p_AuslegungCancel.Cancel()) Then Exit Sub
                        If l_AnzahlStrings_pro_MPPT >= l_AnzahlStraenge_pro_Eingang Then
                            ' Slot data come from the tracker's own input terminal, and
                            ' indexKlemme is passed as the tracker index, so each slot stays tied
                            ' to its tracker's module, tilt and azimuth.
                            l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                   l_LaufendeKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).AnzahlModuleProString,
                                                                                   l_AnzahlStraenge_pro_Eingang,
                                                                                   indexKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).InterneVerschaltungsIndex,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Neigung,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Ausrichtung,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).PVModul)
                            ' Shrinks this tracker's pool only; every tracker starts again from
                            ' its own input terminal.
                            l_AnzahlStrings_pro_MPPT -= l_AnzahlStraenge_pro_Eingang
                        ElseIf l_AnzahlStrings_pro_MPPT > 0 Then
                            l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                   l_LaufendeKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).AnzahlModuleProString,
                                                                                   l_AnzahlStrings_pro_MPPT,
                                                                                   indexKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).InterneVerschaltungsIndex,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Neigung,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Ausrichtung,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).PVModul)
                            l_AnzahlStrings_pro_MPPT = 0
                        ElseIf l_AnzahlStrings_pro_MPPT = 0 Then
                            ' Writes a zero-module, zero-string slot so the tracker's remaining
                            ' terminals still appear in the list with their tilt, azimuth and
                            ' module.
                            l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                   l_LaufendeKlemme,
                                                                                   0,
                                                                                   0,
                                                                                   indexKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).InterneVerschaltungsIndex,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Neigung,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Ausrichtung,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).PVModul)
                        End If
                        ' Advances on every inner pass, filled or empty, so after the loops the
                        ' slot index equals the sum of the distribution.
                        l_LaufendeKlemme += 1
                        If (p_AuslegungCancel.Cancel()) Then Exit Sub
                    Next
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                Next

                ' Same ByRef rule as the single-tracker branch: a Nothing list is created for the
                ' caller, and the copy is appended only after all trackers are done.
                If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)()
                p_ListeVerschaltungenMitZubehoer.Add(l_Verschaltung)
            End If

        End Sub

        ''' <summary>
        ''' Setzt Klemmen der verschiedenen Verschaltung, die eine Verschaltung mit eigenem ModulVerteiler benötigen. Hierbei werden für den MDD NUR Klemmen mit der selben Ausrichtung und Neigung addiert(keine verschiedene Module), da nur eine Ausrichtung im MDD über eine Option definiert werden kann.
        ''' </summary>
        ''' <param name="p_ListeVerschaltungenMitZubehoer">ref: Liste, welche alle checked Verschaltungen vorhält</param>
        ''' <param name="p_TechnischMoeglicheVerschaltung">Verschaltung welche mehrere Verschaltungen enthält und geprüft werden soll</param>
        Public Sub SetzeKlemmenModulverteilerBenoetigt_MehereDaecher(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), p_TechnischMoeglicheVerschaltung As Verschaltung, p_abWievielstraengeProeingangMVBenoetigt As Dictionary(Of String, Integer), p_AuslegungsVariante As Galnelio.Auslegung.Enum.AuslegungsVariante,
                                                                p_AuslegungCancel As AuslegungCancel)
            ' Same flow as SetzeKlemmenModulverteilerBenoetigt: cancel check, copy, strings per
            ' terminal, greedy fill, and an append only after completion.
            If (p_AuslegungCancel.Cancel()) Then Exit Sub
            If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then
                Dim l_AnzahlStrings_Pro_MPPT As Integer
                Dim l_AnzahlStraengeProEingang As Integer
                Dim l_Verschaltung As New Verschaltung
                l_Verschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                l_Verschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                l_Verschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                l_Verschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                ' Unlike the other variant, this copy also carries the input wiring's peak power
                ' per square metre.
                l_Verschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                If l_Verschaltung.ArrAnschlussklemmen Is Nothing Then l_Verschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList

                ' Rounded up as before: 8 strings over 3 terminals gives ceil(2.67) = 3, so the
                ' slots below receive 3, 3 and 2.
                l_AnzahlStraengeProEingang = Math.Ceiling((p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge() / Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)))
                ' The article number must be a key of the threshold dictionary, otherwise Item
                ' throws KeyNotFoundException.
                If l_AnzahlStraengeProEingang >= p_abWievielstraengeProeingangMVBenoetigt.Item(l_Verschaltung.Wechselrichter.Artikelnummer) Then l_Verschaltung.ModulverteilerBenoetigt = True

                ' Terminal 0 supplies the string pool here too; the slots below read its settings
                ' through ArrAnschlussklemmen(0) rather than getAnschlussklemme(0).
                l_AnzahlStrings_Pro_MPPT = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlStrings

                ' Greedy fill over every inverter terminal, with the tracker index fixed at 0
                ' because only one tracker exists.
                For indexMPPT As Integer = 0 To Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter) - 1
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                    If l_AnzahlStrings_Pro_MPPT >= l_AnzahlStraengeProEingang Then
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                               indexMPPT,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlModuleProString,
                                                                               l_AnzahlStraengeProEingang,
                                                                               0,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).InterneVerschaltungsIndex,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).Neigung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).Ausrichtung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul)
                        l_AnzahlStrings_Pro_MPPT -= l_AnzahlStraengeProEingang
                    ElseIf l_AnzahlStrings_Pro_MPPT > 0 Then
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                               indexMPPT,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).AnzahlModuleProString,
                                                                               l_AnzahlStrings_Pro_MPPT,
                                                                               0,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).InterneVerschaltungsIndex,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).Neigung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).Ausrichtung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul)
                        ' Remainder slot, after which only empty slots follow.
                        l_AnzahlStrings_Pro_MPPT = 0
                    ElseIf l_AnzahlStrings_Pro_MPPT <= 0 Then
                        ' Zero-module, zero-string slots keep one entry per terminal index, still
                        ' carrying the first terminal's tilt, azimuth and module.
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                               indexMPPT,
                                                                               0,
                                                                               0,
                                                                               0,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).InterneVerschaltungsIndex,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).Neigung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).Ausrichtung,
                                                                               p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.ArrAnschlussklemmen(0).PVModul)
                    End If
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                Next
                ' The ByRef list is created if it is Nothing, and the copy is appended only after
                ' all slots are set.
                If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)()
                p_ListeVerschaltungenMitZubehoer.Add(l_Verschaltung)

            ElseIf p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count > 1 Then
                If (p_AuslegungCancel.Cancel()) Then Exit Sub
                ' Kopiere Verschaltung
                Dim l_ArrAnschlussklemmenProMPPT As Integer() = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)
                ' The distribution array gives each tracker's terminal count; its length bounds
                ' the outer loop.
                Dim l_Verschaltung As New Verschaltung()
                l_Verschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                l_Verschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                l_Verschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                l_Verschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                l_Verschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                If l_Verschaltung.ArrAnschlussklemmen Is Nothing Then l_Verschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList()

                Dim l_LaufendeKlemme As Integer = 0
                ' Declared outside the tracker loop and reassigned at the start of each pass, so
                ' every value always belongs to the current tracker's input terminal.
                Dim l_AnzahlStrings_pro_MPPT As Integer
                Dim l_AnzahlStraenge_pro_Eingang As Integer
                Dim l_Neigung As Double
                Dim l_Ausrichtung As Double
                Dim l_InterneVerschaltungsIndex As Integer
                Dim l_Pvmodul As IPVModul

                For indexKlemme As Integer = 0 To l_ArrAnschlussklemmenProMPPT.GetLength(0) - 1
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                    ' Setze Werte der Verschaltung
                    l_AnzahlStrings_pro_MPPT = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).AnzahlStrings
                    ' Strings per terminal for this tracker, rounded up: 7 strings on 3 terminals
                    ' gives ceil(2.33) = 3, filling 3, 3, 1.
                    l_AnzahlStraenge_pro_Eingang = Math.Ceiling(l_AnzahlStrings_pro_MPPT / l_ArrAnschlussklemmenProMPPT(indexKlemme))
                    ' Tilt, azimuth, internal index and module are read once per tracker and
                    ' reused for all of its slots, so every slot of one tracker shares a single
                    ' orientation and module.
                    l_Neigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Neigung
                    l_Ausrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).Ausrichtung
                    l_InterneVerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).InterneVerschaltungsIndex
                    l_Pvmodul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).PVModul
                    ' Reads the threshold through the dictionary's default property, which throws
                    ' KeyNotFoundException for an unknown article number; any one tracker reaching
                    ' it flags the whole wiring.
                    If l_AnzahlStraenge_pro_Eingang >= p_abWievielstraengeProeingangMVBenoetigt(l_Verschaltung.Wechselrichter.Artikelnummer) Then l_Verschaltung.ModulverteilerBenoetigt = True
                    For Klemme As Integer = 0 To l_ArrAnschlussklemmenProMPPT(indexKlemme) - 1
                        If (p_AuslegungCancel.Cancel()) Then Exit Sub
                        ' Full slot when at least one full share remains; the tracker index
                        ' indexKlemme ties the slot to its tracker.
                        If l_AnzahlStrings_pro_MPPT >= l_AnzahlStraenge_pro_Eingang Then
                            l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                   l_LaufendeKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).AnzahlModuleProString,
                                                                                   l_AnzahlStraenge_pro_Eingang,
                                                                                   indexKlemme,
                                                                                   l_InterneVerschaltungsIndex,
                                                                                   l_Neigung,
                                                                                   l_Ausrichtung,
                                                                                   l_Pvmodul)
                            l_AnzahlStrings_pro_MPPT -= l_AnzahlStraenge_pro_Eingang
                        ElseIf l_AnzahlStrings_pro_MPPT > 0 Then
                            l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                   l_LaufendeKlemme,
                                                                                   p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(indexKlemme).AnzahlModuleProString,
                                                                                   l_AnzahlStrings_pro_MPPT,
                                                                                   indexKlemme,
                                                                                   l_InterneVerschaltungsIndex,
                                                                                   l_Neigung,
                                                                                   l_Ausrichtung,
                                                                                   l_Pvmodul)
                            ' The remainder slot empties the tracker's pool, so any further slots
                            ' of this tracker are written empty.
                            l_AnzahlStrings_pro_MPPT = 0
                        ElseIf l_AnzahlStrings_pro_MPPT = 0 Then
                            l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                   l_LaufendeKlemme,
                                                                                   0,
                                                                                   0,
                                                                                   indexKlemme,
                                                                                   l_InterneVerschaltungsIndex,
                                                                                   l_Neigung,
                                                                                   l_Ausrichtung,
                                                                                   l_Pvmodul)
                        End If
                        ' The running slot index continues across trackers, so the next tracker's
                        ' slots follow directly after this tracker's.
                        l_LaufendeKlemme += 1
                        If (p_AuslegungCancel.Cancel()) Then Exit Sub
                    Next
                    If (p_AuslegungCancel.Cancel()) Then Exit Sub
                Next
                ' The ByRef list is created if needed, and the finished copy is appended.
                If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)()
                p_ListeVerschaltungenMitZubehoer.Add(l_Verschaltung)
            End If

        End Sub

        ''' <summary>
        ''' Liefert für jede Anschlussklemme die Verteilung der Anschlussklemmen zu den MPPT's.Im Normalfall wird je eine Anschlussklemme auf einen MPPT verteilt
        ''' </summary>
        ''' <param name="p_AnzahlAnschlussklemmen">mögliche Anzahl an Anschlussklemmen bei gleichmäßiger Verteilung</param>
        ''' <param name="p_AnzahlMPPT">Anzahl der im vorliegenden Wechselrichter vorhandenen MPP-Tracker</param>
        ''' <returns>Integer-Array</returns>
        ''' <remarks>getAnschlussklemmenProMPPTVerteilung(4,2) -> return (2,2)
        ''' getAnschlussklemmenProMPPTVerteilung(5,2) -> return (3,2)
        ''' getAnschlussklemmenProMPPTVerteilung(3,3) -> return (1,1,1)
        ''' getAnschlussklemmenProMPPTVerteilung(4,4) -> return (1,1,1,1)
        ''' getAnschlussklemmenProMPPTVerteilung(7,4) -> return (2,2,2,1)
        ''' getAnschlussklemmenProMPPTVerteilung(8,4) -> return (2,2,2,2)
        ''' getAnschlussklemmenProMPPTVerteilung(9,4) -> return (3,2,2,2)</remarks>
        <Obsolete("Bitte getAnschlussklemmenProMPPTVerteilung mit p_Wechselrichter als Parameter verwenden", False)>
        Public Function getAnschlussklemmenProMPPTVerteilung(p_AnzahlAnschlussklemmen As Integer, p_AnzahlMPPT As Integer, p_AuslegungsVariante As Galnelio.Auslegung.Enum.AuslegungsVariante) As Integer()
#Region "Deklarationen"
            ' Builds one entry per tracker from a plain terminal count and tracker count; the
            ' Tripower variant and the even split fill the array differently.
            Dim l_ArrAnschlussklemmenProMPPT As Integer()
            Dim l_Laufvariable, l_AnzahlAnschlussklemmenProMPPT As Integer, l_Rest_AnzahlAnschlussklemmenProMPPT As Integer
#End Region

            ' ReDim sizes the array to exactly p_AnzahlMPPT entries, all starting at 0; a tracker
            ' count of 0 yields an empty array.
            ReDim l_ArrAnschlussklemmenProMPPT(p_AnzahlMPPT - 1)
            ' Tripower puts all terminals but one on the first tracker and one on the second, e.g.
            ' 4 terminals give (3,1); any further trackers keep 0. It needs at least two trackers,
            ' as writing index 1 of a shorter array throws IndexOutOfRangeException.
            If p_AuslegungsVariante = Galnelio.Auslegung.Enum.AuslegungsVariante.Tripower Then
                l_ArrAnschlussklemmenProMPPT(0) = p_AnzahlAnschlussklemmen - 1
                l_ArrAnschlussklemmenProMPPT(1) = 1
            Else
                ' The base share is the floored quotient; with a tracker count of 0 the Double
                ' division has no finite value and CInt throws OverflowException, which the
                ' IWechselrichter overload avoids by clamping the count to at least 1.
                l_AnzahlAnschlussklemmenProMPPT = CInt(Math.Floor(p_AnzahlAnschlussklemmen / p_AnzahlMPPT))
                l_Rest_AnzahlAnschlussklemmenProMPPT = p_AnzahlAnschlussklemmen Mod p_AnzahlMPPT
                l_Laufvariable = 0
                ' The first 'remainder' trackers get one extra terminal: l_Laufvariable is 1 while
                ' the remainder is positive. For 5 terminals on 3 trackers: base 1, remainder 2,
                ' giving (2,2,1).
                If l_Rest_AnzahlAnschlussklemmenProMPPT > 0 Then l_Laufvariable = 1

                ' Anzahl Anschlussklemmen auf MPPT verteilen(immer aufsteigend-> aus (1,2,2) entsteht (2,2,1))
                For l_MPPTracker As Integer = 0 To p_AnzahlMPPT - 1
                    l_ArrAnschlussklemmenProMPPT(l_MPPTracker) = l_AnzahlAnschlussklemmenProMPPT + l_Laufvariable
                    If l_Rest_AnzahlAnschlussklemmenProMPPT > 0 Then
                        l_Rest_AnzahlAnschlussklemmenProMPPT -= l_Laufvariable
                        ' Turning the increment off once the remainder is used up keeps the later
                        ' trackers at the base share, so for non-negative counts the entries
                        ' always add up to p_AnzahlAnschlussklemmen.
                        If l_Rest_AnzahlAnschlussklemmenProMPPT = 0 Then l_Laufvariable = 0
                    End If
                Next
            End If

            Return l_ArrAnschlussklemmenProMPPT
        End Function

        ''' <summary>
        ''' Liefert für jeden MPP-Tracker des Wechselrichters die Anzahl seiner Anschlussklemmen, wie der Wechselrichter sie
        ''' angibt. Gibt der Wechselrichter keine Klemmen je Tracker an, werden seine Klemmen gleichmäßig verteilt (siehe oben).
        ''' </summary>
        Public Function getAnschlussklemmenProMPPTVerteilung(p_Wechselrichter As IWechselrichter, p_AuslegungsVariante As Galnelio.Auslegung.Enum.AuslegungsVariante) As Integer()
            ' Prefers the inverter's own per-tracker terminal counts and falls back to the even
            ' split only when one of them is not positive.
            Dim l_AnzahlMPPT As Integer = p_Wechselrichter.AnzahlMppTracker
            Dim l_ArrAnschlussklemmenProMPPT As Integer()

            ' A non-positive tracker count is treated as one tracker, so the array has at least
            ' one entry and the fallback never divides by zero.
            If l_AnzahlMPPT <= 0 Then l_AnzahlMPPT = 1
            ReDim l_ArrAnschlussklemmenProMPPT(l_AnzahlMPPT - 1)
            For l_MPPTracker As Integer = 0 To l_AnzahlMPPT - 1
                ' Asks the inverter for the terminal count of each tracker by its index.
                l_ArrAnschlussklemmenProMPPT(l_MPPTracker) = p_Wechselrichter.getAnzahlAnschlussklemmen(l_MPPTracker)
                ' Any tracker reporting zero or fewer terminals discards the counts gathered so
                ' far and returns the split of the inverter's total terminals instead, e.g. 7
                ' terminals on 4 trackers become (2,2,2,1).
                If l_ArrAnschlussklemmenProMPPT(l_MPPTracker) <= 0 Then
#Disable Warning BC40008
                    Return getAnschlussklemmenProMPPTVerteilung(p_Wechselrichter.getAnzahlAnschlussklemmen(), l_AnzahlMPPT, p_AuslegungsVariante)
#Enable Warning BC40008
                End If
            Next
            ' Reached only when every tracker reported a positive count; the array then mirrors
            ' the inverter's own layout.
            Return l_ArrAnschlussklemmenProMPPT
        End Function
    End Class
End Namespace
