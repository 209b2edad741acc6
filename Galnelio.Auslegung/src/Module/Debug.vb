' Turns inverter layout results into plain text for debugging, appending everything to a
' StringBuilder the caller supplies. The combination-list and flat-table writers make two passes.
' The first finds the largest terminal-clamp count that WechselrichterController reports for any
' inverter involved. The second hands each connection to one of two block writers, one laid out
' per roof and one per MPP tracker, which pad the clamp lines to that maximum and write empty
' lines for missing components, so blocks of the same layout share one height when padding
' applies. The other writers dump a PV module, an inverter, a limits object and the multi-roof
' design parameters.
Imports Galnelio.Typ
Imports Galnelio.Interface
Imports Galnelio.Interface.Artikel
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.VerschaltungsgrenzenObjekt
Imports System.Text


Namespace [Module]
    ''' <summary>
    ''' Every member only appends to the builder and none reassigns or clears it, so the caller
    ''' creates and reads it; the ByRef parameters are never reassigned here.
    ''' </summary>
    Friend Module Debug

#Region "Kombinationen"
        ''' <summary>
        ''' Writes each combination as three header lines followed by its connections in the
        ''' per-roof layout, each with its repeat count. A Nothing list or a Nothing combination
        ''' collection writes nothing.
        ''' </summary>
        Friend Sub schreibeKombinationslisteMehereDaecherInString(ByVal p_Kombinationen As Kombination.DataList, ByVal p_DachInfo As List(Of MehrereDaecher.UebergabeParameter.DachInfo), ByRef p_Debugstring As StringBuilder)
            If Not p_Kombinationen Is Nothing Then
                If p_Kombinationen.getKombinationen Is Nothing Then Exit Sub


                ' Stays Integer.MinValue if there are no connections; any maximum of zero or less
                ' turns off padding in the block writer, which only pads for values above zero.
                Dim l_MaxAnzahlAnschlussklemmen As Integer = Integer.MinValue
                Dim l_gefundeneAnzahlAnschlussklemmenDurcMPPTracker As Integer
                ' First pass over all connections of all combinations, so that blocks from
                ' different combinations are padded to the same height.
                For Each wdh As Kombination.Data In p_Kombinationen.getKombinationen
                    For Each v As Verschaltung In wdh.getVerschaltungen

                        l_gefundeneAnzahlAnschlussklemmenDurcMPPTracker = Controller.WechselrichterController.getAnzahlAnschlussklemmen(v.Wechselrichter)

                        If l_gefundeneAnzahlAnschlussklemmenDurcMPPTracker > l_MaxAnzahlAnschlussklemmen Then
                            l_MaxAnzahlAnschlussklemmen = Controller.WechselrichterController.getAnzahlAnschlussklemmen(v.Wechselrichter)
                        End If
                    Next
                Next


                ' Second pass: the header lines of a combination, then its connection blocks.
                For Each kombi As Kombination.Data In p_Kombinationen.getKombinationen
                    p_Debugstring.Append("Anzahl_Wechselrichter:" & kombi.getAnzahlWechselrichter & vbNewLine)
                    p_Debugstring.Append("Phasenschieflast_W:" & kombi.getPhasenschieflast_W(True) & vbNewLine)
                    p_Debugstring.Append("Anzahl_Modulverteiler:" & kombi.getAnzahlModulverteiler & vbNewLine)

                    ' An index loop is needed because m_listVerschaltungenWieOft is read at the
                    ' same position as the connection and gives the repeat count. Each
                    ' connection's own CosPhi_Eingestellt is passed as the shift factor.
                    For indexV As Integer = 0 To kombi.getVerschaltungen.Count - 1

                        SchreibeVerschaltungMehrereDaecherInString(kombi.getVerschaltungen()(indexV), p_DachInfo, kombi.m_listVerschaltungenWieOft(indexV), p_Debugstring, kombi.getVerschaltungen()(indexV).CosPhi_Eingestellt, l_MaxAnzahlAnschlussklemmen)

                    Next

                Next
            End If


        End Sub

        ''' <summary>
        ''' Writes one connection as a block: a count line, one line of module counts per roof, the
        ''' clamp lines padded to p_MaxAnzahlASK, one power-ratio line, six component lines and a
        ''' separator. AnzahlVerschlatungen multiplies each roof's module count, so a connection
        ''' used 3 times with 8 modules on a roof shows 24 for that roof.
        ''' </summary>
        Friend Sub SchreibeVerschaltungMehrereDaecherInString(ByVal p_Verschaltung As Verschaltung, ByVal p_DachInfo As List(Of MehrereDaecher.UebergabeParameter.DachInfo), ByVal AnzahlVerschlatungen As Integer, ByRef p_Debugstring As StringBuilder, ByVal p_VerschiebungsFaktor As Double, Optional ByVal p_MaxAnzahlASK As Integer = -1)
            If p_Verschaltung Is Nothing Then Exit Sub

            Dim str_getModuleAufMPP As String = String.Empty
            p_Debugstring.Append("Möglichkeit:" & AnzahlVerschlatungen & vbNewLine)

            For i As Integer = 0 To p_DachInfo.Count - 1

                ' A roof without a tracker in this connection is still listed, with the returned
                ' text in place of the tracker and 0 modules. Every block therefore has one entry
                ' per roof, in the order of p_DachInfo.
                If p_Verschaltung.getMPPTVonDach(p_DachInfo(i).DachID) = "nicht vorhanden" Then

                    str_getModuleAufMPP &= "[" & p_DachInfo(i).DachID & "]:" & p_Verschaltung.getMPPTVonDach(p_DachInfo(i).DachID) & "=" & 0.ToString
                    ' Tabs go only between entries, never after the last one. Two roofs give the
                    ' first entry, a tab, then the second entry, for example "[2]:nicht
                    ' vorhanden=0".
                    If i < p_DachInfo.Count - 1 Then
                        str_getModuleAufMPP &= vbTab
                    End If
                Else
                    str_getModuleAufMPP &= "[" & p_DachInfo(i).DachID & "]:" & _
                     p_Verschaltung.getMPPTVonDach(p_DachInfo(i).DachID) & "=" & _
                     (p_Verschaltung.getAnzahlModuleAufInternerVerschaltungen(p_DachInfo(i).DachID) * AnzahlVerschlatungen).ToString
                    If i < p_DachInfo.Count - 1 Then
                        str_getModuleAufMPP &= vbTab
                    End If
                End If


            Next

            p_Debugstring.Append("getModuleAufMPP: " & str_getModuleAufMPP & vbNewLine)

            Dim anzahlKlemmen As Integer = 0
            ' Writes one line per clamp entry. A Nothing entry still gets an empty line and is
            ' still counted, so later entries keep their line positions.
            For Each wdh As Anschlussklemme.Data In p_Verschaltung.ArrAnschlussklemmen.getAnschlussklemmen
                If Not wdh Is Nothing Then
                    p_Debugstring.Append(wdh.ToString() & vbNewLine)
                Else
                    p_Debugstring.Append(vbNewLine)
                End If
                anzahlKlemmen += 1
            Next
            ' Pads from the written count up to p_MaxAnzahlASK inclusive. With 3 entries and a
            ' maximum of 5, lines are added for i = 3, 4 and 5, giving 6 clamp lines, the same as
            ' any block with up to 6 entries. More entries than that get no padding, and the
            ' default of -1 turns padding off.
            If p_MaxAnzahlASK > 0 Then
                For i As Integer = anzahlKlemmen To p_MaxAnzahlASK

                    p_Debugstring.Append(vbNewLine)
                Next

            End If

            p_Debugstring.Append("  >>  Leverh: " & p_Verschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) & " %" & vbNewLine)
            ' Each of the six component lines below is written either as type times count or as an
            ' empty line, never left out, so the block height does not depend on which components
            ' the connection has.
            If Not p_Verschaltung.DCFreischalterStufe Is Nothing AndAlso Not p_Verschaltung.DCFreischalterStufe.Freischalter Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.DCFreischalterStufe.Freischalter.Typ & " x " & p_Verschaltung.DCFreischalterStufe.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            If Not p_Verschaltung.ModulverteilerStufe1 Is Nothing AndAlso Not p_Verschaltung.ModulverteilerStufe1.Modulverteiler Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.ModulverteilerStufe1.Modulverteiler.Typ & " x " & p_Verschaltung.ModulverteilerStufe1.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            ' Prints the type of the first entry of the coupling-line list, with the number of
            ' entries in the list as the count.
            If Not p_Verschaltung.Strangkoppelleitung Is Nothing AndAlso Not p_Verschaltung.Strangkoppelleitung.StrangkoppelleitungDataList Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.Strangkoppelleitung.StrangkoppelleitungDataList.StrangkoppelleitungData(0).IStrangkoppelleitung.Typ & " x " & p_Verschaltung.Strangkoppelleitung.StrangkoppelleitungDataList.StrangkoppelleitungData.Count & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If

            If Not p_Verschaltung.ModulverteilerStufe2 Is Nothing AndAlso Not p_Verschaltung.ModulverteilerStufe2.Modulverteiler Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.ModulverteilerStufe2.Modulverteiler.Typ & " x " & p_Verschaltung.ModulverteilerStufe2.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            ' Both the socket and the plug of the Y-connector stage must be present, but only the
            ' socket's type is printed, together with the stage's count.
            If Not p_Verschaltung.StufeYStecker1 Is Nothing AndAlso Not p_Verschaltung.StufeYStecker1.YSteckerBuchse Is Nothing AndAlso Not p_Verschaltung.StufeYStecker1.YSteckerStecker Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.StufeYStecker1.YSteckerBuchse.Typ & " x " & p_Verschaltung.StufeYStecker1.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If


            If Not p_Verschaltung.StufeYStecker2 Is Nothing AndAlso Not p_Verschaltung.StufeYStecker2.YSteckerBuchse Is Nothing AndAlso Not p_Verschaltung.StufeYStecker2.YSteckerStecker Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.StufeYStecker2.YSteckerBuchse.Typ & " x " & p_Verschaltung.StufeYStecker2.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            ' The separator line closes every block, so blocks can be told apart when padding
            ' lines are empty.
            p_Debugstring.Append("================================================================================" & vbNewLine)

        End Sub

        ''' <summary>
        ''' Writes the module's article data, its efficiency, and its voltages and currents in
        ''' current and initial form with their temperature coefficients, between two empty lines. A
        ''' Nothing module writes nothing.
        ''' </summary>
        Friend Sub SchreibeModulInString(ByVal p_pvModul As IPVModul, ByRef p_Debugstring As StringBuilder)
            If p_pvModul Is Nothing Then Exit Sub

            p_Debugstring.Append(vbNewLine)
            p_Debugstring.Append("Hersteller: " & p_pvModul.Hersteller & vbNewLine)
            p_Debugstring.Append("Typ: " & p_pvModul.Typ & vbNewLine)
            p_Debugstring.Append("Artikelnummer: " & p_pvModul.Artikelnummer & vbNewLine)
            p_Debugstring.Append("Zellenmaterial: " & p_pvModul.Zellenmaterial.ToString & vbNewLine)
            p_Debugstring.Append("Technologie: " & p_pvModul.Zelltechnologie.ToString & vbNewLine)
            ' The efficiency is multiplied by 100 to match the percent label, so 0.2 prints as 20.
            p_Debugstring.Append("ETA_STC (%): " & (p_pvModul.ETA_STC_absolut * 100) & vbNewLine)
            p_Debugstring.Append("Umpp: " & p_pvModul.Umpp_V & vbNewLine)
            p_Debugstring.Append("Umpp_Initial: " & p_pvModul.Umpp_Initial_V & vbNewLine)
            p_Debugstring.Append("Uoc: " & p_pvModul.Uoc_V & vbNewLine)
            p_Debugstring.Append("Uoc_Initial: " & p_pvModul.Uoc_Initial_V & vbNewLine)
            p_Debugstring.Append("Impp: " & p_pvModul.Impp_A & vbNewLine)
            p_Debugstring.Append("Impp_Initial: " & p_pvModul.Impp_Initial_A & vbNewLine)
            p_Debugstring.Append("Isc: " & p_pvModul.Isc_A & vbNewLine)
            p_Debugstring.Append("Isc_Initial: " & p_pvModul.Isc_Initial_A & vbNewLine)
            p_Debugstring.Append("Pmpp: " & p_pvModul.Pmpp_W & vbNewLine)
            p_Debugstring.Append("UmaxSystem: " & p_pvModul.UmaxSystem_V & vbNewLine)
            p_Debugstring.Append("TK_Umpp (V / K): " & p_pvModul.TK_Umpp_VproK & vbNewLine)
            p_Debugstring.Append("TK_Initial_Umpp (V / K): " & p_pvModul.TK_Initial_Umpp_VproK & vbNewLine)
            p_Debugstring.Append("TK_Uoc (V / K): " & p_pvModul.TK_Uoc_VproK & vbNewLine)
            p_Debugstring.Append("TK_Initial_Uoc (V / K): " & p_pvModul.TK_Initial_Uoc_VproK & vbNewLine)
            p_Debugstring.Append("TK_Impp (A / K): " & p_pvModul.TK_Impp_AproK & vbNewLine)
            p_Debugstring.Append("TK_Initial_Impp (A / K): " & p_pvModul.TK_Initial_Impp_AproK & vbNewLine)
            p_Debugstring.Append("TK_Isc (A / K): " & p_pvModul.TK_Isc_AproK & vbNewLine)
            p_Debugstring.Append("TK_Initial_Isc (A / K): " & p_pvModul.TK_Initial_Isc_AproK & vbNewLine)
            p_Debugstring.Append(vbNewLine)
        End Sub

        ''' <summary>
        ''' This writes the article data and the electrical limits of an inverter, per MPP tracker where the inverter gives
        ''' them. A Nothing inverter writes nothing.
        ''' </summary>
        Friend Sub SchreibeWechselrichterInString(ByVal p_Wechselrichter As IWechselrichter, ByRef p_Debugstring As StringBuilder)
            ' Unlike the other writers, this one also returns when the builder itself is Nothing.
            If p_Wechselrichter Is Nothing OrElse p_Debugstring Is Nothing Then Exit Sub

            p_Debugstring.Append(vbNewLine)
            p_Debugstring.Append("Hersteller: " & p_Wechselrichter.Hersteller & vbNewLine)
            p_Debugstring.Append("Typ: " & p_Wechselrichter.Typ & vbNewLine)
            p_Debugstring.Append("Artikelnummer: " & p_Wechselrichter.Artikelnummer & vbNewLine)
            p_Debugstring.Append("PacNenn (VA): " & p_Wechselrichter.PacNenn_VA & vbNewLine)
            p_Debugstring.Append("PacMax (VA): " & p_Wechselrichter.PacMax_VA & vbNewLine)
            p_Debugstring.Append("PdcNenn (W): " & p_Wechselrichter.PdcNenn_W & vbNewLine)
            p_Debugstring.Append("UdcMax (V): " & p_Wechselrichter.UdcMax_V & vbNewLine)
            p_Debugstring.Append("UmppMin (V): " & p_Wechselrichter.UmppMin_V & vbNewLine)
            p_Debugstring.Append("UmppMax (V): " & p_Wechselrichter.UmppMax_V & vbNewLine)
            p_Debugstring.Append("Einspeisephasen: " & p_Wechselrichter.AnzahlEinspeisePhasen & vbNewLine)
            ' Trackers are numbered from 0 here, while the per-tracker connection block numbers
            ' them from 1. An inverter with two trackers gives "MPPT 0" and "MPPT 1".
            For i_MPPT As Integer = 0 To p_Wechselrichter.AnzahlMppTracker - 1
                p_Debugstring.Append("MPPT " & i_MPPT & ": Anschlussklemmen " & p_Wechselrichter.getAnzahlAnschlussklemmen(i_MPPT) &
                                     ", IdcMax (A) " & p_Wechselrichter.getIdcMax_A(i_MPPT) &
                                     ", PdcMax (W) " & p_Wechselrichter.getPdcMax_W(i_MPPT) & vbNewLine)
            Next
            p_Debugstring.Append(vbNewLine)
        End Sub

        ''' <summary>
        ''' Writes one connection in the per-tracker layout: module counts per tracker, clamp lines
        ''' padded as in the per-roof writer, two power-ratio lines, six component lines and a
        ''' separator. It has no count line but one more ratio line, so its blocks have the same
        ''' height as per-roof blocks with the same padding.
        ''' </summary>
        Friend Sub SchreibeVerschaltungInString(ByVal p_Verschaltung As Verschaltung, ByRef p_Debugstring As StringBuilder, ByVal p_VerschiebungsFaktor As Double, Optional ByVal p_MaxAnzahlASK As Integer = -1)
            If p_Verschaltung Is Nothing Then Exit Sub

            Dim str_getModuleAufMPP As String = String.Empty
            ' One entry per tracker in the inverter's ListMPPTracker, numbered from 1, giving the
            ' index of the internal connection on that tracker and modules per string times
            ' strings. For 10 modules in 2 strings, the entry ends in "=20".
            For i As Integer = 0 To p_Verschaltung.Wechselrichter.ListMPPTracker.Count - 1
                str_getModuleAufMPP &= "MPPT" & (i + 1).ToString & ":" & _
                 p_Verschaltung.getInterneVerschaltungIndexAnMPPT(i) & "=" & _
                 (p_Verschaltung.getAnzahlModuleProStrangAnMPPT(i) * p_Verschaltung.getAnzahlStraengeAnMPPT(i)).ToString
                If i < p_Verschaltung.Wechselrichter.ListMPPTracker.Count - 1 Then
                    str_getModuleAufMPP &= vbTab
                End If
            Next

            p_Debugstring.Append("getModuleAufMPP: " & str_getModuleAufMPP & vbNewLine)

            Dim anzahlKlemmen As Integer = 0
            For Each wdh As Anschlussklemme.Data In p_Verschaltung.ArrAnschlussklemmen.getAnschlussklemmen
                If Not wdh Is Nothing Then
                    p_Debugstring.Append(wdh.ToString() & vbNewLine)
                Else
                    p_Debugstring.Append(vbNewLine)
                End If
                anzahlKlemmen += 1
            Next
            ' Same padding rule as in the per-roof writer: blank lines from the written count up
            ' to p_MaxAnzahlASK inclusive, and none when it is zero or less.
            If p_MaxAnzahlASK > 0 Then
                For i As Integer = anzahlKlemmen To p_MaxAnzahlASK
                    p_Debugstring.Append(vbNewLine)
                Next
            End If

            ' The two ratio calls differ only in their first argument, True and then False, and
            ' the second line is labelled "(alle)".
            p_Debugstring.Append("  >>  Leverh: " & p_Verschaltung.getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) & " %" & vbNewLine)
            p_Debugstring.Append("  >>  Leverh (alle): " & p_Verschaltung.getLeistungsverhaeltnis_prozent(False, False, p_VerschiebungsFaktor) & " %" & vbNewLine)
            If Not p_Verschaltung.DCFreischalterStufe Is Nothing AndAlso Not p_Verschaltung.DCFreischalterStufe.Freischalter Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.DCFreischalterStufe.Freischalter.Typ & " x " & p_Verschaltung.DCFreischalterStufe.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            If Not p_Verschaltung.ModulverteilerStufe1 Is Nothing AndAlso Not p_Verschaltung.ModulverteilerStufe1.Modulverteiler Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.ModulverteilerStufe1.Modulverteiler.Typ & " x " & p_Verschaltung.ModulverteilerStufe1.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            If Not p_Verschaltung.Strangkoppelleitung Is Nothing AndAlso Not p_Verschaltung.Strangkoppelleitung.StrangkoppelleitungDataList Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.Strangkoppelleitung.StrangkoppelleitungDataList.StrangkoppelleitungData(0).IStrangkoppelleitung.Typ & " x " & p_Verschaltung.Strangkoppelleitung.StrangkoppelleitungDataList.StrangkoppelleitungData.Count & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            If Not p_Verschaltung.ModulverteilerStufe2 Is Nothing AndAlso Not p_Verschaltung.ModulverteilerStufe2.Modulverteiler Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.ModulverteilerStufe2.Modulverteiler.Typ & " x " & p_Verschaltung.ModulverteilerStufe2.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            If Not p_Verschaltung.StufeYStecker1 Is Nothing AndAlso Not p_Verschaltung.StufeYStecker1.YSteckerBuchse Is Nothing AndAlso Not p_Verschaltung.StufeYStecker1.YSteckerStecker Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.StufeYStecker1.YSteckerBuchse.Typ & " x " & p_Verschaltung.StufeYStecker1.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            If Not p_Verschaltung.StufeYStecker2 Is Nothing AndAlso Not p_Verschaltung.StufeYStecker2.YSteckerBuchse Is Nothing AndAlso Not p_Verschaltung.StufeYStecker2.YSteckerStecker Is Nothing Then
                p_Debugstring.Append("  >>" & p_Verschaltung.StufeYStecker2.YSteckerBuchse.Typ & " x " & p_Verschaltung.StufeYStecker2.Anzahl & vbNewLine)
            Else
                p_Debugstring.Append(vbNewLine)
            End If
            p_Debugstring.Append("================================================================================" & vbNewLine)

        End Sub

        ''' <summary>
        ''' Treats the object as a Hashtable whose values are connections and ignores the keys. Each
        ''' value is written in the per-tracker layout with its own CosPhi_Eingestellt as the shift
        ''' factor. A Nothing table writes nothing, and any other type fails in the cast.
        ''' </summary>
        Friend Sub schreibeFlacheTabelleInString(ByVal p_flacheTabelle As Object, ByRef p_Debugstring As StringBuilder)
            Dim l_enumerator As IDictionaryEnumerator
            Dim l_MaxAnzahlAnschlussklemmen As Integer
            If p_flacheTabelle Is Nothing Then Exit Sub

            ' Both passes use this one enumerator, so the Reset below is required; without it the
            ' write loop would find no entries left.
            l_enumerator = CType(p_flacheTabelle, Hashtable).GetEnumerator

            l_MaxAnzahlAnschlussklemmen = Integer.MinValue
            ' First pass: the largest clamp count among the inverters of all values in the table.
            While l_enumerator.MoveNext
                Dim _Anzahlanschlussklemmen As Integer = Controller.WechselrichterController.getAnzahlAnschlussklemmen(CType(l_enumerator.Value, Verschaltung).Wechselrichter)

                If _Anzahlanschlussklemmen > l_MaxAnzahlAnschlussklemmen Then
                    l_MaxAnzahlAnschlussklemmen = Controller.WechselrichterController.getAnzahlAnschlussklemmen(CType(l_enumerator.Value, Verschaltung).Wechselrichter)
                End If

            End While
            l_enumerator.Reset()
            ' Blocks come out in the Hashtable's enumeration order, which follows hashing, not
            ' insertion order or key order.
            While l_enumerator.MoveNext

                SchreibeVerschaltungInString(CType(l_enumerator.Value, Verschaltung), p_Debugstring, CType(l_enumerator.Value, Verschaltung).CosPhi_Eingestellt, l_MaxAnzahlAnschlussklemmen)
            End While

        End Sub
        ''' <summary>
        ''' Schreibt die Verschaltungsgrenzen-Tabelle in String
        ''' </summary>
        Friend Sub schreibeFlacheTabelleMehereDaecherInString(ByVal p_flacheTabelle As Object, ByVal p_ListeDachinfo As List(Of Auslegung.MehrereDaecher.UebergabeParameter.DachInfo), ByRef p_Debugstring As StringBuilder, ByVal p_VerschiebungsFaktor As Double)
            Dim l_enumerator As IDictionaryEnumerator
            Dim l_MaxAnzahlAnschlussklemmen As Integer
            If p_flacheTabelle Is Nothing Then Exit Sub

            l_enumerator = CType(p_flacheTabelle, Hashtable).GetEnumerator

            l_MaxAnzahlAnschlussklemmen = Integer.MinValue
            While l_enumerator.MoveNext
                Dim _Anzahlanschlussklemmen As Integer = Controller.WechselrichterController.getAnzahlAnschlussklemmen(CType(l_enumerator.Value, Verschaltung).Wechselrichter)

                If _Anzahlanschlussklemmen > l_MaxAnzahlAnschlussklemmen Then
                    l_MaxAnzahlAnschlussklemmen = Controller.WechselrichterController.getAnzahlAnschlussklemmen(CType(l_enumerator.Value, Verschaltung).Wechselrichter)
                End If


            End While
            ' The same enumerator is reused, so it has to be reset before the writing pass.
            l_enumerator.Reset()
            While l_enumerator.MoveNext

                SchreibeVerschaltungMehrereDaecherInString(CType(l_enumerator.Value, Verschaltung), p_ListeDachinfo, 1, p_Debugstring, p_VerschiebungsFaktor, l_MaxAnzahlAnschlussklemmen)
            End While

        End Sub

        ''' <summary>
        ''' Per-tracker counterpart of the multi-roof combination writer. It has the same maximum
        ''' pass and header lines, but connections carry no repeat count, so a For Each over them is
        ''' enough.
        ''' </summary>
        Friend Sub schreibeKombinationslisteInString(ByVal p_Kombinationen As Kombination.DataList, ByRef p_Debugstring As StringBuilder)
            If Not p_Kombinationen Is Nothing Then
                If p_Kombinationen.getKombinationen Is Nothing Then Exit Sub


                Dim l_MaxAnzahlAnschlussklemmen As Integer = Integer.MinValue
                Dim l_gefundeneAnzahlAnschlussklemmenDurcMPPTracker As Integer
                For Each wdh As Kombination.Data In p_Kombinationen.getKombinationen
                    For Each v As Verschaltung In wdh.getVerschaltungen

                        l_gefundeneAnzahlAnschlussklemmenDurcMPPTracker = Controller.WechselrichterController.getAnzahlAnschlussklemmen(v.Wechselrichter)

                        If l_gefundeneAnzahlAnschlussklemmenDurcMPPTracker > l_MaxAnzahlAnschlussklemmen Then
                            l_MaxAnzahlAnschlussklemmen = Controller.WechselrichterController.getAnzahlAnschlussklemmen(v.Wechselrichter)
                        End If
                    Next
                Next


                For Each kombi As Kombination.Data In p_Kombinationen.getKombinationen
                    p_Debugstring.Append("Anzahl_Wechselrichter:" & kombi.getAnzahlWechselrichter & vbNewLine)
                    p_Debugstring.Append("Phasenschieflast_W:" & kombi.getPhasenschieflast_W(True) & vbNewLine)
                    p_Debugstring.Append("Anzahl_Modulverteiler:" & kombi.getAnzahlModulverteiler & vbNewLine)

                    ' Each connection passes its own CosPhi_Eingestellt and the shared maximum, so
                    ' all blocks of the list are padded alike.
                    For Each v As Verschaltung In kombi.getVerschaltungen
                        SchreibeVerschaltungInString(v, p_Debugstring, v.CosPhi_Eingestellt, l_MaxAnzahlAnschlussklemmen)
                    Next

                Next
            End If

        End Sub

#End Region
#Region "VerschaltungsgrenzenObjekt"
        ''' <summary>
        ''' Casts the object to TechnischeGrenzen and writes its module first, then the string,
        ''' module and power limits. The default p_DachID of -1 leaves out the roof line.
        ''' </summary>
        Friend Sub VerschaltungsgrenzeInString(ByVal p_Verschaltungsgrenze As Object, ByRef p_Debugstring As StringBuilder, Optional ByVal p_DachID As Integer = -1)
            Dim objekt As TechnischeGrenzen
            If p_Verschaltungsgrenze Is Nothing Then Exit Sub

            SchreibeModulInString(CType(p_Verschaltungsgrenze, TechnischeGrenzen).PVModul, p_Debugstring)
            If p_DachID <> -1 Then
                p_Debugstring.Append("DachID: " & p_DachID & vbNewLine)
            End If

            objekt = CType(p_Verschaltungsgrenze, TechnischeGrenzen)
            p_Debugstring.Append("min Anzahl Stk: " & objekt.minAnzStrings & vbNewLine)
            p_Debugstring.Append("max Anzahl Stk: " & objekt.maxAnzStrings & vbNewLine)

            ' Maximum strings per tracker go on a single line as tracker number from 1, tab,
            ' value, tab. Trackers with 3 and 2 strings give "1", "3", "2", "2", each followed by
            ' a tab. An empty or missing array writes no line.
            If Not objekt.maxAnzStringsProMPPTracker Is Nothing AndAlso objekt.maxAnzStringsProMPPTracker.GetLength(0) > 0 Then
                For j As Integer = 0 To objekt.maxAnzStringsProMPPTracker.GetLength(0) - 1
                    p_Debugstring.Append("" & (j + 1) & vbTab & objekt.maxAnzStringsProMPPTracker(j) & vbTab)
                Next
                p_Debugstring.Append(vbNewLine)
            End If

            ' Only the first element of each per-string module limit array is printed.
            p_Debugstring.Append("min Anzahl Modules pro String: " & objekt.minAnzModuleProString(0) & vbNewLine)
            p_Debugstring.Append("Max Anzahl Modules pro String: " & objekt.maxAnzModuleProString(0) & vbNewLine)
            p_Debugstring.Append("min Anzahl Modules am Wechselrichter: " & objekt.minAnzModuleAmWechselrichter & vbNewLine)
            p_Debugstring.Append("Max Anzahl Modules am Wechselrichter: " & objekt.maxAnzModuleAmWechselrichter & vbNewLine)
            p_Debugstring.Append("Bezugsleistung: " & objekt.bezugsleistung & vbNewLine)
            p_Debugstring.Append("Max Anzahl Knotenpunkte Strangkoppelleitung: " & objekt.MaxAnzahlKnotenpunkteStrangkoppelleitung & vbNewLine)

            objekt = Nothing

        End Sub
#End Region
#Region "Auslegungs Parameter"
        ''' <summary>
        ''' Casts the object to the multi-roof parameter type and writes irradiance, the temperature
        ''' limits and the power-ratio limits. Then it writes each non-empty component list,
        ''' numbered from 1 by type, and last the shift factor.
        ''' </summary>
        Friend Sub AuslegungsparameterInStringMehrereDaecher(ByVal p_Verschaltungsgrenze As Object, ByRef p_Debugstring As StringBuilder)
            Dim objekt As Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen

            objekt = CType(p_Verschaltungsgrenze, Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen)
            p_Debugstring.Append("Einstrahlung (W/qm): " & objekt.m_Einstrahlung_W_pro_qm & vbNewLine)
            p_Debugstring.Append("min Temperatur MPP (Grad): " & objekt.m_minTemperatur_gradFuerMpp & vbNewLine)
            p_Debugstring.Append("min Temperatur Leerlauf (Grad): " & objekt.m_minTemperatur_gradFuerLeerlauf & vbNewLine)
            p_Debugstring.Append("Max Temp (Grad): " & objekt.m_maxTemperatur_grad & vbNewLine)
            p_Debugstring.Append("Min LeistungsVeh (prozent): " & objekt.m_minLeistungsverhaeltinss_prozent & vbNewLine)
            p_Debugstring.Append("Max LeistungsVeh (prozent): " & objekt.m_maxLeistungsverhaeltinss_prozent & vbNewLine)

            ' Empty or missing component lists write no line at all, so a list's absence shows
            ' only as missing numbered lines.
            If Not objekt.m_ListeVonModulverteilern Is Nothing AndAlso objekt.m_ListeVonModulverteilern.Count > 0 Then
                For j As Integer = 0 To objekt.m_ListeVonModulverteilern.Count - 1
                    p_Debugstring.Append((j + 1) & ": Modulverteiler: " & objekt.m_ListeVonModulverteilern(j).Typ & vbNewLine)
                Next
            End If

            If Not objekt.m_ListeVonVerbindern Is Nothing AndAlso objekt.m_ListeVonVerbindern.Count > 0 Then
                For j As Integer = 0 To objekt.m_ListeVonVerbindern.Count - 1
                    p_Debugstring.Append((j + 1) & ": Verbinder: " & objekt.m_ListeVonVerbindern(j).Typ & vbNewLine)
                Next
            End If

            If Not objekt.m_listeVonFreischaltern Is Nothing AndAlso objekt.m_listeVonFreischaltern.Count > 0 Then
                For j As Integer = 0 To objekt.m_listeVonFreischaltern.Count - 1
                    p_Debugstring.Append((j + 1) & ": Freischalter: " & objekt.m_listeVonFreischaltern(j).Typ & vbNewLine)
                Next
            End If

            If Not objekt.m_listeVonStrangkoppelleitung Is Nothing AndAlso objekt.m_listeVonStrangkoppelleitung.Count > 0 Then
                For j As Integer = 0 To objekt.m_listeVonStrangkoppelleitung.Count - 1
                    p_Debugstring.Append((j + 1) & ": Strangkoppelleitung: " & objekt.m_listeVonStrangkoppelleitung(j).Typ & vbNewLine)
                Next
            End If

            p_Debugstring.Append("VerschiebungsFaktor: " & objekt.m_VerschiebungsFaktor & vbNewLine)
            objekt = Nothing
        End Sub

#End Region
    End Module
End Namespace
