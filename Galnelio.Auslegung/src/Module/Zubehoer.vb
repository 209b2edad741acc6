' Builds candidate wirings that pair an inverter with a DC optimizer and appends each usable one
' to the caller's list. It handles only inverters with one MPP tracker whose source wiring uses no
' more terminals than the inverter offers. In that case it rebuilds the terminal layout from the
' first source terminal on a fresh base wiring. It then clones that base once per optimizer in the
' transfer parameters. A clone is kept only if the optimizer is compatible, its count is positive
' and the modules wired per string at tracker 0 stay within what the optimizer allows.
Imports Galnelio.[Interface]
Imports Galnelio.[Interface].Elektrik
Imports Galnelio.Berechnung
Imports Galnelio.Typ
Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Auslegung.Stufe

Namespace [Module]

    Partial Public Class Zubehoer


#Region "Konstruktor"

        Public Sub New()

        End Sub
#End Region

#Region "Klemmen"

        ''' <summary>
        ''' The list is passed ByRef so it can be created here when the caller passes Nothing.
        ''' Candidates are only ever added to it, never removed.
        ''' </summary>
        Public Sub SetzeKlemmenSolarEdge(ByRef p_ListeVerschaltungenMitZubehoer As List(Of Verschaltung),
                                         p_TechnischMoeglicheVerschaltung As Verschaltung,
                                         p_AuslegungsVariante As [Enum].AuslegungsVariante,
                                         p_UbergabeParameter As MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen,
                                         p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel)


            ' Returning here leaves the caller's list untouched because nothing has been built
            ' yet.
            If p_AuslegungCancel.Cancel() = True Then
                Exit Sub
            End If

            ' Inverters with more than one tracker fall through every branch, so the method adds
            ' nothing for them.
            If CType(p_TechnischMoeglicheVerschaltung.Wechselrichter, [Interface].Elektrik.IWechselrichter).ListMPPTracker.Count = 1 Then

                ' ### ICH ÜBERNEHME VON EINEM MPPTtracker
                If p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemmen().Length <= Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter) Then

                    Dim basisVerschaltung As New Verschaltung

                    ' The module at tracker 0 takes precedence, and the wiring-wide module is used
                    ' only when that lookup gives Nothing.
                    basisVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.getPVModulAnMPPT(0)
                    If basisVerschaltung.PVModul Is Nothing Then
                        basisVerschaltung.PVModul = p_TechnischMoeglicheVerschaltung.PVModul
                    End If

                    basisVerschaltung.IsSymetrisch = p_TechnischMoeglicheVerschaltung.IsSymetrisch
                    basisVerschaltung.Wechselrichter = p_TechnischMoeglicheVerschaltung.Wechselrichter
                    basisVerschaltung.CosPhi_Eingestellt = p_TechnischMoeglicheVerschaltung.CosPhi_Eingestellt

                    ' A freshly created wiring may carry no terminal list, so one is created
                    ' before setAnschlussklemme is called on it.
                    If basisVerschaltung.ArrAnschlussklemmen Is Nothing Then
                        basisVerschaltung.ArrAnschlussklemmen = New Anschlussklemme.DataList
                    End If

                    ' #### ANSCHLUSSKLEMMEN FÜR DEN MPPT TRACKER
                    Dim anzahlBelegt As Integer = p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlStrings

                    ' Spreads the string count of source terminal 0 over the inverter's terminals,
                    ' one string per terminal. With 3 terminals and 2 strings, terminals 0 and 1
                    ' each get one string of the source's modules-per-string and terminal 2 gets
                    ' none. Any strings beyond the terminal count are dropped.
                    For x As Integer = 0 To Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter) - 1

                        If p_AuslegungCancel.Cancel() = True Then
                            Exit Sub
                        End If

                        If anzahlBelegt > 0 Then
                            ' Each call passes the inverter's total terminal count, the slot
                            ' index, modules per string and a string count of 1. Inclination,
                            ' orientation, internal index and module are all copied from source
                            ' terminal 0.
                            basisVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                  x,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlModuleProString,
                                                                                  1,
                                                                                  0,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)
                            anzahlBelegt -= 1
                        Else
                            ' An unused slot still gets terminal 0's inclination, orientation,
                            ' internal index and module, so every slot carries the same metadata
                            ' and only the module and string counts differ.
                            basisVerschaltung.ArrAnschlussklemmen.setAnschlussklemme(Controller.WechselrichterController.getAnzahlAnschlussklemmen(p_TechnischMoeglicheVerschaltung.Wechselrichter),
                                                                                  x,
                                                                                  0,
                                                                                  0,
                                                                                  0,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).InterneVerschaltungsIndex,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Neigung,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).Ausrichtung,
                                                                                  p_TechnischMoeglicheVerschaltung.ArrAnschlussklemmen.getAnschlussklemme(0).PVModul)
                        End If

                        ' A cancel raised during the loop exits before the list is created or
                        ' touched, so a partly built base wiring is discarded.
                        If p_AuslegungCancel.Cancel() = True Then
                            Exit Sub
                        End If

                    Next

                    If p_ListeVerschaltungenMitZubehoer Is Nothing Then
                        p_ListeVerschaltungenMitZubehoer = New List(Of Verschaltung)
                    End If

                    ' Produces at most one candidate per optimizer entry. The order of candidates
                    ' follows the order of the parameter list.
                    For Each dc As [Interface].Elektrik.IDCOptimierer In p_UbergabeParameter.m_listeVonDCOptmierer

                        ' Compatibility is judged against the base module and the inverter over
                        ' the MPP minimum and maximum temperatures, converted to Decimal.
                        Dim istKompatibel As Boolean = Controller.DCOptimiererController.IstKompatibel(dc,
                                                                                                       basisVerschaltung.PVModul,
                                                                                                       p_TechnischMoeglicheVerschaltung.Wechselrichter,
                                                                                                       CDec(p_UbergabeParameter.m_minTemperatur_gradFuerMpp),
                                                                                                       CDec(p_UbergabeParameter.m_maxTemperatur_grad))

                        ' Each candidate starts from its own Copy of the base, so setting
                        ' DCOptimierer below does not change the base used for the next optimizer.
                        Dim eineVerschaltung As Verschaltung = CType(basisVerschaltung.Copy(), Verschaltung)

                        ' Entries that are Nothing produce no candidate.
                        If Not dc Is Nothing Then
                            If istKompatibel Then

                                ' The optimizer count comes from the candidate itself using the
                                ' MPP minimum temperature, after the optimizer is attached.
                                eineVerschaltung.DCOptimierer = New Stufe.DCOptimierer
                                eineVerschaltung.DCOptimierer.Optimierer = dc

                                ' ### MODUL/STRANG CHARAKTERISTISCH
                                eineVerschaltung.DCOptimierer.Anzahl = eineVerschaltung.getAnzahlOptimizer(CDec(p_UbergabeParameter.m_minTemperatur_gradFuerMpp), dc)

                                ' The upper limit on modules per string at tracker 0 with this
                                ' optimizer, bounded by the maximum power ratio in percent.
                                Dim anzahlImLeistungsbereich As Integer = eineVerschaltung.getMaxAnzahModulelProStrangAnMpptMitDCOptimizer(0, CDec(p_UbergabeParameter.m_maxLeistungsverhaeltinss_prozent))

                                ' If the limit is 20 and 18 modules are wired per string, the
                                ' candidate passes. With 22 wired it is dropped.
                                If anzahlImLeistungsbereich >= eineVerschaltung.getAnzahlModuleProStrangAnMPPT(0) Then
                                    ' A candidate that would need zero optimizers is discarded
                                    ' even when it passes the module check.
                                    If eineVerschaltung.DCOptimierer.Anzahl > 0 Then
                                        p_ListeVerschaltungenMitZubehoer.Add(eineVerschaltung)
                                    End If
                                End If

                            End If
                        End If

                    Next

                End If

            End If

        End Sub
#End Region

    End Class
End Namespace
