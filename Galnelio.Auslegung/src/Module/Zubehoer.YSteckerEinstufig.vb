' Splits the strings of an already technically possible wiring over the inverter's terminals so
' that pairs of strings share one terminal through a single stage of Y connectors, and adds the
' resulting wiring to the caller's list. Single-tracker inverters are filled greedily with two
' strings per terminal. Multi-tracker inverters repeat this per tracker, using a per-tracker
' terminal distribution, and use one string per terminal for the Tripower variant when there are
' enough terminals. After the layout is built, a matching Y plug and Y socket are looked up
' through getYStecker, and the candidate is dropped if either is missing. The cancel object is
' polled throughout, and because the new wiring is appended only as the very last step, a
' cancelled run leaves the caller's list unchanged.
Imports Galnelio.Auslegung.MehrereDaecher
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Berechnung
Imports Galnelio.Berechnung.Enum
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.Hilfe.WS
Imports Galnelio.Auslegung.Suche
Imports Galnelio.Auslegung.Controller
Imports Galnelio.Typ

Namespace [Module]
Partial Public Class Zubehoer

#Region "Eine Stufe Y-Stecker"
    ''' <summary>
    ''' p_ListeVerschaltungenMitZubehoer is ByRef because it may arrive as Nothing and is then
    ''' created here before the first append. The result is a fresh Verschaltung with its own
    ''' terminal list, and the input wiring is only read for its values.
    ''' </summary>
    Public Sub SetzeYSteckerEinstufig(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), _
                              p_TechnischMoeglicheVerschaltung As Verschaltung, _
                              p_ListeVonVerbindern As List(Of [Interface].Elektrik.IVerbindung), _
                              p_AuslegungsVariante As AuslegungsVariante, _
                              p_getYStecker As YSteckerSuche, _
                              p_Chance As Integer, _
                              p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)
        ' Without a connector list no Y connector can be chosen, so nothing is produced.
        If p_ListeVonVerbindern Is Nothing Then Exit Sub

        ' A run cancelled before the start adds nothing.
        If p_AuslegungCancel.Cancel Then Exit Sub

        ' Holds one flag per terminal slot, in slot order: 1 when the slot carries at least one
        ' string, 0 when it stays empty. It is handed to the Y stage together with the count of
        ' paired slots.
        Dim l_ListeVon_Verschalten As New List(Of Integer)

        Dim l_DCAnschluss As Anschluss
        Dim l_MittlereNeigung As Double
        Dim l_MittlereAusrichtung As Double
        Dim l_Inet_Verschaltungs_Index As Integer
        Dim l_PVModul As IPVModul

        ' With a single tracker, all strings are distributed over all terminals of the inverter.
        ' An inverter reporting zero trackers matches neither branch and produces nothing.
        If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then

            ' The total string count comes from the input, and the module count of the first
            ' terminal is used for every string in this branch.
            Dim l_AnzahlDerStraenge As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge
            Dim l_AnzahlModuleProString As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen()(0).AnzahlModuleProString
            Dim l_AnzahlAnschlussklemmen As Integer = WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)
            ' The inclination, orientation, internal wiring index and module of the first input
            ' terminal are copied to every terminal of the new wiring.
            l_MittlereNeigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
            l_MittlereAusrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
            l_Inet_Verschaltungs_Index = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
            l_PVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

            If Not p_ListeVonVerbindern Is Nothing Then
                ' An empty connector list, like a missing one, gives no result.
                If p_ListeVonVerbindern.Count = 0 Then Exit Sub
                ' A single string needs no Y connector.
                If l_AnzahlDerStraenge = 1 Then Exit Sub
                ' Each terminal takes at most two strings. For example, 7 strings need
                ' Ceiling(3.5) = 4 terminals, so with only 3 terminals the layout is impossible
                ' and the method stops.
                If Math.Ceiling(l_AnzahlDerStraenge / 2) > l_AnzahlAnschlussklemmen Then Exit Sub

                Dim l_Verschaltung As New Verschaltung 'Schaltgruppe

                ' The module falls back to the first terminal's module when the input wiring has
                ' none. It is needed later for the DC connection type.
                l_Verschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                If l_Verschaltung.PVModul Is Nothing Then
                    l_Verschaltung.PVModul = l_PVModul
                End If

                l_Verschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                l_Verschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                l_Verschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                l_Verschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                ' Creates the terminal list when the new Verschaltung has none.
                If l_Verschaltung.ArrAnschlussklemmen Is Nothing Then
                    l_Verschaltung.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                End If

                ' Counts terminals that carry two strings, that is, terminals that need a Y plug
                ' and socket pair.
                Dim l_AnzahlDerParallelenBuchsen As Integer = 0

                ' Greedy fill: each terminal takes two strings while at least two remain, then
                ' one, then none. For example, 5 strings on 3 terminals gives 2, 2, 1 with two
                ' paired terminals and flags 1, 1, 1. Likewise, 4 strings on 3 terminals gives 2,
                ' 2, 0 with flags 1, 1, 0.
                For i = 0 To l_AnzahlAnschlussklemmen - 1
                    If p_AuslegungCancel.Cancel Then Exit Sub
                    If l_AnzahlDerStraenge >= 2 Then
                        ' The arguments are the total terminal count, the slot, modules per
                        ' string, the strings on this slot (2 here) and tracker index 0, followed
                        ' by the copied wiring index, angles and module.
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(l_AnzahlAnschlussklemmen, i, l_AnzahlModuleProString, 2, 0, l_Inet_Verschaltungs_Index, l_MittlereNeigung, l_MittlereAusrichtung, l_PVModul)
                        l_AnzahlDerStraenge = l_AnzahlDerStraenge - 2
                        l_AnzahlDerParallelenBuchsen = l_AnzahlDerParallelenBuchsen + 1
                        l_ListeVon_Verschalten.Add(1)
                    ElseIf l_AnzahlDerStraenge = 1 Then
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(l_AnzahlAnschlussklemmen, i, l_AnzahlModuleProString, 1, 0, l_Inet_Verschaltungs_Index, l_MittlereNeigung, l_MittlereAusrichtung, l_PVModul)
                        l_AnzahlDerStraenge = l_AnzahlDerStraenge - 1
                        l_ListeVon_Verschalten.Add(1)
                    Else
                        ' An unused terminal is still written, with zero modules and zero strings,
                        ' so every slot exists in the list.
                        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(l_AnzahlAnschlussklemmen, i, 0, 0, 0, l_Inet_Verschaltungs_Index, l_MittlereNeigung, l_MittlereAusrichtung, l_PVModul)
                        l_ListeVon_Verschalten.Add(0)
                    End If
                    If p_AuslegungCancel.Cancel Then Exit Sub
                Next

                ' The module's DC connection type determines which Y plug and Y socket are
                ' searched for.
                l_DCAnschluss = l_Verschaltung.PVModul.TypDCAnschluss
                ' One Y plug and one Y socket are searched in the connector list via getYStecker.
                ' The stage also receives the number of paired terminals and the per-slot flags.
                l_Verschaltung.StufeYStecker1 = New Stufe.YStecker(getYStecker(l_DCAnschluss, Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, _
                                                                                     l_Verschaltung.Wechselrichter, l_Verschaltung.PVModul, 1, p_Chance, _
                                                                                     p_getYStecker), _
                                                                 getYStecker(l_DCAnschluss, Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, _
                                                                                     l_Verschaltung.Wechselrichter, l_Verschaltung.PVModul, 1, p_Chance, _
                                                                                     p_getYStecker), _
                                                                 l_AnzahlDerParallelenBuchsen, _
                                                                 l_ListeVon_Verschalten)

                ' If either the plug or the socket could not be found, the stage is discarded and
                ' nothing is added.
                If Not l_Verschaltung.StufeYStecker1 Is Nothing Then
                    If l_Verschaltung.StufeYStecker1.YSteckerBuchse Is Nothing OrElse l_Verschaltung.StufeYStecker1.YSteckerStecker Is Nothing Then
                        l_Verschaltung.StufeYStecker1 = Nothing
                        Exit Sub
                    End If
                End If

                If l_AnzahlDerParallelenBuchsen > 0 Then
                    ' Creates the caller's list when it was passed as Nothing; because the
                    ' parameter is ByRef, the caller sees the new list.
                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                    p_ListeVerschaltungenMitZubehoer.Add(l_Verschaltung)
                End If
            End If

        ElseIf p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count > 1 Then

            ' Gives the number of terminals assigned to each tracker for this design variant. In
            ' the loops below, index k of this array is paired with terminal entry k of the input
            ' wiring, which supplies that tracker's strings.
            Dim l_Anschlussklemmen As Integer() = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)

            Dim l_Flag_TechnischMoeglicheStringAnzahl As Boolean = True
            'Anzahl Test: die vorgesehene Anzahl der MPPt muss unterhalb der Anzahl der möglichen Anschlussklemmen liegen.
            For l_KlemmIndex = 0 To l_Anschlussklemmen.GetLength(0) - 1
                If p_AuslegungCancel.Cancel Then Exit Sub
                ' A tracker with n terminals can hold at most 2n strings. For example, 5 strings
                ' on a tracker with 2 terminals need Ceiling(2.5) = 3 terminals, which ends the
                ' method.
                If Math.Ceiling(p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).AnzahlStrings / 2) > l_Anschlussklemmen(l_KlemmIndex) Then
                    l_Flag_TechnischMoeglicheStringAnzahl = False
                    Exit Sub
                End If
                If p_AuslegungCancel.Cancel Then Exit Sub
            Next

            ' The flag is only cleared right before exiting, so reaching this point means every
            ' tracker passed the check.
            If l_Flag_TechnischMoeglicheStringAnzahl Then

                Dim l_Verschaltung As New Verschaltung 'Schaltgruppe

                l_Verschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                l_Verschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter

                ' A missing module is filled inside the loop below from the first tracker whose
                ' terminal provides one.
                l_Verschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                l_Verschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                l_Verschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                If l_Verschaltung.ArrAnschlussklemmen Is Nothing Then
                    l_Verschaltung.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                End If

                ' A running slot index across all trackers: tracker 0 uses slots 0 to n0-1,
                ' tracker 1 continues at n0, and so on.
                Dim l_AnzahlParallelerBuchsenIndex As Integer = 0
                Dim l_AnzahlDerParallelenBuchsen As Integer = 0
                l_ListeVon_Verschalten = New List(Of Integer)

                For l_KlemmIndex As Integer = 0 To l_Anschlussklemmen.GetLength(0) - 1
                    If p_AuslegungCancel.Cancel Then Exit Sub
                    ' Each tracker keeps its own inclination, orientation, wiring index and
                    ' module, taken from the input terminal with the tracker's index.
                    Dim l_Neigung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).Neigung
                    Dim l_Ausrichtung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).Ausrichtung
                    l_Inet_Verschaltungs_Index = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).InterneVerschaltungsIndex
                    l_PVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).PVModul

                    If l_Verschaltung.PVModul Is Nothing Then l_Verschaltung.PVModul = l_PVModul

                    ' The string count of this tracker, which is consumed as its terminals are
                    ' filled.
                    Dim l_AnzahlString As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).AnzahlStrings

                    ' For the Tripower variant, when the tracker has at least as many terminals as
                    ' strings, each string gets its own terminal and no Y connector is counted.
                    ' For example, 3 strings on 4 terminals gives 1, 1, 1, 0 and adds no paired
                    ' terminal.
                    If l_AnzahlString <= l_Anschlussklemmen(l_KlemmIndex) AndAlso l_AnzahlString > 0 AndAlso p_AuslegungsVariante = Galnelio.Auslegung.Enum.AuslegungsVariante.Tripower Then
                        For i = 0 To l_Anschlussklemmen(l_KlemmIndex) - 1
                            If l_AnzahlString > 0 Then
                                l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), l_AnzahlParallelerBuchsenIndex, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).AnzahlModuleProString, 1, l_KlemmIndex, l_Inet_Verschaltungs_Index, l_Neigung, l_Ausrichtung, l_PVModul)
                                l_AnzahlString = l_AnzahlString - 1
                                l_ListeVon_Verschalten.Add(1)
                            Else
                                ' Empty slots here keep the modules-per-string value but carry
                                ' zero strings.
                                l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), l_AnzahlParallelerBuchsenIndex, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).AnzahlModuleProString, 0, l_KlemmIndex, l_Inet_Verschaltungs_Index, l_Neigung, l_Ausrichtung, l_PVModul)
                                l_AnzahlString = 0
                                l_ListeVon_Verschalten.Add(0)
                            End If

                            l_AnzahlParallelerBuchsenIndex = l_AnzahlParallelerBuchsenIndex + 1
                        Next
                    Else
                        ' Otherwise the tracker is filled as in the single-tracker case, with two
                        ' strings per terminal while two remain. For example, 3 strings on 2
                        ' terminals gives 2 and 1, with one paired terminal and flags 1, 1. For a
                        ' non-Tripower variant, 3 strings on 4 terminals gives 2, 1, 0, 0.
                        For l_KlemmAnzahlDerString = 0 To l_Anschlussklemmen(l_KlemmIndex) - 1
                            If p_AuslegungCancel.Cancel Then Exit Sub
                            If l_AnzahlString > 0 Then
                                If l_AnzahlString > 1 Then
                                    l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), l_AnzahlParallelerBuchsenIndex, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).AnzahlModuleProString, 2, l_KlemmIndex, l_Inet_Verschaltungs_Index, l_Neigung, l_Ausrichtung, l_PVModul)
                                    l_AnzahlString = l_AnzahlString - 2
                                    l_AnzahlDerParallelenBuchsen = l_AnzahlDerParallelenBuchsen + 1
                                    l_ListeVon_Verschalten.Add(1)
                                Else
                                    l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), l_AnzahlParallelerBuchsenIndex, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_KlemmIndex).AnzahlModuleProString, 1, l_KlemmIndex, l_Inet_Verschaltungs_Index, l_Neigung, l_Ausrichtung, l_PVModul)
                                    l_AnzahlString = l_AnzahlString - 1
                                    l_ListeVon_Verschalten.Add(1)
                                End If
                            Else
                                ' An empty slot has zero modules and zero strings but is still
                                ' tagged with the tracker index.
                                l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), l_AnzahlParallelerBuchsenIndex, 0, 0, l_KlemmIndex, l_Inet_Verschaltungs_Index, l_Neigung, l_Ausrichtung, l_PVModul)
                                l_ListeVon_Verschalten.Add(0)
                            End If
                            ' The slot index advances across the whole inverter rather than per
                            ' tracker, so slot numbers do not repeat between trackers.
                            l_AnzahlParallelerBuchsenIndex = l_AnzahlParallelerBuchsenIndex + 1
                            If p_AuslegungCancel.Cancel Then Exit Sub
                        Next
                    End If
                    If p_AuslegungCancel.Cancel Then Exit Sub
                Next


                ' The module was set either before the loop or from the first tracker terminal
                ' that had one.
                l_DCAnschluss = l_Verschaltung.PVModul.TypDCAnschluss

                ' Y connectors are looked up only when some tracker has a paired terminal. A
                ' layout with at most one string per terminal everywhere keeps no stage and is not
                ' added below.
                If l_AnzahlDerParallelenBuchsen > 0 Then
                    l_Verschaltung.StufeYStecker1 = New Stufe.YStecker(getYStecker(l_DCAnschluss, Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, _
                                                                                    l_Verschaltung.Wechselrichter, l_Verschaltung.PVModul, 1, p_Chance, _
                                                                                    p_getYStecker), _
                                                                    getYStecker(l_DCAnschluss, Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, _
                                                                                    l_Verschaltung.Wechselrichter, l_Verschaltung.PVModul, 1, p_Chance, _
                                                                                    p_getYStecker), _
                                                                    l_AnzahlDerParallelenBuchsen, _
                                                                    l_ListeVon_Verschalten)
                Else
                    l_Verschaltung.StufeYStecker1 = Nothing
                End If

                ' A stage with a missing plug or socket is dropped, and the method ends without
                ' adding anything.
                If Not l_Verschaltung.StufeYStecker1 Is Nothing Then
                    If l_Verschaltung.StufeYStecker1.YSteckerBuchse Is Nothing OrElse l_Verschaltung.StufeYStecker1.YSteckerStecker Is Nothing Then
                        l_Verschaltung.StufeYStecker1 = Nothing
                        Exit Sub
                    End If
                End If

                ' Only layouts that use at least one Y pair reach the caller's list.
                If l_AnzahlDerParallelenBuchsen > 0 Then
                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                    p_ListeVerschaltungenMitZubehoer.Add(l_Verschaltung)
                End If


            End If

        End If

    End Sub

#End Region

End Class
End Namespace
