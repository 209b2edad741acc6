' Builds, from one technically feasible interconnection, a copy whose strings are routed through a
' single-stage module distributor, and appends that copy to the caller's list when a fitting
' distributor is found. With one MPP tracker it tries splitting all strings into 1, 2, … groups,
' asks Suche.getModulverteiler for a device with that many inputs per group and, at the first hit,
' fills the target terminals in order with full groups, a remainder and empty entries. With
' several trackers it walks each source terminal with its slot count from
' getAnschlussklemmenProMPPTVerteilung, either placing one string per slot (Tripower variant, when
' they fit) or finding the smallest split that yields a distributor, while MPPNummer numbers the
' target slots across all terminals. ListeStufenStrings gathers a 1 or 0 per written slot and
' becomes the stage's AnzahlList. The cancel flag is polled throughout, and a cancel leaves the
' caller's list unchanged.
Option Explicit On
Option Strict On

Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.Konstante
Imports Galnelio.Auslegung.Extension


Namespace [Module]
    Partial Public Class Zubehoer
        ''' <summary>
        ''' The only output is p_ListeVerschaltungenMitZubehoer, passed ByRef so that a list created
        ''' here when the caller passed Nothing reaches the caller; the source interconnection is
        ''' only read, and p_Chance and p_getModulverteiler go unchanged into every distributor
        ''' search.
        ''' </summary>
        Public Sub SetzteEinstufigeModulVerteiler(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), _
                                                  ByVal p_TechnischMoeglicheVerschaltung As Verschaltung, _
                                                  ByVal p_ListeVonModulverteilern As List(Of [Interface].Elektrik.IModulverteiler), _
                                                  ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante, _
                                                  ByVal p_getModulverteiler As Suche.ModulverteilerSuche, _
                                                  ByVal p_Chance As Integer, _
                                                  ByVal p_AuslegungCancel As Auslegung.MehrereDaecher.UebergabeParameter.AuslegungCancel)

            ' A Nothing or empty distributor list ends the method without touching the caller's
            ' list, since no distributor could be chosen.
            If p_ListeVonModulverteilern IsNot Nothing Then
                If p_ListeVonModulverteilern.Count = 0 Then
                    Exit Sub
                End If
                If p_AuslegungCancel.Cancel Then
                    Exit Sub
                End If
                ' Gets one entry per written target slot, in slot order: 1 for a slot written by a
                ' distribution step, 0 for a slot written empty.
                Dim ListeStufenStrings As New List(Of Integer)
                ' Single-tracker case: all strings of the source are pooled and split evenly over
                ' the inverter's terminals.
                If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then
                    'Es gibt nur ein MPPT-Tracker
                    Dim AnzahlStrings As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge

                    ' Despite its name this holds the module count per string of the first source
                    ' terminal; it is passed as the modules-per-string value to the search and to
                    ' each setAnschlussklemme call below.
                    Dim AnschlussklemmenProMPPT As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen(0).AnzahlModuleProString
                    ' Number of target terminals; it bounds the number of groups tried and is also
                    ' how many terminals get written once a distributor is found.
                    Dim AnzahlAnschlussklemmen = Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)

                    Dim NeueTechnischMoeglicheVerschaltung As New Verschaltung

                    Dim Neigung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
                    Dim Ausrichtung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
                    Dim InterneVerschaltungsIndex As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
                    Dim Modul As [Interface].Elektrik.IPVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

                    ' Falls back to the first source terminal's module when the interconnection
                    ' itself carries none, so the search has a module to check against.
                    NeueTechnischMoeglicheVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                    If NeueTechnischMoeglicheVerschaltung.PVModul Is Nothing Then
                        NeueTechnischMoeglicheVerschaltung.PVModul = Modul
                    End If

                    NeueTechnischMoeglicheVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                    NeueTechnischMoeglicheVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                    NeueTechnischMoeglicheVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                    NeueTechnischMoeglicheVerschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                    ' A fresh Verschaltung may come without a terminal list; one is created so
                    ' setAnschlussklemme has a target.
                    If NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                    End If

                    ' Ends up holding the group count that found a distributor; it is the count
                    ' handed to the stage object.
                    Dim TechnischMoeglicheAnschlussklemmen As Integer = 0

                    Dim ModulVerteiler As [Interface].Elektrik.IModulverteiler = Nothing
                    ' Tries 1, 2, … groups up to the terminal count, so the first hit is the split
                    ' with the fewest groups and hence the most inputs per distributor.
                    For MPPTProAnschlussklemme = 1 To AnzahlAnschlussklemmen
                        If p_AuslegungCancel.Cancel Then
                            Exit Sub
                        End If
                        ' Example: 7 strings and 3 terminals; one group asks for 7 inputs, and if
                        ' none fits, two groups ask for Ceiling(7 / 2) = 4.
                        Dim AnschlussklemmenProModulverteiler As Integer = CInt(System.Math.Ceiling(AnzahlStrings / MPPTProAnschlussklemme))

                        ' The input count is passed twice; a Nothing result means no fitting
                        ' distributor, and the loop moves on to the next group count.
                        ModulVerteiler = Suche.getModulverteiler(AnschlussklemmenProModulverteiler, _
                                    p_ListeVonModulverteilern, _
                                    NeueTechnischMoeglicheVerschaltung.Wechselrichter, _
                                    NeueTechnischMoeglicheVerschaltung.PVModul, _
                                    AnschlussklemmenProModulverteiler, _
                                    AnschlussklemmenProMPPT, _
                                    1, _
                                    False, _
                                    p_Chance, _
                                    p_getModulverteiler)

                        If ModulVerteiler IsNot Nothing Then

                            ' Every target terminal is written, not only the grouped ones.
                            ' Continuing the example with 4 per group: terminal 0 gets 4 strings
                            ' (3 left), terminal 1 gets the remaining 3, terminal 2 gets 0, and
                            ' the list becomes 1, 1, 0.
                            For Anschlussklemme As Integer = 0 To AnzahlAnschlussklemmen - 1
                                If AnzahlStrings >= AnschlussklemmenProModulverteiler Then
                                    NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(AnzahlAnschlussklemmen, Anschlussklemme, AnschlussklemmenProMPPT, AnschlussklemmenProModulverteiler, 0, InterneVerschaltungsIndex, Neigung, Ausrichtung, Modul)
                                    AnzahlStrings = AnzahlStrings - AnschlussklemmenProModulverteiler
                                    ListeStufenStrings.Add(1)
                                ElseIf AnzahlStrings < AnschlussklemmenProModulverteiler AndAlso AnzahlStrings > 0 Then
                                    NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(AnzahlAnschlussklemmen, Anschlussklemme, AnschlussklemmenProMPPT, AnzahlStrings, 0, InterneVerschaltungsIndex, Neigung, Ausrichtung, Modul)
                                    AnzahlStrings = 0
                                    ListeStufenStrings.Add(1)
                                Else
                                    ' An empty terminal is still written with zero modules per
                                    ' string and zero strings, so the DataList has an entry for
                                    ' each target terminal.
                                    NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(AnzahlAnschlussklemmen, Anschlussklemme, 0, 0, 0, InterneVerschaltungsIndex, Neigung, Ausrichtung, Modul)
                                    ListeStufenStrings.Add(0)
                                End If
                                ' Set inside the loop so it equals the group count that succeeded.
                                TechnischMoeglicheAnschlussklemmen = MPPTProAnschlussklemme

                                If p_AuslegungCancel.Cancel Then
                                    Exit Sub
                                End If
                            Next

                            ' Stops at the first fitting distributor, which ModulVerteiler keeps
                            ' for the stage; if no group count succeeds, ModulVerteiler stays
                            ' Nothing and nothing is added.
                            Exit For

                        End If
                        If p_AuslegungCancel.Cancel Then
                            Exit Sub
                        End If
                    Next

                    ' Also false when there are no target terminals, because the search loop then
                    ' never runs.
                    If ModulVerteiler IsNot Nothing Then
                        NeueTechnischMoeglicheVerschaltung.ModulverteilerStufe1 = New Auslegung.Stufe.Modulverteiler(ModulVerteiler, TechnischMoeglicheAnschlussklemmen)
                        NeueTechnischMoeglicheVerschaltung.ModulverteilerStufe1.AnzahlList = ListeStufenStrings

                        ' Creating the list here is visible to the caller through the ByRef
                        ' parameter.
                        If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                            p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                        End If
                        p_ListeVerschaltungenMitZubehoer.Add(NeueTechnischMoeglicheVerschaltung)
                    End If
                Else
                    'Es sind mehrere MPP-Tracker vorhanden.
                    Dim ArrMPPTProAnschlussklemmen As Integer() = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)

                    Dim VerteilungMoeglich As Boolean = True

                    If VerteilungMoeglich Then
                        ' Multi-tracker case: ArrMPPTProAnschlussklemmen holds, per source
                        ' terminal, how many target slots that terminal may use; the copy takes
                        ' over the same properties as in the single-tracker case.
                        Dim NeueTechnischMoeglicheVerschaltung As New Verschaltung
                        NeueTechnischMoeglicheVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                        NeueTechnischMoeglicheVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                        NeueTechnischMoeglicheVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                        NeueTechnischMoeglicheVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                        NeueTechnischMoeglicheVerschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                        If NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen Is Nothing Then
                            NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                        End If

                        ' Running target slot index across all source terminals; it advances once
                        ' per written slot and is never reset, so each terminal's slots follow the
                        ' previous terminal's.
                        Dim MPPNummer As Integer = 0
                        Dim ModulVerteiler As [Interface].Elektrik.IModulverteiler = Nothing
                        ' Counts slots filled through a distributor, plus one extra when a full
                        ' group leaves a remainder of a different size; it becomes the stage count
                        ' below.
                        Dim DeltaStrings As Integer = 0
                        ' Start at Integer.MinValue so the first candidate replaces them;
                        ' MaxStrings stays at that value when no distributor is found in any group
                        ' search.
                        Dim MaxModuleProString As Integer = Integer.MinValue
                        Dim MaxStrings As Integer = Integer.MinValue
                        Dim MaxMPPTProAnschlussklemme As Integer = Integer.MinValue
                        ' The source terminal is read at the same index as the slot-count entry,
                        ' so each entry pairs with the terminal it describes.
                        For Anschlussklemme As Integer = 0 To ArrMPPTProAnschlussklemmen.GetLength(0) - 1
                            If p_AuslegungCancel.Cancel Then
                                Exit Sub
                            End If
                            Dim Neigung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).Neigung
                            Dim Ausrichtung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).Ausrichtung
                            Dim InterneVerschaltungsIndex As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).InterneVerschaltungsIndex
                            Dim Modul As [Interface].Elektrik.IPVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).PVModul

                            If NeueTechnischMoeglicheVerschaltung.PVModul Is Nothing Then
                                NeueTechnischMoeglicheVerschaltung.PVModul = Modul
                            End If
                            ' Working count for this terminal, lowered as strings are placed.
                            Dim AnzahlStringsTEMP As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).AnzahlStrings

                            ' Tripower variant with at most one string per slot: no distributor is
                            ' needed, each slot takes one string until they run out and the rest
                            ' are written empty. Example: 2 strings, 3 slots gives 1, 1, 0;
                            ' DeltaStrings and MaxStrings stay unchanged.
                            If AnzahlStringsTEMP <= ArrMPPTProAnschlussklemmen(Anschlussklemme) AndAlso AnzahlStringsTEMP > 0 AndAlso p_AuslegungsVariante = Auslegung.[Enum].AuslegungsVariante.Tripower Then
                                For MPPTrackerProWechselrichter = 0 To ArrMPPTProAnschlussklemmen(Anschlussklemme) - 1
                                    If AnzahlStringsTEMP > 0 Then
                                        NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                            Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                            MPPNummer,
                                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).AnzahlModuleProString,
                                            1,
                                            Anschlussklemme,
                                            InterneVerschaltungsIndex,
                                            Neigung,
                                            Ausrichtung,
                                            Modul)
                                        AnzahlStringsTEMP = AnzahlStringsTEMP - 1

                                        ListeStufenStrings.Add(1)
                                    Else
                                        NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                            Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                            MPPNummer,
                                            0,
                                            0,
                                            Anschlussklemme,
                                            InterneVerschaltungsIndex,
                                            Neigung,
                                            Ausrichtung,
                                            Modul)
                                        AnzahlStringsTEMP = 0

                                        ListeStufenStrings.Add(0)
                                    End If
                                    ' One MPP number per slot, whether filled or empty.
                                    MPPNummer = MPPNummer + 1
                                Next
                            Else
                                ' Otherwise tries 1, 2, … groups up to the slot count; the working
                                ' count drops only when a distributor is found, so later passes
                                ' see whatever is left.
                                For MPPTProAnschlussklemme = 0 To ArrMPPTProAnschlussklemmen(Anschlussklemme) - 1
                                    If p_AuslegungCancel.Cancel Then
                                        Exit Sub
                                    End If
                                    ' Example: 5 strings and 2 slots; one group asks for 5 inputs,
                                    ' and if none fits, two groups ask for Ceiling(5 / 2) = 3.
                                    Dim AnschlussklemmenProModulverteiler As Integer = CInt(System.Math.Ceiling(AnzahlStringsTEMP / (MPPTProAnschlussklemme + 1)))

                                    If MaxModuleProString < AnschlussklemmenProModulverteiler Then
                                        MaxModuleProString = AnschlussklemmenProModulverteiler
                                    End If
                                    If MaxMPPTProAnschlussklemme < MPPTProAnschlussklemme + 1 Then
                                        MaxMPPTProAnschlussklemme = MPPTProAnschlussklemme + 1
                                    End If

                                    ' With no strings left the search is skipped; Nothing then
                                    ' routes to the empty-slot branch below. The search uses the
                                    ' source's largest modules-per-string value over all
                                    ' terminals, not just this one's.
                                    If AnzahlStringsTEMP > 0 Then
                                        ModulVerteiler = Suche.getModulverteiler(AnschlussklemmenProModulverteiler, _
                                                    p_ListeVonModulverteilern, _
                                                    NeueTechnischMoeglicheVerschaltung.Wechselrichter, _
                                                    NeueTechnischMoeglicheVerschaltung.PVModul, _
                                                    AnschlussklemmenProModulverteiler, _
                                                    p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, _
                                                    1, _
                                                    False, _
                                                    p_Chance, _
                                                    p_getModulverteiler)
                                    Else
                                        ModulVerteiler = Nothing
                                    End If
                                    If ModulVerteiler IsNot Nothing Then

                                        ' The largest group size that found a distributor; it is
                                        ' later used to choose the one distributor for the whole
                                        ' interconnection.
                                        If MaxStrings < AnschlussklemmenProModulverteiler Then
                                            MaxStrings = AnschlussklemmenProModulverteiler
                                        End If

                                        If AnzahlStringsTEMP > 0 Then
                                            ' Writes as many slots as there are groups; since the
                                            ' group size times the group count is at least the
                                            ' string count, all strings are placed in this pass,
                                            ' later passes see zero and write empty slots, so the
                                            ' terminal fills exactly its slot count. If no pass
                                            ' finds a distributor, the terminal writes no slots
                                            ' and MPPNummer does not advance.
                                            For i As Integer = 0 To MPPTProAnschlussklemme

                                                If p_AuslegungCancel.Cancel Then
                                                    Exit Sub
                                                End If
                                                ' Full group: the slot takes the whole group size.
                                                If AnzahlStringsTEMP >= AnschlussklemmenProModulverteiler Then
                                                    NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                                        Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                        MPPNummer,
                                                        p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).AnzahlModuleProString,
                                                        AnschlussklemmenProModulverteiler,
                                                        Anschlussklemme,
                                                        InterneVerschaltungsIndex,
                                                        Neigung,
                                                        Ausrichtung,
                                                        Modul)
                                                    AnzahlStringsTEMP = AnzahlStringsTEMP - AnschlussklemmenProModulverteiler
                                                    ' Example: 5 strings in groups of 3; the first slot
                                                    ' takes 3 and leaves 2, which differs from 3, so
                                                    ' DeltaStrings rises by 2 here, and the second slot
                                                    ' takes the 2 and adds 1, giving 3. With 6 strings
                                                    ' in groups of 3, each slot adds 1, giving 2.
                                                    If AnzahlStringsTEMP <> AnschlussklemmenProModulverteiler AndAlso AnzahlStringsTEMP > 0 Then
                                                        DeltaStrings = DeltaStrings + 1
                                                    End If
                                                    DeltaStrings = DeltaStrings + 1
                                                    ListeStufenStrings.Add(1)
                                                ElseIf AnzahlStringsTEMP < AnschlussklemmenProModulverteiler AndAlso AnschlussklemmenProModulverteiler > 0 Then
                                                    ' Remainder slot; this is also reached with zero
                                                    ' strings left (4 strings in 3 groups of 2 leave the
                                                    ' third slot empty), which writes zero strings yet
                                                    ' still counts in DeltaStrings and adds 1 to the
                                                    ' list.
                                                    NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                                        Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                        MPPNummer,
                                                        p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(Anschlussklemme).AnzahlModuleProString,
                                                        AnzahlStringsTEMP,
                                                        Anschlussklemme,
                                                        InterneVerschaltungsIndex,
                                                        Neigung,
                                                        Ausrichtung,
                                                        Modul)
                                                    AnzahlStringsTEMP = 0
                                                    DeltaStrings = DeltaStrings + 1
                                                    ListeStufenStrings.Add(1)
                                                End If
                                                MPPNummer = MPPNummer + 1

                                                If p_AuslegungCancel.Cancel Then
                                                    Exit Sub
                                                End If
                                            Next
                                        End If
                                    ElseIf AnzahlStringsTEMP = 0 Then
                                        ' With no strings left for this terminal the slot is
                                        ' written empty and numbered like any other.
                                        NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                            Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                            MPPNummer,
                                            0,
                                            0,
                                            Anschlussklemme,
                                            InterneVerschaltungsIndex,
                                            Neigung,
                                            Ausrichtung,
                                            Modul)
                                        MPPNummer = MPPNummer + 1
                                        ListeStufenStrings.Add(0)
                                    End If

                                    If p_AuslegungCancel.Cancel Then
                                        Exit Sub
                                    End If
                                Next
                            End If
                            If p_AuslegungCancel.Cancel Then
                                Exit Sub
                            End If
                        Next
                        ' One distributor is chosen for the whole interconnection, searched with
                        ' the largest successful group size; if no group search succeeded,
                        ' MaxStrings is still Integer.MinValue.
                        Dim ModulverteilerHoch As [Interface].Elektrik.IModulverteiler = Suche.getModulverteiler(MaxStrings, _
                                                                                             p_ListeVonModulverteilern, _
                                                                                             NeueTechnischMoeglicheVerschaltung.Wechselrichter, _
                                                                                             NeueTechnischMoeglicheVerschaltung.PVModul, _
                                                                                             MaxStrings, _
                                                                                             p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, _
                                                                                             1, _
                                                                                             False, _
                                                                                             p_Chance, _
                                                                                             p_getModulverteiler)

                        ' The copy is accepted only if it holds as many modules as the source;
                        ' this fails when a terminal found no distributor and its strings were
                        ' left out.
                        If NeueTechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) Then
                            If ModulverteilerHoch IsNot Nothing Then

                                ' DeltaStrings is 0 when every terminal took the Tripower path or
                                ' had no strings; the copy is then added without a distributor
                                ' stage.
                                If DeltaStrings > 0 Then
                                    NeueTechnischMoeglicheVerschaltung.ModulverteilerStufe1 = New Auslegung.Stufe.Modulverteiler(ModulverteilerHoch, DeltaStrings)
                                    NeueTechnischMoeglicheVerschaltung.ModulverteilerStufe1.AnzahlList = ListeStufenStrings
                                End If
                                ' Creating the list here is visible to the caller through the
                                ' ByRef parameter.
                                If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                                    p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                                End If
                                p_ListeVerschaltungenMitZubehoer.Add(NeueTechnischMoeglicheVerschaltung)
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
