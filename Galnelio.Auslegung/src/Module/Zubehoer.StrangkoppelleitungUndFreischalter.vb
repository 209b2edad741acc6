' Adds accessory parts to PV inverter wiring layouts: string couplers (Strangkoppelleitung), which
' let several strings share one inverter terminal, and a DC disconnect switch (Freischalter).
' SetzteStrangkoppelleitung reads a technically possible Verschaltung and builds a new copy whose
' terminal array spreads the strings over terminals using couplers. It appends that copy to the
' caller's list only when coupler entries were recorded. SetzteFreischalter works in place on one
' Verschaltung: when Suche returns a switch, it attaches a switch stage and rewrites the terminal
' array so each tracker's strings sit on fewer terminals. Both methods use Suche to pick the part,
' and WechselrichterController for the inverter's total terminal count, which every
' setAnschlussklemme call receives as its first argument.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.Controller

Namespace [Module]


    Partial Public Class Zubehoer

        ''' <summary>
        ''' Looks for a layout that spreads the strings of p_TechnischMoeglicheVerschaltung over
        ''' inverter terminals through couplers, with no terminal taking more strings than
        ''' p_MaxAnzahlVonKnotenpunkten. The input is only read. The result is a new Verschaltung
        ''' added to p_ListeVerschaltungenMitZubehoer, which is ByRef so that a list created here
        ''' reaches the caller. Nothing is added when the coupler catalogue is Nothing or empty,
        ''' when no coupler entry gets recorded, when the multi-tracker branch leaves strings over,
        ''' or when cancellation is requested.
        ''' </summary>
        Public Sub SetzteStrangkoppelleitung(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), _
                                             p_TechnischMoeglicheVerschaltung As Verschaltung, _
                                             p_ListeVonStrangkoppelleitung As List(Of [Interface].Elektrik.IStrangkoppelleitung), _
                                             p_MaxAnzahlVonKnotenpunkten As Integer, _
                                             p_AuslegungsVariante As [Enum].AuslegungsVariante, _
                                             p_getStrangkoppelleitung As Suche.StrangkoppelleitungenSuche, _
                                             ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)
            ' A missing or empty coupler catalogue returns at once without touching the output
            ' list.
            If p_ListeVonStrangkoppelleitung IsNot Nothing Then
                If p_ListeVonStrangkoppelleitung.Count <> 0 Then

                    ' Cancellation is polled at every loop level. Each exit returns before
                    ' anything is appended, so the caller's list stays as it was.
                    If p_AuslegungCancel.Cancel = True Then
                        Exit Sub
                    End If

                    ' With a single tracker, every string shares one MPP tracker, so the split
                    ' only decides how many strings each terminal takes. With several trackers,
                    ' the Else branch splits each tracker's strings separately.
                    If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then

                        Dim l_AnzahlStraengeZuBeschalten As Integer
                        Dim l_AnzahlModuleProStrang As Integer
                        Dim l_AktuelleNeigung As Double
                        Dim l_AktuelleAusrichtung As Double
                        Dim l_InterneVerschaltungsIndex As Integer
                        Dim l_PVmodul As IPVModul

                        Dim l_AnzahlAnschlussklemmenAmWechselrichter As Integer
                        ' All of these values come from the input's terminal 0 and are written to
                        ' every terminal of the copy: modules per string, tilt, azimuth, internal
                        ' wiring index and module.
                        l_AnzahlStraengeZuBeschalten = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge()
                        l_AnzahlModuleProStrang = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen(0).AnzahlModuleProString
                        ' The inverter's total terminal count bounds both the number of terminals
                        ' tried and the terminal indices written in each pass.
                        l_AnzahlAnschlussklemmenAmWechselrichter = WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)
                        l_AktuelleNeigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
                        l_AktuelleAusrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
                        l_InterneVerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
                        l_PVmodul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

                        ' The copy takes the inverter, module and electrical settings from the
                        ' input but gets a terminal array of its own, created here if the
                        ' constructor left none, so the input's terminals stay unchanged.
                        Dim l_VerschaltungMitZabehoer As New Verschaltung
                        l_VerschaltungMitZabehoer.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                        l_VerschaltungMitZabehoer.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                        l_VerschaltungMitZabehoer.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                        l_VerschaltungMitZabehoer.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                        l_VerschaltungMitZabehoer.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                        If l_VerschaltungMitZabehoer.ArrAnschlussklemmen Is Nothing Then
                            l_VerschaltungMitZabehoer.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                        End If

                        Dim l_IndexAnzahlModuleProStrang As Integer = 0

                        Dim l_ListeStrangkoppelleitungen As List(Of Auslegung.Stufe.Strangkoppelleitung.Data) = Nothing

                        ' Tries k = 1, 2, … up to the inverter's terminal count as the number of
                        ' terminals that share the strings. The first pass that records couplers
                        ' and places every string ends the loop.
                        For l_AnzahlAnschlussklemmen = 1 To l_AnzahlAnschlussklemmenAmWechselrichter

                            ' Drops coupler entries from an earlier pass so they do not mix with
                            ' this pass's split. The terminal array needs no clearing, because
                            ' each pass rewrites every index from 0 to count − 1.
                            l_ListeStrangkoppelleitungen = Nothing

                            If p_AuslegungCancel.Cancel = True Then
                                Exit Sub
                            End If

                            ' Strings per used terminal, rounded up so that k terminals can hold
                            ' them all. For example, 5 strings over k = 2 gives Ceiling(2.5) = 3.
                            Dim l_AnzahlStraengeProAnschlussklemme As Integer = Math.Ceiling(l_AnzahlStraengeZuBeschalten / l_AnzahlAnschlussklemmen)
                            Dim l_Strangkoppelleitung As IStrangkoppelleitung = Nothing
                            ' The coupler is searched once per pass and reused for every terminal
                            ' of that pass. If no coupler matches, the pass writes nothing.
                            l_Strangkoppelleitung = Suche.getStrangkoppelleitung(p_ListeVonStrangkoppelleitung, l_VerschaltungMitZabehoer.Wechselrichter, l_VerschaltungMitZabehoer.PVModul, 1, p_getStrangkoppelleitung)

                            If l_Strangkoppelleitung IsNot Nothing Then

                                ' Example with 5 strings, 2 terminals and a limit of 3: for k = 1
                                ' the share is 5, which exceeds the limit, so both terminals take
                                ' the empty branch and nothing is recorded. For k = 2 the share is
                                ' 3, so terminal 0 takes 3 (leaving 2), terminal 1 takes the
                                ' remaining 2 through the second branch, and the outer loop stops.
                                For l_Anschlussklemme = 0 To l_AnzahlAnschlussklemmenAmWechselrichter - 1

                                    ' Full share: more strings remain than one share and the share
                                    ' fits the node limit, so this terminal takes exactly one
                                    ' share and gets one coupler entry with that string count.
                                    If l_AnzahlStraengeZuBeschalten > l_AnzahlStraengeProAnschlussklemme AndAlso _
                                        l_AnzahlStraengeProAnschlussklemme <= p_MaxAnzahlVonKnotenpunkten Then

                                        l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(l_AnzahlAnschlussklemmenAmWechselrichter, _
                                                                                        l_Anschlussklemme, _
                                                                                        l_AnzahlModuleProStrang, _
                                                                                        l_AnzahlStraengeProAnschlussklemme, _
                                                                                        0, _
                                                                                        l_InterneVerschaltungsIndex, _
                                                                                        l_AktuelleNeigung, _
                                                                                        l_AktuelleAusrichtung, _
                                                                                         l_PVmodul)


                                        l_AnzahlStraengeZuBeschalten = l_AnzahlStraengeZuBeschalten - l_AnzahlStraengeProAnschlussklemme
                                        If l_ListeStrangkoppelleitungen Is Nothing Then
                                            l_ListeStrangkoppelleitungen = New List(Of Auslegung.Stufe.Strangkoppelleitung.Data)
                                        End If
                                        l_ListeStrangkoppelleitungen.Add(New Auslegung.Stufe.Strangkoppelleitung.Data(l_Strangkoppelleitung, l_AnzahlStraengeProAnschlussklemme))

                                    ElseIf l_AnzahlStraengeZuBeschalten <= l_AnzahlStraengeProAnschlussklemme AndAlso _
                                            l_AnzahlStraengeZuBeschalten > 0 AndAlso _
                                            p_MaxAnzahlVonKnotenpunkten >= l_AnzahlStraengeZuBeschalten Then

                                        ' Last share: the remainder fits both this terminal and
                                        ' the node limit, so the terminal takes all remaining
                                        ' strings and the coupler entry records that remainder.
                                        ' The count then drops to 0, which makes the later
                                        ' terminals of this pass empty.
                                        l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(l_AnzahlAnschlussklemmenAmWechselrichter, _
                                                                                        l_Anschlussklemme, _
                                                                                        l_AnzahlModuleProStrang, _
                                                                                        l_AnzahlStraengeZuBeschalten, _
                                                                                        0, _
                                                                                        l_InterneVerschaltungsIndex, _
                                                                                        l_AktuelleNeigung, _
                                                                                        l_AktuelleAusrichtung, _
                                                                                         l_PVmodul)

                                        If l_ListeStrangkoppelleitungen Is Nothing Then
                                            l_ListeStrangkoppelleitungen = New List(Of Auslegung.Stufe.Strangkoppelleitung.Data)
                                        End If
                                        l_ListeStrangkoppelleitungen.Add(New Auslegung.Stufe.Strangkoppelleitung.Data(l_Strangkoppelleitung, l_AnzahlStraengeZuBeschalten))

                                        l_AnzahlStraengeZuBeschalten = 0
                                    Else
                                        ' Every other case writes an empty terminal with 0 modules
                                        ' and 0 strings: nothing is left, or the share or
                                        ' remainder is above the node limit. The empty terminal
                                        ' still carries the tilt, azimuth, wiring index and module
                                        ' read from input terminal 0.
                                        l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(l_AnzahlAnschlussklemmenAmWechselrichter, _
                                                                                       l_Anschlussklemme, _
                                                                                       0, _
                                                                                       0, _
                                                                                       0, _
                                                                                       l_InterneVerschaltungsIndex, _
                                                                                       l_AktuelleNeigung, _
                                                                                       l_AktuelleAusrichtung, _
                                                                                         l_PVmodul)
                                    End If


                                    l_IndexAnzahlModuleProStrang = l_AnzahlAnschlussklemmen

                                    If p_AuslegungCancel.Cancel = True Then
                                        Exit Sub
                                    End If

                                Next

                                ' Ends the search once this pass recorded couplers and used up
                                ' every string. Otherwise the next larger terminal count is tried.
                                If l_ListeStrangkoppelleitungen IsNot Nothing Then
                                    If l_AnzahlStraengeZuBeschalten <= 0 Then
                                        Exit For
                                    End If
                                End If

                            End If

                            If p_AuslegungCancel.Cancel = True Then
                                Exit Sub
                            End If
                        Next

                        ' Only a non-empty coupler list turns the copy into a result. The entries
                        ' are wrapped in a DataList and then in a StrangkoppelleitungStufe on the
                        ' copy.
                        If l_ListeStrangkoppelleitungen IsNot Nothing Then


                            If l_ListeStrangkoppelleitungen.Count > 0 Then
                                Dim l_DateFreischalter As New Stufe.Strangkoppelleitung.DataList(l_ListeStrangkoppelleitungen)

                                l_VerschaltungMitZabehoer.Strangkoppelleitung = New Auslegung.Stufe.StrangkoppelleitungStufe(l_DateFreischalter)

                                ' The output list is created on first use, so a caller may pass
                                ' Nothing.
                                If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                                    p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                                End If
                                p_ListeVerschaltungenMitZubehoer.Add(l_VerschaltungMitZabehoer)
                            End If

                        End If

                    Else

                        'Setzen der Strangkoppelleitung am MPPT Tracker
                        Dim l_AnzahlAnschlussklemmen() As Integer
                        ' One entry per MPP tracker, giving the largest number of terminals tried
                        ' for that tracker under the chosen design variant. The loops below index
                        ' both this array and the input's terminal array by tracker index.
                        l_AnzahlAnschlussklemmen = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)

                        Dim l_VerschaltungMitZabehoer As New Verschaltung
                        l_VerschaltungMitZabehoer.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                        l_VerschaltungMitZabehoer.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                        l_VerschaltungMitZabehoer.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                        l_VerschaltungMitZabehoer.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                        l_VerschaltungMitZabehoer.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                        If l_VerschaltungMitZabehoer.ArrAnschlussklemmen Is Nothing Then
                            l_VerschaltungMitZabehoer.ArrAnschlussklemmen = New Auslegung.Anschlussklemme.DataList
                        End If


                        ' Running position in the copy's terminal array. It is shared by all
                        ' trackers, so each tracker's terminals follow those of the tracker before
                        ' it.
                        Dim l_IndexAnschlussklemmenArray As Integer = 0

                        Dim l_ListeStrangkoppelleitungen As List(Of Auslegung.Stufe.Strangkoppelleitung.Data) = Nothing
                        Dim l_IndexAktuellerMPPT As Integer = 0
                        ' Becomes False when any tracker keeps strings that could not be placed.
                        ' Such a copy is then dropped.
                        Dim l_IsSymetrisch As Boolean = True

                        For l_IndexMPPT = 0 To l_AnzahlAnschlussklemmen.GetLength(0) - 1

                            If p_AuslegungCancel.Cancel = True Then
                                Exit Sub
                            End If

                            Dim l_AnzahlStraengeZuBeschalten As Integer
                            Dim l_AktuelleNeigung As Double
                            Dim l_AktuelleAusrichtung As Double
                            Dim l_InterneVerschaltungsIndex As Integer
                            Dim l_PVmodul As IPVModul

                            ' For each tracker, the string count, tilt, azimuth, wiring index and
                            ' module come from the input terminal at that tracker's index. The
                            ' input must therefore hold one terminal entry per tracker, in tracker
                            ' order.
                            l_AnzahlStraengeZuBeschalten = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).AnzahlStrings
                            l_AktuelleNeigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).Neigung
                            l_AktuelleAusrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).Ausrichtung
                            l_InterneVerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).InterneVerschaltungsIndex
                            l_PVmodul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).PVModul


                            ' Candidate c = index + 1 terminals for this tracker, with strings
                            ' split into shares of Ceiling(remaining / c). A fitting candidate
                            ' writes c terminals and uses up the strings. Each later candidate
                            ' then sees 0 strings left and writes one empty terminal.
                            For l_IndexAnschlussklemme = 0 To l_AnzahlAnschlussklemmen(l_IndexMPPT) - 1

                                If p_AuslegungCancel.Cancel = True Then
                                    Exit Sub
                                End If

                                ' Example with 4 strings, 2 candidates and a limit of 2: c = 1
                                ' gives a share of 4, which exceeds the limit, so nothing is
                                ' written and the array position stays. c = 2 gives a share of 2,
                                ' both terminals get 2 strings, and the position advances by 2.
                                Dim l_AnzahlStraengeProAnschlussklemme As Integer = Math.Ceiling(l_AnzahlStraengeZuBeschalten / (l_IndexAnschlussklemme + 1))
                                Dim l_Strangkoppelleitung As IStrangkoppelleitung = Nothing
                                l_Strangkoppelleitung = Suche.getStrangkoppelleitung(p_ListeVonStrangkoppelleitung, l_VerschaltungMitZabehoer.Wechselrichter, l_VerschaltungMitZabehoer.PVModul, 1, p_getStrangkoppelleitung)

                                ' The share must fit the node limit before any terminal of this
                                ' candidate is written.
                                If l_Strangkoppelleitung IsNot Nothing AndAlso l_AnzahlStraengeProAnschlussklemme <= p_MaxAnzahlVonKnotenpunkten Then

                                    If l_AnzahlStraengeZuBeschalten > 0 Then

                                        ' Writes c terminals for this candidate, searching the
                                        ' coupler again before each one with the same arguments as
                                        ' above.
                                        For l_MPPTrackerindex = 0 To l_IndexAnschlussklemme
                                            l_Strangkoppelleitung = Nothing
                                            l_Strangkoppelleitung = Suche.getStrangkoppelleitung(p_ListeVonStrangkoppelleitung, l_VerschaltungMitZabehoer.Wechselrichter, l_VerschaltungMitZabehoer.PVModul, 1, p_getStrangkoppelleitung)


                                            If p_AuslegungCancel.Cancel = True Then
                                                Exit Sub
                                            End If

                                            ' The full share fits, so this terminal gets one share
                                            ' and one coupler entry for it.
                                            If l_AnzahlStraengeZuBeschalten >= l_AnzahlStraengeProAnschlussklemme AndAlso _
                                               l_AnzahlStraengeProAnschlussklemme <= p_MaxAnzahlVonKnotenpunkten Then

                                                l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                                l_IndexAnschlussklemmenArray, _
                                                                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).AnzahlModuleProString, _
                                                                                l_AnzahlStraengeProAnschlussklemme, _
                                                                                l_IndexMPPT, _
                                                                                l_InterneVerschaltungsIndex, _
                                                                                l_AktuelleNeigung, _
                                                                                l_AktuelleAusrichtung, _
                                                                                 l_PVmodul)


                                                l_AnzahlStraengeZuBeschalten = l_AnzahlStraengeZuBeschalten - l_AnzahlStraengeProAnschlussklemme
                                                If l_ListeStrangkoppelleitungen Is Nothing Then
                                                    l_ListeStrangkoppelleitungen = New List(Of Auslegung.Stufe.Strangkoppelleitung.Data)
                                                End If
                                                l_ListeStrangkoppelleitungen.Add(New Auslegung.Stufe.Strangkoppelleitung.Data(l_Strangkoppelleitung, l_AnzahlStraengeProAnschlussklemme))
                                            ElseIf l_AnzahlStraengeZuBeschalten < l_AnzahlStraengeProAnschlussklemme AndAlso _
                                                l_AnzahlStraengeProAnschlussklemme > 0 AndAlso _
                                                l_AnzahlStraengeProAnschlussklemme <= p_MaxAnzahlVonKnotenpunkten Then

                                                ' The remainder is smaller than a share, so this
                                                ' terminal takes it. When an earlier terminal of
                                                ' this candidate already used every string, the
                                                ' remainder is 0: the terminal is written empty and
                                                ' no coupler entry is added.
                                                l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                                l_IndexAnschlussklemmenArray, _
                                                                                p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(l_IndexMPPT).AnzahlModuleProString, _
                                                                                l_AnzahlStraengeZuBeschalten, _
                                                                                l_IndexMPPT, _
                                                                                l_InterneVerschaltungsIndex, _
                                                                                l_AktuelleNeigung, _
                                                                                l_AktuelleAusrichtung, _
                                                                                 l_PVmodul)
                                                If l_ListeStrangkoppelleitungen Is Nothing Then
                                                    l_ListeStrangkoppelleitungen = New List(Of Auslegung.Stufe.Strangkoppelleitung.Data)
                                                End If
                                                If l_AnzahlStraengeZuBeschalten > 0 Then
                                                    l_ListeStrangkoppelleitungen.Add(New Auslegung.Stufe.Strangkoppelleitung.Data(l_Strangkoppelleitung, l_AnzahlStraengeZuBeschalten))
                                                End If
                                                l_AnzahlStraengeZuBeschalten = 0
                                            Else
                                                l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                               l_IndexAnschlussklemmenArray, _
                                                                                0, _
                                                                                0, _
                                                                                l_IndexMPPT, _
                                                                               l_InterneVerschaltungsIndex, _
                                                                                l_AktuelleNeigung, _
                                                                                l_AktuelleAusrichtung, _
                                                                                 l_PVmodul)
                                            End If
                                            ' Each terminal written in this loop takes the next
                                            ' slot in the copy's terminal array.
                                            l_IndexAnschlussklemmenArray = l_IndexAnschlussklemmenArray + 1

                                            If p_AuslegungCancel.Cancel = True Then
                                                Exit Sub
                                            End If
                                        Next

                                    Else
                                        ' An earlier candidate already placed every string, so
                                        ' this candidate writes one empty terminal.
                                        l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                               l_IndexAnschlussklemmenArray, _
                                                                                0, _
                                                                                0, _
                                                                                l_IndexMPPT, _
                                                                               l_InterneVerschaltungsIndex, _
                                                                                l_AktuelleNeigung, _
                                                                                l_AktuelleAusrichtung, _
                                                                                 l_PVmodul)

                                        l_IndexAnschlussklemmenArray = l_IndexAnschlussklemmenArray + 1

                                    End If


                                ElseIf l_AnzahlStraengeZuBeschalten = 0 Then
                                    ' No coupler was found but nothing is left to place, so an
                                    ' empty terminal is still written. With strings left and no
                                    ' fitting candidate, nothing is written and the position does
                                    ' not move.
                                    l_VerschaltungMitZabehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), _
                                                                               l_IndexAnschlussklemmenArray, _
                                                                                0, _
                                                                                0, _
                                                                                l_IndexMPPT, _
                                                                               l_InterneVerschaltungsIndex, _
                                                                                l_AktuelleNeigung, _
                                                                                l_AktuelleAusrichtung, _
                                                                                 l_PVmodul)
                                    l_IndexAnschlussklemmenArray = l_IndexAnschlussklemmenArray + 1


                                End If

                                If p_AuslegungCancel.Cancel = True Then
                                    Exit Sub
                                End If

                            Next

                            ' Strings still left after all candidates for this tracker mark the
                            ' layout as not symmetric.
                            If l_AnzahlStraengeZuBeschalten > 0 Then
                                l_IsSymetrisch = False
                            End If

                            If p_AuslegungCancel.Cancel = True Then
                                Exit Sub
                            End If

                        Next

                        If l_ListeStrangkoppelleitungen IsNot Nothing Then
                            If l_ListeStrangkoppelleitungen.Count > 0 Then

                                ' The copy is added only when every tracker placed all its
                                ' strings. The copy's own IsSymetrisch still holds the input's
                                ' value; this local flag only decides whether the copy is kept.
                                If l_IsSymetrisch = True Then

                                    Dim l_DateFreischalter As New Stufe.Strangkoppelleitung.DataList(l_ListeStrangkoppelleitungen)

                                    l_VerschaltungMitZabehoer.Strangkoppelleitung = New Auslegung.Stufe.StrangkoppelleitungStufe(l_DateFreischalter)


                                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                                        p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                                    End If
                                    p_ListeVerschaltungenMitZubehoer.Add(l_VerschaltungMitZabehoer)
                                End If

                            End If

                        End If
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Picks a DC disconnect switch when the inverter's DCFreischalter flag is False. When
        ''' Suche finds a matching part, it attaches a Freischalter stage to
        ''' p_TechnischVerschaltungenMitZubehoer and rewrites that layout's terminal array in place.
        ''' The terminal attributes are first copied into parallel lists, then the array is reset
        ''' and refilled from them. Without a matching switch, or with an empty tracker list, the
        ''' layout is left unchanged.
        ''' </summary>
        Public Sub SetzteFreischalter(ByRef p_TechnischVerschaltungenMitZubehoer As Verschaltung, _
                                      ByVal p_ListeVonFreischaltern As List(Of [Interface].Elektrik.IFreischalter), _
                                      ByVal p_getFreischalter As Suche.DCFSuche)
            ' Parallel lists filled during collection. Modules per string and string count are
            ' stored per tracker; azimuth, tilt, wiring index and module are stored per present
            ' terminal.
            Dim l_AnzahlModuleProString As New List(Of Integer)
            Dim l_AnzahlSträngePerMppt As New List(Of Integer)
            Dim l_Azimute As New List(Of Double)
            Dim l_Neigungen As New List(Of Double)
            Dim l_InterneVerschaltungsindizes As New List(Of Integer)
            Dim l_PVModule As New List(Of IPVModul)

            If p_TechnischVerschaltungenMitZubehoer.Wechselrichter.DCFreischalter = False Then

                If p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count = 1 Then
                    ' Search criteria for the single-tracker case: the largest modules per string,
                    ' the largest string count, the number of wired terminals and the total number
                    ' of strings.
                    Dim l_MaxAnzahlModuleProString As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getMaxAnzahlModuleProString()
                    Dim l_MaxAnzahlStraengeProString As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getMaxAnzahlStraenge()
                    Dim l_AnzahlBeschalteterAnschlussklemmen As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlbeschalteterAnschlussklemmen()
                    Dim l_AnzahlStraenge As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlStraenge()

                    Dim l_dcfreischalter As [Interface].Elektrik.IFreischalter = Suche.getFreischalter(p_ListeVonFreischaltern, p_TechnischVerschaltungenMitZubehoer.Wechselrichter, p_TechnischVerschaltungenMitZubehoer.PVModul, l_AnzahlBeschalteterAnschlussklemmen, l_MaxAnzahlStraengeProString, _
                                                                                                    l_AnzahlStraenge, l_MaxAnzahlModuleProString, p_getFreischalter)

                    If l_dcfreischalter IsNot Nothing Then
                        Dim l_index As Integer = 0
                        'Details ermitteln
                        p_TechnischVerschaltungenMitZubehoer.DCFreischalterStufe = New Auslegung.Stufe.Freischalter(l_dcfreischalter, p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count)
                        ' j runs over trackers, i over each tracker's terminals, and l_index walks
                        ' the flat terminal array. A Nothing terminal is skipped, so the
                        ' per-terminal lists hold entries only for present terminals.
                        For j = 0 To p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count - 1
                            l_AnzahlModuleProString.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlModuleProString(j))
                            l_AnzahlSträngePerMppt.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlStraenge(j))
                            For i = 0 To p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker(j).AnzahlAnschlussklemmen - 1
                                If p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index) IsNot Nothing Then
                                    l_PVModule.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).PVModul)
                                    l_Azimute.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).Ausrichtung)
                                    l_Neigungen.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).Neigung)
                                    l_InterneVerschaltungsindizes.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).InterneVerschaltungsIndex)

                                End If

                                l_index = l_index + 1
                            Next
                        Next

                        ' Total number of strings in the layout, read before the reset below
                        ' clears the terminals.
                        Dim l_MaxAnzahlModuleStrang As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlStraenge()
                        Dim l_AnzahlModule As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlModuleProString(0)

                        p_TechnischVerschaltungenMitZubehoer.DCFreischalterStufe = New Auslegung.Stufe.Freischalter(l_dcfreischalter, 1)
                        ' Resets the array to the inverter's terminal count, then puts every
                        ' string on terminal 0. That terminal takes tracker 0's modules per string
                        ' and the attributes of the first present terminal; for example, terminals
                        ' holding 3 and 2 strings become one terminal with 5. At least one
                        ' terminal must have been present, or index 0 of the lists does not exist.
                        p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.resetAnschlussklemmen(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischVerschaltungenMitZubehoer.Wechselrichter))
                        p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischVerschaltungenMitZubehoer.Wechselrichter), _
                                                                        0, l_AnzahlModule, l_MaxAnzahlModuleStrang, 0, l_InterneVerschaltungsindizes(0), l_Neigungen(0), l_Azimute(0), l_PVModule(0))
                    End If

                ElseIf p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count > 1 Then
                    ' Multi-tracker criteria use per-tracker maxima, the most wired terminals and
                    ' the most strings at any one tracker, together with the overall largest
                    ' modules per string and string count.
                    Dim l_MaxAnzahlModuleProString As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getMaxAnzahlModuleProString()
                    Dim l_MaxAnzahlStraengeProString As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getMaxAnzahlStraenge()
                    Dim l_MaxAnzahlBeschalteterAnschlussklemmen As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getMaxAnzahlbeschalteterAnschlussklemmen(p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count)
                    ' Passed in the position where the single-tracker branch passes the total
                    ' string count.
                    Dim l_MaxUmberbeschalteterAnschlussklemmen As Integer = p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getMaxAnzahlStraengeAmMPPT(p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count)
                    Dim l_dcfreischalter As [Interface].Elektrik.IFreischalter = Suche.getFreischalter(p_ListeVonFreischaltern, p_TechnischVerschaltungenMitZubehoer.Wechselrichter, p_TechnischVerschaltungenMitZubehoer.PVModul, l_MaxAnzahlBeschalteterAnschlussklemmen, l_MaxAnzahlStraengeProString, _
                                                                                                   l_MaxUmberbeschalteterAnschlussklemmen, l_MaxAnzahlModuleProString, p_getFreischalter)

                    If l_dcfreischalter IsNot Nothing Then
                        Dim l_index As Integer = 0
                        'Details ermitteln
                        p_TechnischVerschaltungenMitZubehoer.DCFreischalterStufe = New Auslegung.Stufe.Freischalter(l_dcfreischalter, p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count)
                        ' Collects the same per-tracker and per-terminal values as the
                        ' single-tracker branch, before the reset below clears the array.
                        For j = 0 To p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count - 1
                            l_AnzahlModuleProString.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlModuleProString(j))
                            l_AnzahlSträngePerMppt.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnzahlStraenge(j))

                            For i = 0 To p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker(j).AnzahlAnschlussklemmen - 1

                                If p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index) IsNot Nothing Then
                                    l_PVModule.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).PVModul)
                                    l_Azimute.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).Ausrichtung)
                                    l_Neigungen.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).Neigung)
                                    l_InterneVerschaltungsindizes.Add(p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.getAnschlussklemme(l_index).InterneVerschaltungsIndex)
                                End If

                                l_index = l_index + 1
                            Next
                        Next

                        'Setzen des Hauptfreischalters für die DC Seite
                        p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.resetAnschlussklemmen(0)

                        ' Refills the array in tracker order. Each tracker's first terminal takes
                        ' all of that tracker's strings and its modules per string; its other
                        ' terminals are written empty. For example, two trackers with two
                        ' terminals each, holding 2+1 and 2+2 strings, become 3, 0, 4, 0.
                        Dim l_AnschlussklemmenArray As Integer = 0
                        For l_MPPT_Tracker_indexx = 0 To p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Count - 1

                            For l_Anschlussklemmen_indexx = 0 To p_TechnischVerschaltungenMitZubehoer.Wechselrichter.ListMPPTracker.Item(l_MPPT_Tracker_indexx).AnzahlAnschlussklemmen - 1

                                If l_Anschlussklemmen_indexx = 0 Then
                                    ' The per-terminal lists are read by array position, which
                                    ' matches only if every terminal was present during
                                    ' collection.
                                    p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischVerschaltungenMitZubehoer.Wechselrichter), _
                                                                l_AnschlussklemmenArray, l_AnzahlModuleProString(l_MPPT_Tracker_indexx), l_AnzahlSträngePerMppt(l_MPPT_Tracker_indexx), l_MPPT_Tracker_indexx, l_InterneVerschaltungsindizes(l_AnschlussklemmenArray), l_Neigungen(l_AnschlussklemmenArray), l_Azimute(l_AnschlussklemmenArray), l_PVModule(l_AnschlussklemmenArray))
                                Else
                                    p_TechnischVerschaltungenMitZubehoer.ArrAnschlussklemmen.setAnschlussklemme(WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischVerschaltungenMitZubehoer.Wechselrichter), _
                                                            l_AnschlussklemmenArray, 0, 0, l_MPPT_Tracker_indexx, l_InterneVerschaltungsindizes(l_AnschlussklemmenArray), l_Neigungen(l_AnschlussklemmenArray), l_Azimute(l_AnschlussklemmenArray), l_PVModule(l_AnschlussklemmenArray))
                                End If

                                ' The position keeps counting across trackers, so it always equals
                                ' the flat terminal index.
                                l_AnschlussklemmenArray = l_AnschlussklemmenArray + 1
                            Next

                        Next

                    End If

                End If

            End If

        End Sub
    End Class
End Namespace
