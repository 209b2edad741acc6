' Builds a two-stage module-distributor layout for one technically possible wiring. When the
' distributors fit and the module count is kept, it appends a new wiring that carries this layout
' to the caller's list. With a single MPPT it spreads the strings over one more inverter terminal
' on each attempt. For each attempt it asks Suche.getModulverteiler for a stage-1 and then a
' stage-2 distributor, and it builds the result from the first attempt where both are found. With
' several MPPTs it first picks one distributor pair sized from the largest MPPT, then lays out
' every MPPT separately with that pair and adds up the distributor counts. Both paths fill two
' per-terminal count lists that become the AnzahlList of the two stage objects.
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Auslegung.MehrereDaecher.Verschaltung
Imports Galnelio.Auslegung.[Module].Suche
Imports Galnelio.Auslegung.Controller
Imports Galnelio.[Interface].Elektrik
Imports Galnelio.Auslegung.MehrereDaecher


Namespace [Module]
Partial Public Class Zubehoer

    ''' <summary>
    ''' The result comes back only through p_ListeVerschaltungenMitZubehoer, which is ByRef, so a
    ''' list created here for a Nothing argument reaches the caller. Nothing is added when no layout
    ''' fits. p_Chance and p_getModulverteiler are only handed on to the distributor search.
    ''' </summary>
    Public Sub SetzteZweistufigeModulVerteiler(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung),
                                                ByVal p_TechnischMoeglicheVerschaltung As Verschaltung,
                                                ByVal p_ListeVonModulverteilern As List(Of IModulverteiler),
                                                ByVal p_AuslegungsVariante As AuslegungsVariante,
                                                ByVal p_getModulverteiler As ModulverteilerSuche,
                                                ByVal p_Chance As Integer,
                                                ByVal p_AuslegungCancel As AuslegungCancel)

        ' Without an input wiring there is no result, and the caller's list is left as it was.
        If p_TechnischMoeglicheVerschaltung Is Nothing Then Exit Sub

        ' Per-terminal counts in terminal order. Stage 1 gets 1 for each used terminal and 0 for
        ' each unused one; stage 2 gets the number of stage-2 distributors assigned to that
        ' terminal. They receive entries for at most one layout per call, because every path that
        ' writes them then leaves its search loop.
        Dim ListeAnzahlStufe1 As New List(Of Integer)
        Dim ListeAnzahlStufe2 As New List(Of Integer)

        ' Single-MPPT path. Modules per string, tilt, azimuth, internal index and module all come
        ' from terminal 0 and are copied unchanged to every used terminal of the new layout.
        If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then

            Dim AnzahlAnschlussklemmen As Integer = WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)
            Dim AnzahlStraenge As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge()
            Dim AnzahlModulproString As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModuleProString(0)
            Dim ModulVerteilerStufe1 As IModulverteiler = Nothing
            Dim ModulVerteilerStufe2 As IModulverteiler = Nothing
            Dim Neigung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
            Dim Ausrichtung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
            Dim InterneVerschaltungsIndex As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
            Dim AnschlussklemmenPVModul As IPVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

            ' k = AnzahlEingaengeStufe2 + 1 is the number of terminals the strings are spread
            ' over. k runs from 1 up to the terminal count, and the first k for which both
            ' distributor searches succeed decides the result.
            For AnzahlEingaengeStufe2 As Integer = 0 To AnzahlAnschlussklemmen - 1

                ' Stops once each terminal would get at most one string, so with one string or
                ' fewer no attempt is made at all. For example, with 2 strings on 3 terminals, k =
                ' 1 is tried and k = 2 stops the loop.
                If AnzahlStraenge <= AnzahlEingaengeStufe2 + 1 Then Exit For

                ' The largest share of strings per terminal is ceil(S / k), the base share is
                ' floor(S / k), and the remainder tells how many terminals get one extra string.
                ' For example, 7 strings with k = 2 give a largest share of 4, remainder 1 and
                ' base 3.
                Dim MaxAnzahlZweiterStufe As Integer = Math.Ceiling(AnzahlStraenge / (AnzahlEingaengeStufe2 + 1))
                Dim AnzahlNichtSymetrischeAnzahl As Integer = AnzahlStraenge Mod (AnzahlEingaengeStufe2 + 1)
                ' Subtracting the remainder first makes the division exact, so the Integer
                ' assignment is a true floor: (7 - 1) / 2 = 3.
                Dim AnzahlStrangStufe1 As Integer = (AnzahlStraenge - AnzahlNichtSymetrischeAnzahl) / (AnzahlEingaengeStufe2 + 1)

                'Finde die erste gültige Anzahl des Moduls bei der ersten Stufe
                ModulVerteilerStufe1 = Suche.getModulverteiler(-1, p_ListeVonModulverteilern, p_TechnischMoeglicheVerschaltung.Wechselrichter, p_TechnischMoeglicheVerschaltung.PVModul, _
                                                               MaxAnzahlZweiterStufe, AnzahlModulproString, 1, True, p_Chance, p_getModulverteiler)

                If Not ModulVerteilerStufe1 Is Nothing Then
                    ' This is the number of stage-1 distributors the largest share needs, each
                    ' combining AnzahlEingaenge strings. For example, 4 strings with 2-input
                    ' distributors need ceil(4 / 2) = 2.
                    Dim NeueModulverteilerAnzahlStufe2 As Integer = Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe1.AnzahlEingaenge)

                    ' A demand of 1 or less starts no stage-2 search for this k, and the loop
                    ' moves on to the next k.
                    If NeueModulverteilerAnzahlStufe2 > 1 Then
                        ModulVerteilerStufe2 = Suche.getModulverteiler(NeueModulverteilerAnzahlStufe2, p_ListeVonModulverteilern, p_TechnischMoeglicheVerschaltung.Wechselrichter, p_TechnischMoeglicheVerschaltung.PVModul, _
                                                                       MaxAnzahlZweiterStufe, AnzahlModulproString, 2, False, p_Chance, p_getModulverteiler)

                        ' NeueAnzahlModulverteilerStufe2 is ceil(largest share / stage-2 inputs);
                        ' for example, 4 strings with a 4-input stage-2 distributor give 1. This
                        ' is the count spread over the terminals in ListeAnzahlStufe2.
                        If Not ModulVerteilerStufe2 Is Nothing Then

                            'Berecghne die Anzahl der ModulVerteiler der ModulVerteiler
                            Dim NeueAnzahlModulverteilerStufe2 As Integer = Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe2.AnzahlEingaenge)

                            ' The new wiring shares inverter and module with the input. It gets a
                            ' fresh, empty terminal list that is filled below.
                            Dim VerschaltungMitZubehoer As New Verschaltung
                            'Kopiere die neuen Daten in Verschaltung mit Zubehör
                            VerschaltungMitZubehoer.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                            VerschaltungMitZubehoer.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                            VerschaltungMitZubehoer.PVModul = p_TechnischMoeglicheVerschaltung.PVModul

                            ' Takes the module of terminal 0 when the wiring itself carries none.
                            If VerschaltungMitZubehoer.PVModul Is Nothing Then VerschaltungMitZubehoer.PVModul = AnschlussklemmenPVModul

                            VerschaltungMitZubehoer.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                            VerschaltungMitZubehoer.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                            VerschaltungMitZubehoer.ArrAnschlussklemmen = New Anschlussklemme.DataList

                            'Nun verteile noch die Anzahl der Module in der Stufe
                            Dim AnzahlModuleFirstStageOneStringStufe2 As Integer = Math.Floor(NeueAnzahlModulverteilerStufe2 / (AnzahlEingaengeStufe2 + 1))
                            ' The stage-2 count N2 is spread over the k used terminals the same
                            ' way as the strings: each gets floor(N2 / k), and the first N2 mod k
                            ' get one more. With N2 = 1 and k = 2 that gives floor 0 and remainder
                            ' 1, so the terminals get 1 and 0.
                            Dim AnzahlNichtSymetrischeAnzahlStufe2 As Integer = NeueAnzahlModulverteilerStufe2 Mod (AnzahlEingaengeStufe2 + 1)

                            ' Every inverter terminal is written, used or not, so both count lists
                            ' end with one entry per terminal, in line with the terminal indices.
                            For IndexMPPT As Integer = 0 To AnzahlAnschlussklemmen - 1
                                ' Indices 0 to k - 1 are the used terminals.
                                If IndexMPPT <= AnzahlEingaengeStufe2 Then
                                    ' The first remainder-many terminals take the extra string.
                                    ' With 7 strings and k = 2, terminal 0 gets 4 and terminal 1
                                    ' gets 3, and 4 + 3 = 7.
                                    If AnzahlNichtSymetrischeAnzahl > 0 Then

                                        VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme( _
                                            WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                            IndexMPPT, _
                                            AnzahlModulproString, _
                                            AnzahlStrangStufe1 + 1, _
                                            0, _
                                            InterneVerschaltungsIndex, _
                                            Neigung, _
                                            Ausrichtung, _
                                            AnschlussklemmenPVModul)
                                        ' Counting the remainder down means exactly S mod k
                                        ' terminals get the extra string.
                                        AnzahlNichtSymetrischeAnzahl = AnzahlNichtSymetrischeAnzahl - 1
                                        ListeAnzahlStufe1.Add(1)
                                        If AnzahlNichtSymetrischeAnzahlStufe2 > 0 Then
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2 + 1)
                                            'Neue Anzahl für nicht symetrische Vereilung
                                            AnzahlNichtSymetrischeAnzahlStufe2 = AnzahlNichtSymetrischeAnzahlStufe2 - 1
                                        Else
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2)
                                        End If
                                    Else

                                        ' The other used terminals get the base share.
                                        VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme( _
                                        WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                        IndexMPPT, _
                                        AnzahlModulproString, _
                                        AnzahlStrangStufe1, _
                                        0, _
                                        InterneVerschaltungsIndex, _
                                        Neigung, _
                                        Ausrichtung, _
                                        AnschlussklemmenPVModul)

                                        ListeAnzahlStufe1.Add(1)
                                        If AnzahlNichtSymetrischeAnzahlStufe2 > 0 Then
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2 + 1)
                                            'Neue Anzahl für nicht symetrische Vereilung
                                            AnzahlNichtSymetrischeAnzahlStufe2 = AnzahlNichtSymetrischeAnzahlStufe2 - 1
                                        Else
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2)
                                        End If
                                    End If

                                Else

                                    ' Terminals beyond the first k get no strings and no modules,
                                    ' and 0 in both lists. With 3 terminals and the example above,
                                    ' the stage-1 list is 1, 1, 0 and the stage-2 list is 1, 0, 0.
                                    VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                                                  IndexMPPT, _
                                                                                                  0, _
                                                                                                  0, _
                                                                                                  0, _
                                                                                                  InterneVerschaltungsIndex, _
                                                                                                  Neigung, _
                                                                                                  Ausrichtung, _
                                                                                                  AnschlussklemmenPVModul)

                                    ListeAnzahlStufe1.Add(0)
                                    ListeAnzahlStufe2.Add(0)
                                End If
                            Next

                            ' The new terminal list must hold as many modules as the input. On a
                            ' mismatch the whole search ends without a result instead of trying a
                            ' larger k.
                            If Not p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) = VerschaltungMitZubehoer.ArrAnschlussklemmen.getAnzahlModule(False) Then
                                Exit For
                            End If

                            ' Stage 1 is counted as one distributor per used terminal, k in total.
                            VerschaltungMitZubehoer.ModulverteilerStufe1 = New Stufe.Modulverteiler(ModulVerteilerStufe1, _
                                                                                                    AnzahlEingaengeStufe2 + 1)

                            ' Stage 2 is counted with NeueModulverteilerAnzahlStufe2, the demand
                            ' worked out from the stage-1 input count.
                            VerschaltungMitZubehoer.ModulverteilerStufe2 = New Stufe.Modulverteiler(ModulVerteilerStufe2, _
                                                                                                    NeueAnzahlModulverteilerStufe2)

                            VerschaltungMitZubehoer.ModulverteilerStufe1.AnzahlList = ListeAnzahlStufe1
                            VerschaltungMitZubehoer.ModulverteilerStufe2.AnzahlList = ListeAnzahlStufe2
                            ' Because the parameter is ByRef, a list created here replaces the
                            ' caller's Nothing.
                            If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                            p_ListeVerschaltungenMitZubehoer.Add(VerschaltungMitZubehoer)
                            ' Only the first k at which both distributors were found produces a
                            ' result.
                            Exit For

                        End If

                    End If
                End If

            Next

        Else

            ' Multi-MPPT path. One distributor pair is chosen for the worst case, using the
            ' largest string count and the largest modules per string over all MPPTs.
            Dim AnzahlAnschlussklemmen As Integer = WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)
            Dim AnzahlStraenge As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlStraenge()
            Dim AnzahlModulproString As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString()
            Dim ModulVerteilerStufe1 As IModulverteiler = Nothing
            Dim ModulVerteilerStufe2 As IModulverteiler = Nothing
            ' The range of k is set by the terminal count of the MPPT with the most strings, found
            ' through getMPPTIndexMitMaxStraenge.
            Dim AnzahlAnschlussklemmenMaxMPPT As Integer = WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMPPTIndexMitMaxStraenge(p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count), p_TechnischMoeglicheVerschaltung.Wechselrichter)

            ' This is the same k search as in the single-MPPT path, but here it only selects the
            ' distributor pair and builds nothing.
            For AnzahlEingaengeStufe2 As Integer = 0 To AnzahlAnschlussklemmenMaxMPPT - 1

                If AnzahlStraenge <= AnzahlEingaengeStufe2 + 1 Then Exit For

                Dim MaxAnzahlZweiterStufe As Integer = Math.Ceiling(AnzahlStraenge / (AnzahlEingaengeStufe2 + 1))
                Dim AnzahlNichtSymetrischeAnzahl As Integer = AnzahlStraenge Mod (AnzahlEingaengeStufe2 + 1)
                Dim AnzahlStrangStufe1 As Integer = (AnzahlStraenge - AnzahlNichtSymetrischeAnzahl) / (AnzahlEingaengeStufe2 + 1)

                'Finde die erste gültige Anzahl des Moduls bei der ersten Stufe
                ModulVerteilerStufe1 = Suche.getModulverteiler(-1, p_ListeVonModulverteilern, p_TechnischMoeglicheVerschaltung.Wechselrichter, p_TechnischMoeglicheVerschaltung.PVModul, _
                                                               MaxAnzahlZweiterStufe, AnzahlModulproString, 1, True, p_Chance, p_getModulverteiler)

                ' The stage-2 demand is worked out as in the single-MPPT path, from the largest
                ' share and the stage-1 input count.
                If Not ModulVerteilerStufe1 Is Nothing Then
                    Dim NeueModulverteilerAnzahlStufe2 As Integer = Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe1.AnzahlEingaenge)

                    If NeueModulverteilerAnzahlStufe2 > 1 Then
                        ModulVerteilerStufe2 = Suche.getModulverteiler(NeueModulverteilerAnzahlStufe2, p_ListeVonModulverteilern, p_TechnischMoeglicheVerschaltung.Wechselrichter, p_TechnischMoeglicheVerschaltung.PVModul, _
                                                                       MaxAnzahlZweiterStufe, AnzahlModulproString, 2, False, p_Chance, p_getModulverteiler)

                        ' Stage 2 is non-Nothing only when the loop leaves here, so both
                        ' references checked below come from the same k.
                        If Not ModulVerteilerStufe2 Is Nothing Then Exit For
                    End If
                End If
            Next

            ' This is cleared when some MPPT cannot fit the chosen pair for any k, which throws
            ' away the whole layout.
            Dim AlleMPPTsMoeglich As Boolean = True

            If Not ModulVerteilerStufe1 Is Nothing AndAlso Not ModulVerteilerStufe2 Is Nothing Then
                ' IndexAnschlussklemme is the running terminal position in the new list across all
                ' MPPTs. The two totals add up the distributor counts of every MPPT.
                Dim IndexAnschlussklemme As Integer = 0
                Dim AnzahlStufe1Gesamt As Integer = 0
                Dim AnzahlStufe2Gesamt As Integer = 0

                Dim VerschaltungMitZubehoer As New Verschaltung
                'Kopiere die neuen Daten in Verschaltung mit Zubehör
                VerschaltungMitZubehoer.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                VerschaltungMitZubehoer.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                VerschaltungMitZubehoer.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                VerschaltungMitZubehoer.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                VerschaltungMitZubehoer.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm
                VerschaltungMitZubehoer.ArrAnschlussklemmen = New Anschlussklemme.DataList

                ' Each MPPT is laid out on its own with the pair chosen above, reading its own
                ' strings, modules per string, tilt, azimuth and module.
                For IndexMPPT As Integer = 0 To p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count - 1
                    ' The terminal count of the MPPT with the most strings is used for every MPPT,
                    ' so each MPPT takes up the same number of positions in the new list.
                    Dim AnzahlAnschlussklemmenMPPT As Integer = WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMPPTIndexMitMaxStraenge(p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count), p_TechnischMoeglicheVerschaltung.Wechselrichter)
                    ' These overwrite the worst-case values from the selection step with this
                    ' MPPT's own figures.
                    AnzahlStraenge = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge(IndexMPPT)
                    AnzahlModulproString = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModuleProString(IndexMPPT)
                    Dim Neigung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(IndexMPPT).Neigung
                    Dim Ausrichtung As Double = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(IndexMPPT).Ausrichtung
                    Dim InterneVerschaltungsIndex As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(IndexMPPT).InterneVerschaltungsIndex
                    Dim AnschlussklemmenPVModul As IPVModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(IndexMPPT).PVModul

                    ' The first MPPT, in index order, whose terminal carries a module fills a
                    ' missing wiring module; later ones leave it as set.
                    If VerschaltungMitZubehoer.PVModul Is Nothing Then VerschaltungMitZubehoer.PVModul = AnschlussklemmenPVModul

                    ' Unlike the selection loop, there is no early stop when there are as few
                    ' strings as terminals. An MPPT with 0 strings therefore fits at k = 1, where
                    ' it adds 1 stage-1 and 0 stage-2 distributors.
                    For AnzahlEingaengeStufe2 As Integer = 0 To AnzahlAnschlussklemmenMPPT - 1
                        Dim MaxAnzahlZweiterStufe As Integer = Math.Ceiling(AnzahlStraenge / (AnzahlEingaengeStufe2 + 1))
                        Dim AnzahlNichtSymetrischeAnzahl As Integer = AnzahlStraenge Mod (AnzahlEingaengeStufe2 + 1)
                        Dim AnzahlStrangStufe1 As Integer = (AnzahlStraenge - AnzahlNichtSymetrischeAnzahl) / (AnzahlEingaengeStufe2 + 1)
                        ' These are the stage-1 distributors needed for this MPPT's largest share.
                        ' The layout fits at this k when they do not exceed the stage-2 input
                        ' count.
                        Dim NeueModulverteilerAnzahlStufe2 As Integer = Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe1.AnzahlEingaenge)

                        ' Example with 2-input stage 1, 3-input stage 2 and 9 strings on 2
                        ' terminals. At k = 1 the share is 9 and ceil(9 / 2) = 5, which is more
                        ' than 3. At k = 2 the share is 5 and ceil(5 / 2) = 3, which is at most 3,
                        ' so k = 2 is used.
                        If NeueModulverteilerAnzahlStufe2 <= ModulVerteilerStufe2.AnzahlEingaenge Then
                            ' Stage 1 grows by k, here 2.
                            AnzahlStufe1Gesamt = AnzahlStufe1Gesamt + (AnzahlEingaengeStufe2 + 1)
                            ' Stage 2 grows by ceil(largest share / stage-2 inputs), worked out
                            ' from the strings and not from the stage-1 demand; in the example
                            ' that is ceil(5 / 3) = 2.
                            AnzahlStufe2Gesamt = AnzahlStufe2Gesamt + Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe2.AnzahlEingaenge)

                            'Nun verteile noch die Anzahl der Module in der Stufe
                            Dim AnzahlModuleFirstStageOneStringStufe2 As Integer = Math.Floor(CInt(Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe2.AnzahlEingaenge)) / (AnzahlEingaengeStufe2 + 1))
                            ' This stage-2 count is spread over the k terminals as in the
                            ' single-MPPT path. In the example floor(2 / 2) = 1 with remainder 0,
                            ' so each terminal gets 1.
                            Dim AnzahlNichtSymetrischeAnzahlStufe2 As Integer = CInt(Math.Ceiling(MaxAnzahlZweiterStufe / ModulVerteilerStufe2.AnzahlEingaenge)) Mod (AnzahlEingaengeStufe2 + 1)

                            ' Strings are spread the same way: 9 mod 2 = 1 and the base is 4, so
                            ' the two terminals get 5 and 4.
                            For IndexEingang As Integer = 0 To AnzahlAnschlussklemmenMPPT - 1
                                If IndexEingang <= AnzahlEingaengeStufe2 Then
                                    If AnzahlNichtSymetrischeAnzahl > 0 Then

                                        VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme( _
                                            WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                            IndexAnschlussklemme, _
                                            AnzahlModulproString, _
                                            AnzahlStrangStufe1 + 1, _
                                            0, _
                                            InterneVerschaltungsIndex, _
                                            Neigung, _
                                            Ausrichtung, _
                                            AnschlussklemmenPVModul)
                                        AnzahlNichtSymetrischeAnzahl = AnzahlNichtSymetrischeAnzahl - 1
                                        ListeAnzahlStufe1.Add(1)
                                        If AnzahlNichtSymetrischeAnzahlStufe2 > 0 Then
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2 + 1)
                                            'Neue Anzahl für nicht symetrische Vereilung
                                            AnzahlNichtSymetrischeAnzahlStufe2 = AnzahlNichtSymetrischeAnzahlStufe2 - 1
                                        Else
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2)
                                        End If
                                    Else

                                        VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme( _
                                        WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                        IndexAnschlussklemme, _
                                        AnzahlModulproString, _
                                        AnzahlStrangStufe1, _
                                        0, _
                                        InterneVerschaltungsIndex, _
                                        Neigung, _
                                        Ausrichtung, _
                                        AnschlussklemmenPVModul)

                                        ListeAnzahlStufe1.Add(1)
                                        If AnzahlNichtSymetrischeAnzahlStufe2 > 0 Then
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2 + 1)
                                            'Neue Anzahl für nicht symetrische Vereilung
                                            AnzahlNichtSymetrischeAnzahlStufe2 = AnzahlNichtSymetrischeAnzahlStufe2 - 1
                                        Else
                                            ListeAnzahlStufe2.Add(AnzahlModuleFirstStageOneStringStufe2)
                                        End If
                                    End If

                                Else

                                    VerschaltungMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                                                  IndexAnschlussklemme, _
                                                                                                  0, _
                                                                                                  0, _
                                                                                                  0, _
                                                                                                  InterneVerschaltungsIndex, _
                                                                                                  Neigung, _
                                                                                                  Ausrichtung, _
                                                                                                  AnschlussklemmenPVModul)

                                    ListeAnzahlStufe1.Add(0)
                                    ListeAnzahlStufe2.Add(0)
                                End If
                                ' The position also moves on for unused terminals, so the next
                                ' MPPT starts after this MPPT's block.
                                IndexAnschlussklemme = IndexAnschlussklemme + 1
                            Next
                            ' Stops at the first fitting k for this MPPT, so its counts were added
                            ' to the totals only once.
                            Exit For
                        End If

                        ' The MPPT counts as impossible only after the last k has failed, and its
                        ' terminals are then never written.
                        If NeueModulverteilerAnzahlStufe2 > ModulVerteilerStufe2.AnzahlEingaenge AndAlso AnzahlEingaengeStufe2 = AnzahlAnschlussklemmenMPPT - 1 Then
                            AlleMPPTsMoeglich = False
                        End If
                    Next
                Next

                ' The layout is accepted only when every MPPT fit and the new terminals hold
                ' exactly as many modules as the input.
                If AlleMPPTsMoeglich AndAlso p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlModule(False) = VerschaltungMitZubehoer.ArrAnschlussklemmen.getAnzahlModule(False) Then
                    ' The stage counts are the sums over all MPPTs, for example 2 and 2 for the
                    ' single 9-string MPPT above.
                    VerschaltungMitZubehoer.ModulverteilerStufe1 = New Stufe.Modulverteiler(ModulVerteilerStufe1, AnzahlStufe1Gesamt)
                    VerschaltungMitZubehoer.ModulverteilerStufe2 = New Stufe.Modulverteiler(ModulVerteilerStufe2, AnzahlStufe2Gesamt)
                    VerschaltungMitZubehoer.ModulverteilerStufe1.AnzahlList = ListeAnzahlStufe1
                    VerschaltungMitZubehoer.ModulverteilerStufe2.AnzahlList = ListeAnzahlStufe2
                    ' Because the parameter is ByRef, a list created here replaces the caller's
                    ' Nothing.
                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                    p_ListeVerschaltungenMitZubehoer.Add(VerschaltungMitZubehoer)
                End If
            End If
        End If

    End Sub

End Class
End Namespace
