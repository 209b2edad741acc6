' Builds one variant of a given inverter wiring that carries module distributors and two cascaded
' stages of Y-branch connectors. It appends that variant to the caller's list only when a
' distributor and both connector stages, each with plug and socket, are found. With a single MPPT
' tracker, the total string count is spread evenly over all inverter terminals, trying the fewest
' terminals first. With several trackers, each tracker's strings are spread over that tracker's
' own terminals, again trying the narrowest split first until a distributor fits. Both paths turn
' every terminal's string count into stage-1 and stage-2 connector counts with the same
' quotient-and-remainder rule, and collect per-terminal lists that are handed to the connector
' stages and to the distributor stage. The cancel flag is polled throughout, and because appending
' is the last step, an abort leaves the caller's list as it was.
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Typ

Namespace [Module]
    Partial Public Class Zubehoer
        ''' <summary>
        ''' Stufeklasse: Modulverteiler und ModulverteilerStufe 1
        ''' </summary>
        Public Sub SetzteEinstufigeModulVerteilerUndZweistufigenYstecker(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), _
                                                            ByVal p_TechnischMoeglicheVerschaltung As Verschaltung, _
                                                            ByVal p_ListeVonModulverteilern As List(Of [Interface].Elektrik.IModulverteiler), _
                                                            ByVal p_ListeVonVerbindern As List(Of [Interface].Elektrik.IVerbindung), _
                                                            ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, _
                                                            ByVal p_getModulverteiler As Suche.ModulverteilerSuche, _
                                                            ByVal p_getYStecker As Suche.YSteckerSuche, _
                                                            ByVal p_Chance As Integer, _
                                                            ByVal p_AuslegungCancel As auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

            ' Without any distributor or connector candidate, no configuration could pass the
            ' final acceptance check, so the method returns before building anything and the
            ' caller's list stays untouched.
            If p_ListeVonModulverteilern Is Nothing Then Exit Sub
            If p_ListeVonModulverteilern.Count = 0 Then Exit Sub
            If p_ListeVonVerbindern Is Nothing Then Exit Sub
            If p_ListeVonVerbindern.Count = 0 Then Exit Sub
            ' Cancellation is checked here and again inside every loop. Since the result is only
            ' appended at the very end, leaving early never adds a half-built wiring.
            If p_AuslegungCancel.Cancel = True Then Exit Sub

            ' The three lists collect per-terminal values in the order terminals are handled: the
            ' stage-1 value, the stage-2 value, and 1 or 0 for whether the terminal gets a
            ' distributor. They are passed as built to the two Y-connector stages and to the
            ' distributor stage.
            Dim StringProModulverteiler As New List(Of Integer)
            Dim StringProModulverteiler2Stufig As New List(Of Integer)
            Dim AnzahlListModulverteiler As New List(Of Integer)

            ' Holds the inverter's total terminal count in the single-tracker path and bounds both
            ' loops there.
            Dim TypAnchluessePro3AC As Integer
            Dim AnzahlStrings As Integer
            Dim AnzahlModulverteiler As Integer
            Dim AnzahlModulverteilerJeAnschluss As Integer
            Dim Typ As Anschluss
            Dim VerschaltungsIndex As Integer
            Dim Ausrichtung As Double
            Dim Neigung As Double
            Dim PVModul As [Interface].Elektrik.IPVModul

            ' Counts the terminals that received strings in the multi-tracker path and becomes the
            ' stage-1 distributor count there; AnzahlModulverteiler plays the same role in the
            ' single-tracker path.
            Dim AnzahlMVproStringStufe1 As Integer
            Dim AnzahlStringsUebrig As Integer
            Dim ModulverteilerNeu As [Interface].Elektrik.IModulverteiler

            ' Running totals of stage-1 and stage-2 Y-connectors over all terminals; both must end
            ' above zero for the wiring to be accepted.
            Dim AnzahlYStecker1 As Integer
            Dim AnzahlYStecker2 As Integer

            Dim AnzahlModuleProString As Integer

            Dim VerschaltungMitZubehoer As Verschaltung

            ' With exactly one tracker, the total can be re-split freely across all inverter
            ' terminals; otherwise each tracker's strings stay on the terminals assigned to that
            ' tracker.
            If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then   'Wenn nur ein MPPTracker vorhanden ist 

                ' Starts as the total string count and shrinks as terminals are filled. It reaches
                ' zero in the filling loop, because ceil(total / m) per terminal over all
                ' terminals always covers the total when m is at most the terminal count.
                AnzahlStringsUebrig = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge
                AnzahlModuleProString = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen(0).AnzahlModuleProString
                ' Die gesamte Anzahl der Anschlüsse des Wechselrichters
                TypAnchluessePro3AC = p_TechnischMoeglicheVerschaltung.Wechselrichter.getAnzahlAnschlussklemmen
                ' The new wiring copies inverter, module, symmetry, power factor and peak power
                ' from the input, but gets its own terminal list, which the loop below fills.
                VerschaltungMitZubehoer = New Verschaltung

                'Werte der alten Verschaltung übernehmen (ausser ArrAnschlusseklemmen)
                Neigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
                ' Orientation, internal index and module of the first original terminal are
                ' written to every new terminal below, including the empty ones.
                Ausrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
                VerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
                PVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

                VerschaltungMitZubehoer.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                ' If the input wiring has no module of its own, the first terminal's module is
                ' used; the connector search further down reads its DC connector type from this
                ' module.
                If VerschaltungMitZubehoer.PVModul Is Nothing Then
                    VerschaltungMitZubehoer.PVModul = PVModul
                End If
                VerschaltungMitZubehoer.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                VerschaltungMitZubehoer.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                VerschaltungMitZubehoer.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                VerschaltungMitZubehoer.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                ' A fresh Verschaltung may or may not come with a terminal list, so one is created
                ' only when it is missing.
                If VerschaltungMitZubehoer.ArrAnschlussklemmen Is Nothing Then
                    VerschaltungMitZubehoer.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                End If
                AnzahlModulverteiler = 0
                ModulverteilerNeu = Nothing

                AnzahlYStecker2 = 0
                AnzahlYStecker1 = 0


                ' m is the number of terminals the strings are spread over, tried from 1 upward.
                ' The first m for which a distributor is found is used, and the loop ends through
                ' Exit For. If no m succeeds, ModulverteilerNeu stays Nothing and the final check
                ' rejects the wiring.
                For m As Integer = 1 To TypAnchluessePro3AC
                    'Durchsuchen der Liste der verfügbaren Modulverteiler nach dem größten technisch erreichbaren SährungsModulverteikler und 
                    'übergabe der Anzahl der Strings, die an diesem Modulverteiler angeschlossenwerden müssen.
                    If p_AuslegungCancel.Cancel = True Then Exit Sub
                    ' Strings per used terminal, rounded up. Example with 10 strings: m = 1 gives
                    ' 10 per terminal, m = 2 gives 5, m = 3 gives 4.
                    AnzahlStrings = Math.Ceiling(AnzahlStringsUebrig / m)

                    ' Distributors needed at one terminal, counting four strings per distributor:
                    ' 10 strings need 3, 5 strings need 2.
                    AnzahlModulverteilerJeAnschluss = Math.Ceiling(AnzahlStrings / 4)

                    ' The search gets the per-terminal distributor count, the strings per
                    ' terminal, the maximum modules per string and stage 1. A Nothing result means
                    ' this split has no fitting distributor, and the next, wider split is tried.
                    ModulverteilerNeu = Suche.getModulverteiler(AnzahlModulverteilerJeAnschluss, p_ListeVonModulverteilern, VerschaltungMitZubehoer.Wechselrichter, VerschaltungMitZubehoer.PVModul, AnzahlStrings, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, 1, False, p_Chance, p_getModulverteiler)

                    If Not ModulverteilerNeu Is Nothing Then

                        'Die Anschlüsse des Wechselrichters (Anzahl: TypAnchluesse3AC) werden durchlaufen, um zu sehen, 
                        'ob jeweils mehr Strings als nur die des letzten Modulverteilers angeschlossen werden müssen. 
                        'Wenn nicht, werden die Strings verteilt.

                        For x As Integer = 0 To TypAnchluessePro3AC - 1
                            If p_AuslegungCancel.Cancel = True Then Exit Sub
                            ' Every inverter terminal is visited once. Terminals get AnzahlStrings
                            ' each while enough remain, the next one gets whatever is left, and
                            ' later ones stay empty. Example with 10 strings on 3 terminals at m =
                            ' 2: the terminals get 5, 5 and 0.
                            If AnzahlStringsUebrig >= AnzahlStrings AndAlso AnzahlStringsUebrig > 0 Then
                                ' For n = 4q + r strings: remainder 0 or 1 adds 2q stage-2 and q
                                ' stage-1 connectors, remainder 2 adds 2q + 1 and q, and remainder
                                ' 3 adds 2q + 2 and q + 1. The lists receive the stage-1 and
                                ' stage-2 counts the same way. Example: 7 strings (q = 1, r = 3)
                                ' add 4 stage-2 and 2 stage-1 connectors and list values 2 and 4.
                                Dim RestStrings As Integer = AnzahlStrings Mod 4
                                ' Below four strings, the 3 and 2 cases set the counts directly. 3
                                ' strings need one connector in each stage; 2 strings need only a
                                ' stage-2 connector. A configuration whose terminals all carry 2
                                ' strings therefore leaves the stage-1 total at zero and is
                                ' rejected later.
                                If AnzahlStrings < 4 Then
                                    If AnzahlStrings = 3 Then 'Anzahl String pro Anschluss = 3
                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                        AnzahlYStecker1 = AnzahlYStecker1 + 1
                                        StringProModulverteiler.Add(1)
                                        StringProModulverteiler2Stufig.Add(1)
                                    ElseIf AnzahlStrings = 2 Then 'Anzahl String pro Anschluss = 2
                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                        StringProModulverteiler.Add(0)
                                        StringProModulverteiler2Stufig.Add(1)
                                    End If
                                ElseIf RestStrings = 0 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor(AnzahlStrings / 2))
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor(AnzahlStrings / 4))
                                    StringProModulverteiler.Add(CInt(Math.Ceiling(AnzahlStrings / 4)))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling(AnzahlStrings / 2)))
                                ElseIf RestStrings = 1 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 2))
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 4))
                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 4)))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 2)))
                                ElseIf RestStrings = 2 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 2) + 1)
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 4))
                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 4)))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 2) + 1))
                                ElseIf RestStrings = 3 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 2) + 2)
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 4) + 1)
                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 4) + 1))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 2) + 2))
                                End If

                                ' The terminal at index x is written with the full per-terminal
                                ' string count and tracker index 0; the modules per string come
                                ' from the first original terminal.
                                VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(TypAnchluessePro3AC, x, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlModuleProString, AnzahlStrings, 0, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                AnzahlStringsUebrig = AnzahlStringsUebrig - AnzahlStrings
                                ' Each filled terminal adds one distributor and a 1 to the
                                ' distributor-per-terminal list.
                                AnzahlModulverteiler = AnzahlModulverteiler + 1
                                AnzahlListModulverteiler.Add(1)

                            ElseIf AnzahlStringsUebrig < AnzahlStrings AndAlso AnzahlStringsUebrig > 0 Then  'Modulverteiler verteilen, wenn weniger Strings übrig sind als pro Anschluss vorgesehen.
                                ' The partly filled terminal takes only the remaining strings and
                                ' applies the same quotient-and-remainder rule to that smaller
                                ' count. Example: 10 strings at 4 per terminal leave 2 for the
                                ' third terminal, which adds one stage-2 connector and list values
                                ' 0 and 1.
                                Dim RestStrings As Integer = AnzahlStringsUebrig Mod 4
                                If AnzahlStringsUebrig < 4 Then
                                    If AnzahlStringsUebrig = 3 Then 'Anzahl String pro Anschluss = 3
                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                        AnzahlYStecker1 = AnzahlYStecker1 + 1
                                        StringProModulverteiler.Add(1)
                                        StringProModulverteiler2Stufig.Add(1)
                                    ElseIf AnzahlStringsUebrig = 2 Then 'Anzahl String pro Anschluss = 2
                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                        StringProModulverteiler.Add(0)
                                        StringProModulverteiler2Stufig.Add(1)
                                    End If
                                ElseIf RestStrings = 0 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor(AnzahlStringsUebrig / 2))
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor(AnzahlStringsUebrig / 4))
                                    StringProModulverteiler.Add(CInt(Math.Ceiling(AnzahlStringsUebrig / 4)))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling(AnzahlStringsUebrig / 2)))
                                ElseIf RestStrings = 1 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStringsUebrig - RestStrings) / 2))
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStringsUebrig - RestStrings) / 4))
                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStringsUebrig - RestStrings) / 4)))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStringsUebrig - RestStrings) / 2)))
                                ElseIf RestStrings = 2 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStringsUebrig - RestStrings) / 2) + 1)
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStringsUebrig - RestStrings) / 4))
                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStringsUebrig - RestStrings) / 4)))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStringsUebrig - RestStrings) / 2) + 1))
                                ElseIf RestStrings = 3 Then
                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStringsUebrig - RestStrings) / 2) + 2)
                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStringsUebrig - RestStrings) / 4) + 1)
                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStringsUebrig - RestStrings) / 4) + 1))
                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStringsUebrig - RestStrings) / 2) + 2))
                                End If

                                VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(TypAnchluessePro3AC, x, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlModuleProString, AnzahlStringsUebrig, 0, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                ' Subtracting the remainder from itself sets it to zero, so every
                                ' later terminal takes the empty branch.
                                AnzahlStringsUebrig = AnzahlStringsUebrig - AnzahlStringsUebrig
                                AnzahlModulverteiler = AnzahlModulverteiler + 1
                                AnzahlListModulverteiler.Add(1)

                            ElseIf AnzahlStringsUebrig = 0 Then
                                'Wenn keine weiteren Strings angeschlossen werden müssen, werden die übrigen Anschlüsse ohne Modulverteiler und Strings erzeugt.
                                VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(TypAnchluessePro3AC, x, 0, 0, 0, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                ' Empty terminals still add a zero to each list, so list positions
                                ' keep following terminal order.
                                StringProModulverteiler.Add(0)
                                StringProModulverteiler2Stufig.Add(0)
                                AnzahlListModulverteiler.Add(0)
                            End If
                            If p_AuslegungCancel.Cancel = True Then Exit Sub
                        Next
                        ' After one successful split every terminal has been written, so no wider
                        ' split is tried.
                        Exit For
                    Else
                        If p_AuslegungCancel.Cancel = True Then Exit Sub
                    End If
                Next


                ' The module's DC connector type drives the Y-connector search. Each stage
                ' searches once for the plug variant and once for the socket variant, passing
                ' stage 1 or 2; the accumulated count and per-terminal list go to the stage
                ' object.
                Typ = VerschaltungMitZubehoer.PVModul.TypDCAnschluss
                'Ystecker für die erste Verteilerstufe, also die Anzahl der Ystecker setzen
                VerschaltungMitZubehoer.StufeYStecker1 = New Auslegung.Stufe.YStecker(Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, VerschaltungMitZubehoer.Wechselrichter, VerschaltungMitZubehoer.PVModul, 1, p_Chance, p_getYStecker), Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, VerschaltungMitZubehoer.Wechselrichter, VerschaltungMitZubehoer.PVModul, 1, p_Chance, p_getYStecker), AnzahlYStecker1, StringProModulverteiler)
                ' Stage 2 uses the stage-2 totals and list. It is built even when the stage-1
                ' search found nothing, because acceptance is decided only afterwards.
                VerschaltungMitZubehoer.StufeYStecker2 = New Auslegung.Stufe.YStecker(Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, VerschaltungMitZubehoer.Wechselrichter, VerschaltungMitZubehoer.PVModul, 2, p_Chance, p_getYStecker), Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, VerschaltungMitZubehoer.Wechselrichter, VerschaltungMitZubehoer.PVModul, 2, p_Chance, p_getYStecker), AnzahlYStecker2, StringProModulverteiler2Stufig)

                'Verschaltung nur übernehmen, wenn die Ystecker vorhanden sind. 
                'Das Ziel dabei ist, dass die Verschaltung mit einer Stufe, wenn keine Ystecker dafür vorhanden sind, zu eliminieren. 
                If Not ModulverteilerNeu Is Nothing AndAlso Not VerschaltungMitZubehoer.StufeYStecker1 Is Nothing AndAlso Not VerschaltungMitZubehoer.StufeYStecker1.YSteckerBuchse Is Nothing AndAlso Not VerschaltungMitZubehoer.StufeYStecker1.YSteckerStecker Is Nothing AndAlso AnzahlYStecker1 > 0 AndAlso AnzahlModulverteiler > 0 AndAlso Not VerschaltungMitZubehoer.StufeYStecker2 Is Nothing AndAlso Not VerschaltungMitZubehoer.StufeYStecker2.YSteckerBuchse Is Nothing AndAlso Not VerschaltungMitZubehoer.StufeYStecker2.YSteckerStecker Is Nothing AndAlso AnzahlYStecker2 > 0 Then
                    ' Reached only with a distributor found, plug and socket present in both
                    ' stages, and all three counts positive. The distributor stage stores the
                    ' chosen type, how many are used, and which terminals get one.
                    VerschaltungMitZubehoer.ModulverteilerStufe1 = New Auslegung.Stufe.Modulverteiler(ModulverteilerNeu, AnzahlModulverteiler)
                    VerschaltungMitZubehoer.ModulverteilerStufe1.AnzahlList = AnzahlListModulverteiler

                    ' The list parameter is ByRef, so a list created here replaces the caller's
                    ' Nothing; each call appends at most one wiring.
                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                        p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                    End If
                    p_ListeVerschaltungenMitZubehoer.Add(VerschaltungMitZubehoer)
                End If
            Else

                Dim AnzahlAnschlussklemmenProMPPT() As Integer
                ' Holds one entry per tracker: how many inverter terminals belong to it. The
                ' entries drive both the tracker loop and the per-tracker terminal loops, while
                ' the original terminal at index MPPT supplies that tracker's strings.
                AnzahlAnschlussklemmenProMPPT = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)
                ' The flag is set to True right here, so the block below always runs.
                Dim InKlammernForToolUpDate As Boolean = True

                If InKlammernForToolUpDate = True Then

                    ' Here the module is taken from the input wiring first and is filled from a
                    ' tracker's terminal inside the loop only if still missing.
                    Dim VerschaltungAnlageMitZubehoer As New Verschaltung
                    Dim AnschlussklemmeMitZubehoer As Integer
                    Dim ModulverteilerStufe As [Interface].Elektrik.IModulverteiler
                    Dim AnzahlStringsStufe2 As Integer
                    Dim AnzahlModulverteilerStufe1 As Integer

                    VerschaltungAnlageMitZubehoer.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                    VerschaltungAnlageMitZubehoer.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                    VerschaltungAnlageMitZubehoer.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                    VerschaltungAnlageMitZubehoer.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                    VerschaltungAnlageMitZubehoer.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt

                    If VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen Is Nothing Then
                        VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen = New Galnelio.Auslegung.Anschlussklemme.DataList
                    End If

                    ' Running index of the next inverter terminal across all trackers, so the
                    ' second tracker's terminals follow the first tracker's.
                    AnschlussklemmeMitZubehoer = 0
                    ModulverteilerStufe = Nothing
                    AnzahlMVproStringStufe1 = 0
                    AnzahlYStecker1 = 0
                    AnzahlYStecker2 = 0
                    ' The two maxima start at Integer.MinValue so that the first successful split
                    ' always raises them; they size the single distributor search after the loop.
                    Dim AnzahlModulverteiler2stufig As Integer = Integer.MinValue
                    Dim AnzahlModulverteiler1Stufig As Integer = Integer.MinValue
                    Dim AnzahlModuleProString2Stufig As Integer = Integer.MinValue


                    ' Trackers are handled in order; each tracker's string count, orientation,
                    ' index and module come from the original terminal at the tracker's own index.
                    For MPPT As Integer = 0 To AnzahlAnschlussklemmenProMPPT.GetLength(0) - 1

                        If p_AuslegungCancel.Cancel = True Then Exit Sub
                        AnzahlStrings = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlStrings
                        Neigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).Neigung
                        Ausrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).Ausrichtung
                        VerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).InterneVerschaltungsIndex
                        PVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).PVModul

                        If VerschaltungAnlageMitZubehoer.PVModul Is Nothing Then
                            VerschaltungAnlageMitZubehoer.PVModul = PVModul
                        End If
                        ' For the Tripower variant, a tracker with no more strings than terminals
                        ' needs no distributor. Each string gets its own terminal, the rest stay
                        ' empty, and every terminal adds zeros to the three lists. Example: 2
                        ' strings on a 3-terminal tracker give terminals with 1, 1 and 0 strings.
                        If AnzahlStrings <= AnzahlAnschlussklemmenProMPPT(MPPT) AndAlso AnzahlStrings > 0 AndAlso p_AuslegungsVariante = AuslegungsVariante.Tripower Then
                            'Wenn die Anzahl der Strings nicht größer ist als die Anzahl der Anschlüsse, wird je Anschluss ein String angeschlossen und die nicht benötigten Anschlüsse werden geleert.

                            For x As Integer = 0 To AnzahlAnschlussklemmenProMPPT(MPPT) - 1
                                If AnzahlStrings > 0 Then
                                    VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(p_TechnischMoeglicheVerschaltung.Wechselrichter.getAnzahlAnschlussklemmen, AnschlussklemmeMitZubehoer, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString, 1, MPPT, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                    AnzahlStrings = AnzahlStrings - 1
                                    StringProModulverteiler.Add(0)
                                    StringProModulverteiler2Stufig.Add(0)
                                    AnzahlListModulverteiler.Add(0)
                                Else
                                    VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(p_TechnischMoeglicheVerschaltung.Wechselrichter.getAnzahlAnschlussklemmen, AnschlussklemmeMitZubehoer, 0, 0, MPPT, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                    AnzahlStrings = 0
                                    StringProModulverteiler.Add(0)
                                    StringProModulverteiler2Stufig.Add(0)
                                    AnzahlListModulverteiler.Add(0)
                                End If
                                AnschlussklemmeMitZubehoer = AnschlussklemmeMitZubehoer + 1


                            Next
                        Else
                            Dim maxzspaltenWert As Integer = 0
                            Dim maxzspaltenStringWert As Integer = 0
                            For i As Integer = 0 To AnzahlAnschlussklemmenProMPPT.GetLength(0) - 1
                                If maxzspaltenWert < p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlStrings Then
                                    maxzspaltenWert = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlStrings
                                End If
                                If maxzspaltenStringWert < p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString Then
                                    maxzspaltenStringWert = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString
                                End If
                            Next

                            ' Iteration j tries spreading the tracker's strings over j + 1
                            ' terminals, narrowest first. A failed search writes nothing and uses
                            ' no terminal. The first success fills up to j + 1 terminals and
                            ' zeroes the string count, so each later iteration writes one empty
                            ' terminal. Example: on a 3-terminal tracker, failing at j = 0 and
                            ' succeeding at j = 1 gives two filled terminals and one empty one. If
                            ' no split succeeds, none of the tracker's terminals is written.
                            For ModulverteilerProMPPT As Integer = 0 To AnzahlAnschlussklemmenProMPPT(MPPT) - 1 'je AnschlussklemmenZuweisungProMPPT mal
                                If p_AuslegungCancel.Cancel = True Then Exit Sub

                                AnzahlStringsStufe2 = Math.Ceiling(AnzahlStrings / (ModulverteilerProMPPT + 1)) ' --> 13 / (0 + 1) = 13     |      13 / (1 + 1) = 7    |   13 / (2+1) = 5
                                ' Stage-1 distributors needed at one terminal, counting two
                                ' strings per distributor here.
                                AnzahlModulverteilerStufe1 = Math.Ceiling(AnzahlStringsStufe2 / 2) '--> 13 / 2 = 7    |     7


                                ' With no strings left the search is skipped, which routes the
                                ' iteration to the empty-terminal branch below.
                                If AnzahlStrings > 0 Then
                                    ' This per-split search only decides whether the split is
                                    ' feasible and records its sizes; the distributor that is
                                    ' stored comes from the later search that uses the maxima over
                                    ' all trackers.
                                    ModulverteilerStufe = Suche.getModulverteiler(AnzahlModulverteilerStufe1, p_ListeVonModulverteilern, VerschaltungAnlageMitZubehoer.Wechselrichter, VerschaltungAnlageMitZubehoer.PVModul, AnzahlStringsStufe2, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, 1, False, p_Chance, p_getModulverteiler)
                                Else
                                    ModulverteilerStufe = Nothing
                                End If


                                If Not ModulverteilerStufe Is Nothing Then
                                    '(8) --> alte und neue gefundene Anschlussklemme vergleichen + anzahl anpassen + AnzahlMVproStringStufe zusammenzählen
                                    If AnzahlStrings > 0 Then
                                        ' Only splits with a matching distributor raise the maxima
                                        ' for the final distributor search.
                                        If AnzahlModulverteiler2stufig < AnzahlStringsStufe2 Then
                                            AnzahlModulverteiler2stufig = AnzahlStringsStufe2
                                        End If
                                        If AnzahlModulverteiler1Stufig < AnzahlModulverteilerStufe1 Then
                                            AnzahlModulverteiler1Stufig = AnzahlModulverteilerStufe1
                                        End If
                                        ' Fills up to j + 1 consecutive terminals starting at the
                                        ' running index. Each takes AnzahlStringsStufe2 strings
                                        ' while that many remain, and the remainder goes to the
                                        ' next one. Example with 13 strings at j = 1: 7, then 6.
                                        For x As Integer = 0 To ModulverteilerProMPPT
                                            If p_AuslegungCancel.Cancel = True Then Exit Sub

                                            If AnzahlStrings >= AnzahlStringsStufe2 AndAlso AnzahlStrings > 0 Then
                                                ' Same quotient-and-remainder rule as in the
                                                ' single-tracker path. 7 strings give 4 stage-2 and
                                                ' 2 stage-1 connectors with list values 2 and 4. 6
                                                ' strings (q = 1, r = 2) give 3 stage-2 and 1
                                                ' stage-1 connectors with list values 1 and 3.
                                                Dim RestStrings As Integer = AnzahlStringsStufe2 Mod 4
                                                If AnzahlStringsStufe2 < 4 Then
                                                    If AnzahlStringsStufe2 = 3 Then 'Anzahl String pro Anschluss = 3
                                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                                        AnzahlYStecker1 = AnzahlYStecker1 + 1
                                                        StringProModulverteiler.Add(1)
                                                        StringProModulverteiler2Stufig.Add(1)
                                                    ElseIf AnzahlStringsStufe2 = 2 Then 'Anzahl String pro Anschluss = 2
                                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                                        StringProModulverteiler.Add(0)
                                                        StringProModulverteiler2Stufig.Add(1)
                                                    End If
                                                ElseIf RestStrings = 0 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor(AnzahlStringsStufe2 / 2))
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor(AnzahlStringsStufe2 / 4))
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling(AnzahlStringsStufe2 / 4)))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling(AnzahlStringsStufe2 / 2)))
                                                ElseIf RestStrings = 1 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStringsStufe2 - RestStrings) / 2))
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStringsStufe2 - RestStrings) / 4))
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStringsStufe2 - RestStrings) / 4)))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStringsStufe2 - RestStrings) / 2)))
                                                ElseIf RestStrings = 2 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStringsStufe2 - RestStrings) / 2) + 1)
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStringsStufe2 - RestStrings) / 4))
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStringsStufe2 - RestStrings) / 4)))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStringsStufe2 - RestStrings) / 2) + 1))
                                                ElseIf RestStrings = 3 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStringsStufe2 - RestStrings) / 2) + 2)
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStringsStufe2 - RestStrings) / 4) + 1)
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStringsStufe2 - RestStrings) / 4) + 1))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStringsStufe2 - RestStrings) / 2) + 2))
                                                End If

                                                ' The terminal is written with the tracker index
                                                ' MPPT and the modules per string of that tracker's
                                                ' original terminal.
                                                VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(p_TechnischMoeglicheVerschaltung.Wechselrichter.getAnzahlAnschlussklemmen, AnschlussklemmeMitZubehoer, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString, AnzahlStringsStufe2, MPPT, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                                If AnzahlModuleProString2Stufig < p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString Then
                                                    AnzahlModuleProString2Stufig = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString
                                                End If

                                                AnzahlStrings = AnzahlStrings - AnzahlStringsStufe2
                                                ' Counts filled terminals across all trackers; the
                                                ' total becomes the stage-1 distributor count.
                                                AnzahlMVproStringStufe1 = AnzahlMVproStringStufe1 + 1
                                                AnzahlListModulverteiler.Add(1)

                                            ElseIf AnzahlStrings < AnzahlStringsStufe2 AndAlso AnzahlStrings > 0 Then  'Modulverteiler verteilen, wenn weniger Strings übrig sind als pro Anschluss vorgesehen.
                                                ' The remainder terminal applies the same rule to
                                                ' what is left, and afterwards the tracker's count
                                                ' is set to zero.
                                                Dim RestStrings As Integer = AnzahlStrings Mod 4
                                                If AnzahlStrings < 4 Then
                                                    If AnzahlStrings = 3 Then 'Anzahl String pro Anschluss = 3
                                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                                        AnzahlYStecker1 = AnzahlYStecker1 + 1
                                                        StringProModulverteiler.Add(1)
                                                        StringProModulverteiler2Stufig.Add(1)
                                                    ElseIf AnzahlStrings = 2 Then 'Anzahl String pro Anschluss = 2
                                                        AnzahlYStecker2 = AnzahlYStecker2 + 1
                                                        StringProModulverteiler.Add(0)
                                                        StringProModulverteiler2Stufig.Add(1)
                                                    End If
                                                ElseIf RestStrings = 0 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor(AnzahlStrings / 2))
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor(AnzahlStrings / 4))
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling(AnzahlStrings / 4)))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling(AnzahlStrings / 2)))
                                                ElseIf RestStrings = 1 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 2))
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 4))
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 4)))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 2)))
                                                ElseIf RestStrings = 2 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 2) + 1)
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 4))
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 4)))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 2) + 1))
                                                ElseIf RestStrings = 3 Then
                                                    AnzahlYStecker2 = AnzahlYStecker2 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 2) + 2)
                                                    AnzahlYStecker1 = AnzahlYStecker1 + CInt(Math.Floor((AnzahlStrings - RestStrings) / 4) + 1)
                                                    StringProModulverteiler.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 4) + 1))
                                                    StringProModulverteiler2Stufig.Add(CInt(Math.Ceiling((AnzahlStrings - RestStrings) / 2) + 2))
                                                End If

                                                VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(p_TechnischMoeglicheVerschaltung.Wechselrichter.getAnzahlAnschlussklemmen, AnschlussklemmeMitZubehoer, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString, AnzahlStrings, MPPT, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                                If AnzahlModuleProString2Stufig < p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString Then
                                                    AnzahlModuleProString2Stufig = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(MPPT).AnzahlModuleProString
                                                End If
                                                AnzahlStrings = 0
                                                AnzahlMVproStringStufe1 = AnzahlMVproStringStufe1 + 1
                                                AnzahlListModulverteiler.Add(1)
                                            End If


                                            ' The running terminal index advances once for every
                                            ' x, whichever branch ran.
                                            AnschlussklemmeMitZubehoer = AnschlussklemmeMitZubehoer + 1
                                            If p_AuslegungCancel.Cancel = True Then Exit Sub

                                        Next
                                    End If

                                ElseIf AnzahlStrings = 0 Then
                                    ' Terminals after a successful split are written empty with
                                    ' zeros in all lists, which uses up the tracker's remaining
                                    ' terminal count.
                                    VerschaltungAnlageMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(p_TechnischMoeglicheVerschaltung.Wechselrichter.getAnzahlAnschlussklemmen, AnschlussklemmeMitZubehoer, 0, 0, MPPT, VerschaltungsIndex, Neigung, Ausrichtung, PVModul)
                                    AnschlussklemmeMitZubehoer = AnschlussklemmeMitZubehoer + 1
                                    StringProModulverteiler.Add(0)
                                    StringProModulverteiler2Stufig.Add(0)
                                    AnzahlListModulverteiler.Add(0)

                                End If
                                If p_AuslegungCancel.Cancel = True Then Exit Sub

                            Next
                        End If
                        If p_AuslegungCancel.Cancel = True Then Exit Sub

                    Next

                    ' Both stages are searched for the module's own DC connector type, as in the
                    ' single-MPPT path.
                    Typ = VerschaltungAnlageMitZubehoer.PVModul.TypDCAnschluss
                    ' The totals and lists passed to both stages cover the terminals of every
                    ' tracker in terminal order.
                    VerschaltungAnlageMitZubehoer.StufeYStecker1 = New Auslegung.Stufe.YStecker(Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, VerschaltungAnlageMitZubehoer.Wechselrichter, VerschaltungAnlageMitZubehoer.PVModul, 1, p_Chance, p_getYStecker), Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, VerschaltungAnlageMitZubehoer.Wechselrichter, VerschaltungAnlageMitZubehoer.PVModul, 1, p_Chance, p_getYStecker), AnzahlYStecker1, StringProModulverteiler)
                    VerschaltungAnlageMitZubehoer.StufeYStecker2 = New Auslegung.Stufe.YStecker(Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, VerschaltungAnlageMitZubehoer.Wechselrichter, VerschaltungAnlageMitZubehoer.PVModul, 2, p_Chance, p_getYStecker), Suche.getYStecker(Typ, Galnelio.Typ.Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, VerschaltungAnlageMitZubehoer.Wechselrichter, VerschaltungAnlageMitZubehoer.PVModul, 2, p_Chance, p_getYStecker), AnzahlYStecker2, StringProModulverteiler2Stufig)

                    ' One distributor type is searched for all trackers, sized by the largest
                    ' stage-1 count and the largest per-terminal string count of any successful
                    ' split. Example: accepted splits with 7 and 5 strings per terminal lead to a
                    ' search for 4 distributors and 7 strings.
                    ModulverteilerNeu = Suche.getModulverteiler(AnzahlModulverteiler1Stufig, p_ListeVonModulverteilern, VerschaltungAnlageMitZubehoer.Wechselrichter, VerschaltungAnlageMitZubehoer.PVModul, AnzahlModulverteiler2stufig, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, 1, False, p_Chance, p_getModulverteiler)
                    ' The wiring is accepted only with a final distributor, plug and socket in
                    ' both stages, and positive totals of stage-1 connectors, stage-2 connectors
                    ' and filled terminals; otherwise nothing is appended.
                    If Not ModulverteilerNeu Is Nothing AndAlso Not VerschaltungAnlageMitZubehoer.StufeYStecker1 Is Nothing AndAlso Not VerschaltungAnlageMitZubehoer.StufeYStecker1.YSteckerBuchse Is Nothing AndAlso Not VerschaltungAnlageMitZubehoer.StufeYStecker1.YSteckerStecker Is Nothing AndAlso AnzahlYStecker1 > 0 AndAlso AnzahlMVproStringStufe1 > 0 AndAlso Not VerschaltungAnlageMitZubehoer.StufeYStecker2 Is Nothing AndAlso Not VerschaltungAnlageMitZubehoer.StufeYStecker2.YSteckerBuchse Is Nothing AndAlso Not VerschaltungAnlageMitZubehoer.StufeYStecker2.YSteckerStecker Is Nothing AndAlso AnzahlYStecker2 > 0 Then
                        ' The stage stores the final distributor type together with the number of
                        ' filled terminals and the per-terminal 1/0 list.
                        VerschaltungAnlageMitZubehoer.ModulverteilerStufe1 = New Auslegung.Stufe.Modulverteiler(ModulverteilerNeu, AnzahlMVproStringStufe1)
                        VerschaltungAnlageMitZubehoer.ModulverteilerStufe1.AnzahlList = AnzahlListModulverteiler

                        ' Same ByRef handling as in the single-tracker path: a missing list is
                        ' created so the caller sees the appended wiring.
                        If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                            p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                        End If
                        p_ListeVerschaltungenMitZubehoer.Add(VerschaltungAnlageMitZubehoer)

                    End If
                End If
            End If
        End Sub


    End Class
End Namespace
