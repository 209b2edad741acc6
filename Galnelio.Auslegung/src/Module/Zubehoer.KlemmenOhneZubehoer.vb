' Builds, from one candidate circuit without accessories, a new circuit whose inverter terminals
' each carry at most one string, and appends it to the caller's result list. With one MPP tracker,
' the strings recorded on the candidate's first terminal are placed on the inverter's terminals in
' order, and any remaining terminals are written empty. With several trackers, a per-tracker slot
' distribution is fetched first. The candidate is dropped unless each of its per-tracker terminals
' fits into that tracker's slots; the slots are then filled the same way and numbered
' consecutively across trackers. The cancel flag is polled around every step, and once it is set
' the method returns without adding anything.
Imports Galnelio.Auslegung.Anschlussklemme
Imports Galnelio.Auslegung.Controller
Imports Galnelio.Interface.Elektrik

Namespace [Module]
Partial Public Class Zubehoer

    ''' <summary>
    ''' Bei keinem Zubehör werden lediglich die Klemmen des Wechselrichters befüllt.
    ''' </summary>
    ''' <param name="p_ListeVerschaltungenMitZubehoer">Liste der technsich möglichen Verschaltungen ohne Zubehör</param>
    ''' <param name="p_TechnischMoeglicheVerschaltung">Technisch mögliche Verschaltung</param>
    Public Sub SetzeKlemmenOhneZubehoer(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung),
                            ByVal p_TechnischMoeglicheVerschaltung As Verschaltung,
                            p_AuslegungsVariante As [Enum].AuslegungsVariante,
                            p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)

        ' Strings from the candidate's first terminal still to be placed in the single-tracker
        ' branch; counted down once per filled terminal.
        Dim i_AnzahlStrings As Integer

        Dim z_TechnischMoeglicheVerschaltung As Verschaltung

        Dim i_Klemme As Integer

        Dim b_Stringgleich As Boolean

        ' Slot counts per tracker from getAnschlussklemmenProMPPTVerteilung; entry i is compared
        ' with and filled from the candidate's terminal i.
        Dim arrAnzahlVerschaltungenProTracker() As Integer

        Dim i_VariabelK1, i_positionklemme As Integer

        Dim t_TechnischMoeglicheVerschaltung As Verschaltung

        ' i_anzahlstringgleich counts the strings left for the current tracker, while
        ' i_positionklemme runs on across all trackers.
        Dim i_anzahlstringgleich, i_positiontracker, i_positionstring As Integer

        ' A cancelled run returns before any work, leaving the caller's list unchanged.
        If p_AuslegungCancel.Cancel = True Then
            Exit Sub
        End If

        ' An inverter with zero trackers matches neither branch, so no circuit is added.
        If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then
            'Es wurde nur ein Tracker gefunden, es wird kein Zubehör benötigt.
            If p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen().Length <= WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter) Then

                ' Reached only when the candidate uses no more terminals than the inverter offers;
                ' otherwise the candidate is skipped. Only these four properties are carried over,
                ' because the terminals are rebuilt below.
                z_TechnischMoeglicheVerschaltung = New Verschaltung
                z_TechnischMoeglicheVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                z_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                z_TechnischMoeglicheVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                z_TechnischMoeglicheVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul

                ' Makes sure the new circuit has a terminal list before setAnschlussklemme writes
                ' into it.
                If z_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen Is Nothing Then
                    z_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen = New DataList
                End If

                ''---------------------------------------------------------------
                '' Neue Klemmeninformationen vergeben und in neue Verschaltung eintragen
                ''---------------------------------------------------------------
                i_AnzahlStrings = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlStrings

                ' Iterates over the inverter's terminal count rather than the candidate's, so
                ' every inverter terminal gets an entry. Example: 3 terminals and 2 strings of 10
                ' modules on terminal 0 give terminals 0 and 1 with 10 modules, one string and
                ' tracker 0, and terminal 2 with zeros.
                For i_Klemme = 0 To WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter) - 1

                    ' Cancelling inside the loop exits before the Add below, so the partly filled
                    ' circuit is discarded.
                    If p_AuslegungCancel.Cancel = True Then
                        Exit Sub
                    End If

                    If i_AnzahlStrings > 0 Then
                        ' Arguments are the total terminal count, the terminal index, modules per
                        ' string, the string count (1) and the tracker index (0 here). Internal
                        ' index, tilt, orientation and module all come from the candidate's
                        ' terminal 0.
                        z_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                            WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                            i_Klemme,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlModuleProString,
                            1, 0,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)

                        i_AnzahlStrings = i_AnzahlStrings - 1
                    Else
                        ' Terminals beyond the available strings get zero modules, zero strings
                        ' and tracker 0, but keep the same internal index, tilt, orientation and
                        ' module.
                        z_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                            WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                            i_Klemme,
                            0, 0, 0,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                            p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)
                    End If

                    If p_AuslegungCancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                ' The parameter is ByRef, so a list created here replaces the caller's Nothing.
                If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                    p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                End If

                p_ListeVerschaltungenMitZubehoer.Add(z_TechnischMoeglicheVerschaltung)
            End If

        ElseIf p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count > 1 Then
            'Es sind mehrere Tracker im WR. Befinden sich in allen Trackern die gleiche Anzahl von Verschaltungen
            arrAnzahlVerschaltungenProTracker = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)

            b_Stringgleich = True

            ' Feasibility check: for each tracker, the candidate's string count must not exceed
            ' its slot count. A single overflow exits the whole method without adding a circuit.
            For i_VariabelK1 = 0 To arrAnzahlVerschaltungenProTracker.GetLength(0) - 1

                If p_AuslegungCancel.Cancel = True Then
                    Exit Sub
                End If

                If p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_VariabelK1).AnzahlStrings > arrAnzahlVerschaltungenProTracker(i_VariabelK1) Then
                    b_Stringgleich = False
                    Exit Sub
                End If

                If p_AuslegungCancel.Cancel = True Then
                    Exit Sub
                End If
            Next

            If b_Stringgleich = True Then

                ' Same property copy as in the single-tracker branch; terminals are rebuilt
                ' afterwards.
                t_TechnischMoeglicheVerschaltung = New Verschaltung
                t_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                t_TechnischMoeglicheVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                t_TechnischMoeglicheVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                t_TechnischMoeglicheVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul

                If t_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen Is Nothing Then
                    t_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen = New DataList
                End If

                ''---------------------------------------------------------------
                '' Neue Klemmeninformationen vergeben und in neue Verschaltung eintragen
                ''---------------------------------------------------------------
                i_positionklemme = 0

                ' i_positionklemme is reset only once, before this loop, so terminal numbering
                ' continues across trackers. Example: a distribution of {2,1}, with one 8-module
                ' string on tracker 0 and one 9-module string on tracker 1, gives terminal 0 (8
                ' modules, 1 string, tracker 0), terminal 1 (empty, tracker 0) and terminal 2 (9
                ' modules, 1 string, tracker 1).
                For i_positiontracker = 0 To arrAnzahlVerschaltungenProTracker.GetLength(0) - 1

                    If p_AuslegungCancel.Cancel = True Then
                        Exit Sub
                    End If

                    ' Candidate terminal i_positiontracker supplies both the string count and all
                    ' attributes for this tracker's slots.
                    i_anzahlstringgleich = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).AnzahlStrings

                    ' Runs over this tracker's slot count; the check above ensures the strings fit
                    ' into it.
                    For i_positionstring = 0 To arrAnzahlVerschaltungenProTracker(i_positiontracker) - 1

                        If p_AuslegungCancel.Cancel = True Then
                            Exit Sub
                        End If

                        If i_anzahlstringgleich > 0 Then
                            ' The fifth argument carries the tracker index, which ties each
                            ' terminal to its tracker.
                            t_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                i_positionklemme,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).AnzahlModuleProString,
                                1, i_positiontracker,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).InterneVerschaltungsIndex,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).Neigung,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).Ausrichtung,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).PVModul)

                            i_anzahlstringgleich = i_anzahlstringgleich - 1
                        Else
                            ' Empty slots still record their tracker and take that tracker's tilt,
                            ' orientation and module data.
                            t_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(
                                WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                i_positionklemme,
                                0, 0, i_positiontracker,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).InterneVerschaltungsIndex,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).Neigung,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).Ausrichtung,
                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(i_positiontracker).PVModul)
                        End If

                        ' Advanced for filled and empty slots alike, so the number of terminals
                        ' written equals the sum of the distribution.
                        i_positionklemme = i_positionklemme + 1

                        If p_AuslegungCancel.Cancel = True Then
                            Exit Sub
                        End If
                    Next

                    If p_AuslegungCancel.Cancel = True Then
                        Exit Sub
                    End If
                Next

                If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                    p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                End If

                ' Reached only after every tracker has been filled without cancellation.
                p_ListeVerschaltungenMitZubehoer.Add(t_TechnischMoeglicheVerschaltung)
            End If
        End If

    End Sub

End Class
End Namespace
