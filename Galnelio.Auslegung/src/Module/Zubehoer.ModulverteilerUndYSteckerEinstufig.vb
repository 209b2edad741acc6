' Builds, from one technically possible wiring, a new wiring that adds module distributors and Y
' branch connectors, and appends it to the caller's list only when every needed part was found.
' For an inverter with exactly one MPPT tracker, the strings are spread over the inverter's
' terminals: one terminal is tried, then two and so on, until a distributor fits the split. With
' any other tracker count, each tracker either gets one string per terminal (Tripower variant with
' enough terminals) or is split the same way, and one distributor sized for the largest split is
' searched at the end. The search delegates p_getModulverteiler and p_getYStecker are only passed
' on to Suche. The cancel flag is polled throughout, and every exit comes before the final Add, so
' a cancelled run leaves the output list unchanged.
Imports Galnelio.Berechnung
Imports Galnelio.Interface
Imports Galnelio.Interface.Geodaesie
Imports Galnelio.Geodaesie.Punkte
Imports Galnelio.Auslegung.Anschlussklemme
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.EigenverbrauchOptimierung.UebergabeParameter
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Auslegung.Stufe
Imports Galnelio.Geodaesie.DistanzPolygone
Imports Galnelio.Geodaesie.Polygon.ModulMatrix
Imports Galnelio.Auslegung.VerschattungsBerechnung
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Settings
Imports Galnelio.Interface.Auslegung
Imports Galnelio.Settings
Imports Galnelio.Typ

Namespace [Module]

Partial Public Class Zubehoer

    ''' <summary>
    ''' Besetzt eine einstufige Verschaltung des Modulverteiler und des Y-Stecker
    ''' </summary>
    ''' <param name="p_ListeVerschaltungenMitZubehoer">Wird der Verschaltung hinzugefügt</param>
    ''' <param name="p_TechnischMoeglicheVerschaltung">Verschaltung auf die Zubehör besetzt werden soll</param>
    ''' <param name="p_ListeVonModulverteilern">Liste der zur Verfügung stehenen Modulverteiler</param>
    ''' <param name="p_ListeVonVerbindern">Liste der zu Verfügung stehenen Stecker</param>
    ''' <param name="p_AuslegungsVariante">Auslegungsvariante</param>
    ''' <param name="p_getModulverteiler">Suchfunktion um passenden Modulverteiler zu finden</param>
    ''' <param name="p_getYStecker">Suchfunktion um passenden Y-Stecker zu finden</param>
    ''' <param name="p_Chance">prozentuale Chance, dass solche eine Verschaltung zugelassen wird</param>
    Public Sub SetzteEinstufigeModulVerteilerUndEinstufigenYstecker(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung), ByVal p_TechnischMoeglicheVerschaltung As Verschaltung, ByVal p_ListeVonModulverteilern As List(Of [Interface].Elektrik.IModulverteiler), ByVal p_ListeVonVerbindern As List(Of [Interface].Elektrik.IVerbindung), ByVal p_AuslegungsVariante As AuslegungsVariante, ByVal p_getModulverteiler As Suche.ModulverteilerSuche, ByVal p_getYStecker As Suche.YSteckerSuche, ByVal p_Chance As Integer, ByVal p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)
        ' Without any distributor or connector candidates no accessory wiring can be built, so the
        ' method returns before touching p_ListeVerschaltungenMitZubehoer.
        If p_ListeVonModulverteilern Is Nothing Then Exit Sub
        If p_ListeVonModulverteilern.Count = 0 Then Exit Sub
        If p_ListeVonVerbindern Is Nothing Then Exit Sub
        If p_ListeVonVerbindern.Count = 0 Then Exit Sub
        If p_AuslegungCancel.Cancel Then Exit Sub

        ' These two lists run in parallel, with one entry per terminal written, in write order.
        ' The first holds half the terminal's strings, rounded up, for the Y connector stage. The
        ' second holds 1 for a terminal with strings and 0 for an empty one and becomes
        ' ModulverteilerStufe1.AnzahlList.
        Dim lListeAnzahlInReihe As New List(Of Integer)
        Dim lListeAnzahlStraenge As New List(Of Integer)
        Dim lDCAnschluss As Anschluss
        Dim lAnzahlStraengeMitModulverteiler As Integer
        Dim lAnzahlModuleAnschlussklemmen As Integer
        Dim lMaxAnzahlModuleProString As Integer
        Dim lAnzahlYStecker As Integer
        Dim lNeigung As Double
        Dim lInternerVerschaltungsIndex As Integer
        Dim lAusrichtung As Double
        Dim lPvModul As [Interface].Elektrik.IPVModul
        Dim lNewVerschaltung As Verschaltung

        ' Exactly one tracker takes the single-split path below; zero or several trackers go to
        ' the per-tracker branch.
        If p_TechnischMoeglicheVerschaltung.Wechselrichter.ListMPPTracker.Count = 1 Then

            ' Despite its name, this holds the string count from getAnzahlStraenge. It is
            ' decremented as strings are assigned to terminals.
            lAnzahlModuleAnschlussklemmen = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnzahlStraenge()
            ' The module count per string is taken from the first terminal and written unchanged
            ' to every filled terminal.
            lMaxAnzahlModuleProString = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen()(0).AnzahlModuleProString
            ' The inverter's total terminal count bounds both the number of split attempts and the
            ' number of terminals written.
            Dim lAnzahlAnschlussklemmen As Integer = Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter)

            '1. Verschaltung für einstufigen Abzweigstecker und einstufigen Modulverteiler für einem phasigen Tripower 

            lNewVerschaltung = New Verschaltung
            ' Tilt, azimuth, internal index and module all come from terminal 0 and are copied to
            ' every terminal of the new wiring.
            lNeigung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung
            lAusrichtung = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung
            lInternerVerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex
            lPvModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul

            ' Electrical settings are copied from the source wiring, while the terminal list of
            ' the new wiring is built from scratch below.
            lNewVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
            ' When the source wiring carries no module, the module of terminal 0 is used; it later
            ' supplies TypDCAnschluss for the Y connector search.
            If lNewVerschaltung.PVModul Is Nothing Then lNewVerschaltung.PVModul = lPvModul
            lNewVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
            lNewVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
            lNewVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
            lNewVerschaltung.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

            If lNewVerschaltung.ArrAnschlussklemmen Is Nothing Then lNewVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList

            lAnzahlStraengeMitModulverteiler = 0
            Dim lModulverteilerGefunden As [Interface].Elektrik.IModulverteiler = Nothing
            lAnzahlYStecker = 0

            ' i is the number of terminals the strings are spread over, and the first i for which
            ' a distributor is found wins. Example with 5 strings and 2 terminals: i = 1 puts 5
            ' strings on one terminal, while i = 2 puts up to 3 on each.
            For i = 1 To lAnzahlAnschlussklemmen

                If p_AuslegungCancel.Cancel Then Exit Sub

                'Mit der Tempvariable wird festgestellt, ob die Anzahl der Stinge die in eine Anschlussklemme sollen, Symteterisch zwischen den MPPT-Trackern geteilt werden kann
                '  Hier interssiert es allerdings welche Anzahl in Reihe in eine Anschlussklemme soll. -> daher x2
                Dim lTmpAnzahlParallel As Integer = CInt(Math.Ceiling(lAnzahlModuleAnschlussklemmen / i))
                ' Worked example: 7 strings and i = 2 give 4 strings per terminal and 2 for the
                ' distributor search.
                Dim lTmpAnzahlReihe As Integer = CInt(Math.Ceiling(lTmpAnzahlParallel / 2))
                ' The search receives the rounded-up half as its first argument and the full
                ' per-terminal string count as its fifth. With 5 strings and i = 2, these are 2
                ' and 3.
                lModulverteilerGefunden = Suche.getModulverteiler(lTmpAnzahlReihe, p_ListeVonModulverteilern, lNewVerschaltung.Wechselrichter, lNewVerschaltung.PVModul, lTmpAnzahlParallel, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, 1, False, p_Chance, p_getModulverteiler)

                ' On success, every terminal of the inverter is written, filled ones first and the
                ' rest empty. The terminal list therefore ends with one entry per inverter
                ' terminal.
                If Not lModulverteilerGefunden Is Nothing Then
                    'Wenn nicht symetrisch wird auf beide Anschlussklemmen verteilt
                    For iAnschlussklemme = 0 To lAnzahlAnschlussklemmen - 1
                        If p_AuslegungCancel.Cancel Then Exit Sub

                        ' Full terminals take lTmpAnzahlParallel strings, and each terminal adds
                        ' half its strings, rounded down, as Y connectors. Traced for 5 strings
                        ' and i = 2: terminal 0 gets 3 strings (1 Y connector, list value 2),
                        ' terminal 1 gets the remaining 2 (1 Y connector, list value 1), for 2 Y
                        ' connectors in total.
                        If lAnzahlModuleAnschlussklemmen >= lTmpAnzahlParallel Then
                            ' The argument that the multi-tracker branch fills with the tracker
                            ' index is 0 here.
                            lNewVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(lAnzahlAnschlussklemmen, iAnschlussklemme, lMaxAnzahlModuleProString, lTmpAnzahlParallel, 0, lInternerVerschaltungsIndex, lNeigung, lAusrichtung, lPvModul)
                            lAnzahlModuleAnschlussklemmen -= lTmpAnzahlParallel
                            lAnzahlYStecker += Math.Floor(lTmpAnzahlParallel / 2)
                            lListeAnzahlInReihe.Add(Math.Ceiling(lTmpAnzahlParallel / 2))
                            lListeAnzahlStraenge.Add(1)
                        ElseIf lAnzahlModuleAnschlussklemmen < lTmpAnzahlParallel AndAlso lAnzahlModuleAnschlussklemmen > 0 Then
                            lNewVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(lAnzahlAnschlussklemmen, iAnschlussklemme, lMaxAnzahlModuleProString, lAnzahlModuleAnschlussklemmen, 0, lInternerVerschaltungsIndex, lNeigung, lAusrichtung, lPvModul)
                            lAnzahlYStecker += Math.Floor(lAnzahlModuleAnschlussklemmen / 2)
                            lListeAnzahlInReihe.Add(Math.Ceiling(lAnzahlModuleAnschlussklemmen / 2))
                            lAnzahlModuleAnschlussklemmen = 0
                            lListeAnzahlStraenge.Add(1)
                        Else
                            ' Terminals left without strings are still written, with zero modules
                            ' and zero strings, so that the terminal positions stay in order.
                            lNewVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(lAnzahlAnschlussklemmen, iAnschlussklemme, 0, 0, 0, lInternerVerschaltungsIndex, lNeigung, lAusrichtung, lPvModul)
                            ' Nothing converts to 0 in an Integer list, so empty terminals record
                            ' 0, as in the multi-tracker branch.
                            lListeAnzahlInReihe.Add(Nothing)
                            lListeAnzahlStraenge.Add(0)
                        End If
                        ' This ends equal to i, the number of terminals the split was planned for,
                        ' which becomes the distributor count. With 5 strings and i = 1 it is 1,
                        ' even though the second terminal stays empty.
                        lAnzahlStraengeMitModulverteiler = i
                        If p_AuslegungCancel.Cancel Then Exit Sub

                    Next
                    ' Only the first successful i is written. If no i finds a distributor, nothing
                    ' is written and lModulverteilerGefunden stays Nothing, which blocks the Add
                    ' below.
                    Exit For
                Else
                    If p_AuslegungCancel.Cancel Then Exit Sub

                End If

            Next


            'Ystecker werden immer einpolig benötigt
            lDCAnschluss = lNewVerschaltung.PVModul.TypDCAnschluss

            ' Plug and socket of the Y connector are searched separately for the module's DC
            ' connector type. The stage also receives the total connector count and the
            ' per-terminal list.
            lNewVerschaltung.StufeYStecker1 = New Stufe.YStecker(Suche.getYStecker(lDCAnschluss, Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, lNewVerschaltung.Wechselrichter, lNewVerschaltung.PVModul, 1, p_Chance, p_getYStecker), _
                                          Suche.getYStecker(lDCAnschluss, Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, lNewVerschaltung.Wechselrichter, lNewVerschaltung.PVModul, 1, p_Chance, p_getYStecker), _
                                          lAnzahlYStecker, _
                                          lListeAnzahlInReihe)
            ' The wiring is kept only if a distributor, both Y connector parts, at least one Y
            ' connector and at least one distributor-fed terminal count exist. A single string
            ' gives floor(1 / 2) = 0 Y connectors, so it is rejected here.
            If Not lModulverteilerGefunden Is Nothing Then
                If Not lNewVerschaltung.StufeYStecker1 Is Nothing Then
                    If Not lNewVerschaltung.StufeYStecker1.YSteckerBuchse Is Nothing Then
                        If Not lNewVerschaltung.StufeYStecker1.YSteckerStecker Is Nothing Then
                            If lAnzahlYStecker > 0 Then
                                If lAnzahlStraengeMitModulverteiler > 0 Then
                                    ' The distributor stage receives the found type, the count i
                                    ' and the per-terminal 1/0 list.
                                    lNewVerschaltung.ModulverteilerStufe1 = New Stufe.Modulverteiler(lModulverteilerGefunden, lAnzahlStraengeMitModulverteiler)
                                    lNewVerschaltung.ModulverteilerStufe1.AnzahlList = lListeAnzahlStraenge

                                    ' p_ListeVerschaltungenMitZubehoer is ByRef, so a list created
                                    ' here replaces the caller's Nothing.
                                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                                    p_ListeVerschaltungenMitZubehoer.Add(lNewVerschaltung)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            '2. Verschaltung für einstufigen Abzweigstecker und zweistufigen Modulverteiler für einem phasigen Tripower 

        Else

            ' Holds the number of inverter terminals for each tracker; its first dimension gives
            ' the tracker count iterated below.
            Dim lArrWRAnschlussklemmenProMPPT = getAnschlussklemmenProMPPTVerteilung(p_TechnischMoeglicheVerschaltung.Wechselrichter, p_AuslegungsVariante)

            ' lZugelassen is set to True and not changed before the check, so this block always
            ' runs.
            Dim lZugelassen As Boolean = True

            If lZugelassen Then
                ' As in the single-tracker branch, settings are copied and a fresh terminal list
                ' is built; the module falls back per tracker further down.
                Dim lNewVerschaltungMitZweistufigenModulverteiler = New Verschaltung
                lNewVerschaltungMitZweistufigenModulverteiler.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                lNewVerschaltungMitZweistufigenModulverteiler.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                lNewVerschaltungMitZweistufigenModulverteiler.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                lNewVerschaltungMitZweistufigenModulverteiler.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt
                lNewVerschaltungMitZweistufigenModulverteiler.LeistungsPeak_WproQm = p_TechnischMoeglicheVerschaltung.LeistungsPeak_WproQm

                If lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen Is Nothing Then
                    lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen = New Anschlussklemme.DataList
                End If
                ' This is the running terminal index across all trackers. It starts at 0 and is
                ' incremented for every terminal written, whether filled or empty.
                Dim lanzahlAnschlussklemmen As Integer
                Dim lAnzahlStraengeMitModulverteilerAnschlussklemmen As Integer = 0

                ' Counts the terminals that received strings through the split path. It becomes
                ' the distributor count and must be positive for the wiring to be kept.
                Dim lAnzahlModulverteiler2Stufen As Integer = 0

                Dim lModulverteiler As [Interface].Elektrik.IModulverteiler = Nothing
                ' Holds the largest split seen over all trackers, which the final distributor
                ' search uses. If no tracker takes the split path, both stay at Integer.MinValue,
                ' but then lAnzahlModulverteiler2Stufen is 0 and the wiring is not added.
                Dim lMaxAnzahlReihe As Integer = Integer.MinValue
                Dim lMaxAnzahlParallel As Integer = Integer.MinValue

                For iMPPT = 0 To lArrWRAnschlussklemmenProMPPT.GetLength(0) - 1
                    If p_AuslegungCancel.Cancel Then Exit Sub

                    Dim lAnzahlStraengeProAnschlussklemme As Integer
                    Dim lNeigungsIndex As Double
                    Dim lAusrichtungsIndex As Double
                    Dim lVerschaltungsIndex As Integer
                    ' lpvModul: the method's lPvModul declared above is used here as well
                    ' The source wiring is read with the MPPT index, so its terminal list is
                    ' expected to hold one entry per tracker.
                    lAnzahlStraengeProAnschlussklemme = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).AnzahlStrings
                    lNeigungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).Neigung
                    lAusrichtungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).Ausrichtung
                    lVerschaltungsIndex = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).InterneVerschaltungsIndex
                    lpvModul = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).PVModul


                    ' The tracker's terminal module is used only while the new wiring still has no
                    ' module.
                    If lNewVerschaltungMitZweistufigenModulverteiler.PVModul Is Nothing Then lNewVerschaltungMitZweistufigenModulverteiler.PVModul = lpvModul

                    ' Direct path: in the Tripower variant, with no more strings than this tracker
                    ' has terminals, each string gets its own terminal with no distributor, and
                    ' neither the Y connector count nor the distributor count grows. Example: 2
                    ' strings on 3 terminals fill two terminals with 1 string each and leave one
                    ' empty.
                    If lAnzahlStraengeProAnschlussklemme <= lArrWRAnschlussklemmenProMPPT(iMPPT) AndAlso lAnzahlStraengeProAnschlussklemme > 0 AndAlso p_AuslegungsVariante = AuslegungsVariante.Tripower Then

                        For iEingang = 0 To lArrWRAnschlussklemmenProMPPT(iMPPT) - 1
                            If lAnzahlStraengeProAnschlussklemme > 0 Then
                                ' A filled terminal here records 1 in both lists.
                                lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), lanzahlAnschlussklemmen, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).AnzahlModuleProString, 1, iMPPT, lVerschaltungsIndex, lNeigungsIndex, lAusrichtungsIndex, lpvModul)
                                lAnzahlStraengeProAnschlussklemme -= 1
                                lListeAnzahlInReihe.Add(1)
                                lListeAnzahlStraenge.Add(1)
                            Else
                                lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), lanzahlAnschlussklemmen, 0, 0, iMPPT, lVerschaltungsIndex, lNeigungsIndex, lAusrichtungsIndex, lpvModul)
                                lAnzahlStraengeProAnschlussklemme = 0
                                lListeAnzahlInReihe.Add(0)
                                lListeAnzahlStraenge.Add(0)
                            End If
                            lanzahlAnschlussklemmen += 1
                        Next

                    Else
                        ' Split path: iEingang + 1 terminals are tried in turn. Unlike the
                        ' single-tracker branch, the loop does not stop on success. Once the
                        ' strings are used up, later iterations see a count of 0 and write the
                        ' remaining terminals empty, so the tracker still ends with one entry per
                        ' terminal.
                        For iEingang = 0 To lArrWRAnschlussklemmenProMPPT(iMPPT) - 1
                            If p_AuslegungCancel.Cancel Then Exit Sub

                            ' iEingang + 1 terminals are tried. Example: 5 strings at iEingang = 1
                            ' give lAnzahlReihe 3 and lAnzahlParallel 2.
                            Dim lAnzahlReihe As Integer = CInt(Math.Ceiling(lAnzahlStraengeProAnschlussklemme / (iEingang + 1)))
                            Dim lAnzahlParallel As Integer = CInt(Math.Ceiling(lAnzahlReihe / 2))

                            ' No search is made once all of this tracker's strings are assigned.
                            If lAnzahlStraengeProAnschlussklemme > 0 Then
                                lModulverteiler = Suche.getModulverteiler(lAnzahlParallel, p_ListeVonModulverteilern, lNewVerschaltungMitZweistufigenModulverteiler.Wechselrichter, lNewVerschaltungMitZweistufigenModulverteiler.PVModul, lAnzahlReihe, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, 1, False, p_Chance, p_getModulverteiler)
                            Else
                                lModulverteiler = Nothing
                            End If

                            ' If the search fails while strings remain, nothing is written and the
                            ' next, larger terminal count is tried. If every count fails, this
                            ' tracker gets no terminals and its strings enter no count.
                            If Not lModulverteiler Is Nothing Then

                                If lAnzahlStraengeProAnschlussklemme > 0 Then

                                    ' Only splits with a matching distributor raise the maxima.
                                    If lMaxAnzahlReihe < lAnzahlReihe Then lMaxAnzahlReihe = lAnzahlReihe
                                    If lMaxAnzahlParallel < lAnzahlParallel Then lMaxAnzahlParallel = lAnzahlParallel

                                    ' Writes iEingang + 1 terminals. The rounding up in lAnzahlReihe
                                    ' ensures they take all remaining strings.
                                    For i = 0 To iEingang
                                        If p_AuslegungCancel.Cancel Then Exit Sub

                                        ' The distribution matches the single-tracker branch: full
                                        ' terminals take lAnzahlReihe and the last one takes the
                                        ' remainder, each adding one distributor and floor(strings
                                        ' / 2) Y connectors. For 5 strings at iEingang = 1, this
                                        ' gives 3 and 2 strings, 2 distributors, 2 Y connectors
                                        ' and list values 2 and 1.
                                        If lAnzahlStraengeProAnschlussklemme >= lAnzahlReihe Then
                                            lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), lanzahlAnschlussklemmen, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).AnzahlModuleProString, lAnzahlReihe, iMPPT, lVerschaltungsIndex, lNeigungsIndex, lAusrichtungsIndex, lpvModul)
                                            lAnzahlStraengeProAnschlussklemme -= lAnzahlReihe
                                            lAnzahlModulverteiler2Stufen += 1
                                            lAnzahlStraengeMitModulverteilerAnschlussklemmen += Math.Floor(lAnzahlReihe / 2)
                                            lListeAnzahlInReihe.Add(Math.Ceiling(lAnzahlReihe / 2))
                                            lListeAnzahlStraenge.Add(1)
                                        ElseIf lAnzahlStraengeProAnschlussklemme < lAnzahlReihe AndAlso lAnzahlStraengeProAnschlussklemme > 0 Then
                                            lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), lanzahlAnschlussklemmen, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(iMPPT).AnzahlModuleProString, lAnzahlStraengeProAnschlussklemme, iMPPT, lVerschaltungsIndex, lNeigungsIndex, lAusrichtungsIndex, lpvModul)
                                            lAnzahlStraengeMitModulverteilerAnschlussklemmen += Math.Floor(lAnzahlStraengeProAnschlussklemme / 2)
                                            lAnzahlModulverteiler2Stufen += 1
                                            lListeAnzahlInReihe.Add(Math.Ceiling(lAnzahlStraengeProAnschlussklemme / 2))
                                            lAnzahlStraengeProAnschlussklemme = 0
                                            lListeAnzahlStraenge.Add(1)
                                        Else
                                            ' Reached when the rounded-up split uses up the
                                            ' strings early. For example, 5 strings over 4
                                            ' terminals give 2, 2, 1 and one empty terminal.
                                            lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), lanzahlAnschlussklemmen, 0, 0, iMPPT, lVerschaltungsIndex, lNeigungsIndex, lAusrichtungsIndex, lpvModul)
                                            lListeAnzahlInReihe.Add(0)
                                            lListeAnzahlStraenge.Add(0)
                                        End If
                                        lanzahlAnschlussklemmen += 1


                                        If p_AuslegungCancel.Cancel Then Exit Sub

                                    Next

                                End If


                            ElseIf lAnzahlStraengeProAnschlussklemme = 0 Then

                                ' Writes the terminals left over after a successful split as empty
                                ' ones; they count toward neither distributors nor Y connectors.
                                lNewVerschaltungMitZweistufigenModulverteiler.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter), lanzahlAnschlussklemmen, 0, 0, iMPPT, lVerschaltungsIndex, lNeigungsIndex, lAusrichtungsIndex, lpvModul)
                                lanzahlAnschlussklemmen += 1

                                lListeAnzahlInReihe.Add(0)
                                lListeAnzahlStraenge.Add(0)

                            End If
                            If p_AuslegungCancel.Cancel Then Exit Sub
                        Next

                    End If
                    If p_AuslegungCancel.Cancel Then Exit Sub
                Next

                ' As in the single-tracker branch, the Y connectors are searched with the module's
                ' DC connector type.
                lDCAnschluss = lNewVerschaltungMitZweistufigenModulverteiler.PVModul.TypDCAnschluss
                ' The Y connector count here is the sum over all trackers of half of each split
                ' terminal's strings, rounded down.
                lNewVerschaltungMitZweistufigenModulverteiler.StufeYStecker1 = New Stufe.YStecker(Suche.getYStecker(lDCAnschluss, Stecker.ABZWEIGSTECKER, p_ListeVonVerbindern, lNewVerschaltungMitZweistufigenModulverteiler.Wechselrichter, lNewVerschaltungMitZweistufigenModulverteiler.PVModul, 1, p_Chance, p_getYStecker), _
                                                                                       Suche.getYStecker(lDCAnschluss, Stecker.ABZWEIGBUCHSE, p_ListeVonVerbindern, lNewVerschaltungMitZweistufigenModulverteiler.Wechselrichter, lNewVerschaltungMitZweistufigenModulverteiler.PVModul, 1, p_Chance, p_getYStecker), _
                                                                                       lAnzahlStraengeMitModulverteilerAnschlussklemmen, _
                                                                                       lListeAnzahlInReihe)

                ' One distributor type is searched for the largest split. Example: a 4-string
                ' tracker split at iEingang = 0 gives 4 and 2, and a 5-string tracker split at
                ' iEingang = 1 gives 3 and 2, so the search runs with 2 and 4.
                Dim lModulverteilerStufe2 As [Interface].Elektrik.IModulverteiler = Suche.getModulverteiler(lMaxAnzahlParallel, p_ListeVonModulverteilern, lNewVerschaltungMitZweistufigenModulverteiler.Wechselrichter, lNewVerschaltungMitZweistufigenModulverteiler.PVModul, lMaxAnzahlReihe, p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getMaxAnzahlModuleProString, 1, False, p_Chance, p_getModulverteiler)

                ' The acceptance rule matches the single-tracker branch: a distributor, both Y
                ' connector parts, a positive Y connector count and at least one split terminal.
                If Not lModulverteilerStufe2 Is Nothing Then
                    If Not lNewVerschaltungMitZweistufigenModulverteiler.StufeYStecker1 Is Nothing Then
                        If Not lNewVerschaltungMitZweistufigenModulverteiler.StufeYStecker1.YSteckerBuchse Is Nothing Then
                            If Not lNewVerschaltungMitZweistufigenModulverteiler.StufeYStecker1.YSteckerStecker Is Nothing Then
                                If lAnzahlStraengeMitModulverteilerAnschlussklemmen > 0 Then
                                    If lAnzahlModulverteiler2Stufen > 0 Then
                                        ' The stage count is the number of distributor-fed
                                        ' terminals, not the number of trackers. The 1/0 list
                                        ' covers every terminal written, including direct-path
                                        ' terminals.
                                        lNewVerschaltungMitZweistufigenModulverteiler.ModulverteilerStufe1 = New Stufe.Modulverteiler(lModulverteilerStufe2, lAnzahlModulverteiler2Stufen)
                                        lNewVerschaltungMitZweistufigenModulverteiler.ModulverteilerStufe1.AnzahlList = lListeAnzahlStraenge
                                        ' As in the single-tracker branch, a list created here is
                                        ' handed back to the caller through ByRef.
                                        If p_ListeVerschaltungenMitZubehoer Is Nothing Then p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                                        p_ListeVerschaltungenMitZubehoer.Add(lNewVerschaltungMitZweistufigenModulverteiler)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class

End Namespace
