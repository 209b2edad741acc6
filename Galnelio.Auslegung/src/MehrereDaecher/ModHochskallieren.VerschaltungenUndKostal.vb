' Builds the list of Verschaltung candidates in two stages and holds helpers that order or select
' among them. getVerschaltungen lets TechnischMoeglicheVerschaltungBerechnen compute the
' technically possible wirings from one parameter object, then hands that list to
' VerschaltungMitZubehoerBerechnen, whose Ergebnis becomes the result. CompareKombiNachAnzWR
' orders combinations by inverter count, getAuselgungsVariante looks up a variant per article
' number, and fillHashtable_Kostal decides whether a candidate overwrites the Verschaltung stored
' under a key or is passed on to fillHashtable. getVerschaltungen and fillHashtable_Kostal both
' stop early once the shared AuslegungCancel reports Cancel.
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Auslegung.Invertercheck


Namespace MehrereDaecher
Partial Public Module ModHochskallieren

    ''' <summary>
    ''' Comparer over getAnzahlWechselrichter, giving ascending order: x with 2 inverters and y with
    ''' 3 returns -1, so combinations with fewer inverters sort first.
    ''' </summary>
    Private Function CompareKombiNachAnzWR(ByVal x As Object, ByVal y As Object) As Integer

        If getAnzahlWechselrichter(x) = getAnzahlWechselrichter(y) Then
            Return 0
        End If

        If getAnzahlWechselrichter(x) > getAnzahlWechselrichter(y) Then
            Return 1
        End If

        If getAnzahlWechselrichter(x) < getAnzahlWechselrichter(y) Then
            Return -1
        End If

        ' Reached only if none of the three comparisons above held.
        Return 0

    End Function

    ''' <summary>
    ''' Runs the two calculation stages in fixed order, because the accessory stage consumes the
    ''' stage-one list, and uses the same cancel object and multithread flag in both.
    ''' </summary>
    Public Function getVerschaltungen( _
                                       ByRef p_UebergabeParameter_getVerschaltungen As UebergabeParameter_getVerschaltungen, _
                                       ByVal p_Multithread As Boolean _
                                        ) As List(Of Verschaltung)

        Dim erg As List(Of Verschaltung)
        Dim verschaltungBerechnen As TechnischMoeglicheVerschaltungBerechnen
        Dim verschaltungMitZubehoerBerechnen As VerschaltungMitZubehoerBerechnen
        Dim listeTechnischMoeglicher As List(Of Verschaltung)

        ' A missing parameter object yields Nothing, not an empty list, so callers have to test
        ' for Nothing.
        If p_UebergabeParameter_getVerschaltungen Is Nothing Then
            Return Nothing
        End If

        With p_UebergabeParameter_getVerschaltungen

            ' Checked before any debug output or calculation, so a cancelled run creates neither
            ' calculator.
            If .m_AuslegungCancel.Cancel Then
                Return Nothing
            End If

            ' The parameter dump is written only when the flag is set and the target string object
            ' exists; the accessory debug string below follows the same rule.
            If (.m_schreibeDebugstringTechnischMoeglicheVerschaltungan AndAlso Not .m_DebugstringTechnischMoeglicheVerschaltungen Is Nothing) Then
                [Module].Debug.AuslegungsparameterInStringMehrereDaecher(p_UebergabeParameter_getVerschaltungen, .m_DebugstringTechnischMoeglicheVerschaltungen)
            End If
            If (.m_schreibeDebugstringVerschaltungenMitZubehoer AndAlso Not .m_DebugstringVerschaltungenMitZubehoer Is Nothing) Then
                [Module].Debug.AuslegungsparameterInStringMehrereDaecher(p_UebergabeParameter_getVerschaltungen, .m_DebugstringVerschaltungenMitZubehoer)
            End If

            ' Stage one receives roof data, inverter, irradiation, temperature limits and the
            ' power-ratio range in percent, along with string coupling lines and DC optimizers.
            verschaltungBerechnen = New TechnischMoeglicheVerschaltungBerechnen( _
                                                                    .m_ListeDachInfo, _
                                                                     .m_Wechselrichter, _
                                                                    .m_Einstrahlung_W_pro_qm, _
                                                                    .m_minTemperatur_gradFuerMpp, _
                                                                     .m_maxTemperatur_grad, _
                                                                        .m_minLeistungsverhaeltinss_prozent, _
                                                                      .m_maxLeistungsverhaeltinss_prozent, _
                                                                     .m_InitialwerteVerwenden, _
                                                                         .m_AuslegungCancel, _
                                                                       .m_IstStrangWechsleichterBeachten, _
                                                                       .m_AuselgungsVariante, _
                                                                       .m_listeVonStrangkoppelleitung, _
                                                                       .m_MaxAnzahlKnotenpunkteStrangkoppelleitung, _
                                                                       .m_VerschiebungsFaktor, _
                                                                       .m_minTemperatur_gradFuerLeerlauf, _
                                                                       .m_listeVonDCOptmierer, _
                                                                       .m_getDCOptimierer, _
                                                                       .m_Einstrahlung_kWhproQm, _
                                                                       .m_UmgebungsTemperatur_Celsius, _
                                                                       .m_generatroInstallation, _
                                                                       p_Multithread)


            verschaltungBerechnen.BerechneVerschaltungen()
            ' Ergebnis is read only after BerechneVerschaltungen has run on the same instance.
            listeTechnischMoeglicher = verschaltungBerechnen.Ergebnis

            ' Stage two combines the stage-one list with module distributors, connectors and
            ' disconnectors, and also receives the whole parameter object.
            verschaltungMitZubehoerBerechnen = New VerschaltungMitZubehoerBerechnen( _
                                                                listeTechnischMoeglicher, _
                                                                     .m_ListeVonModulverteilern, _
                                                                     .m_ListeVonVerbindern, _
                                                                     .m_listeVonFreischaltern, _
                                                                     .m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen, _
                                                                     .m_AbWievielStringsProASKModulverteilerNotwendig, _
                                                                     .m_AuslegungCancel, _
                                                                         .m_listeVonStrangkoppelleitung, _
                                                                        .m_MaxAnzahlKnotenpunkteStrangkoppelleitung, _
                                                                       .m_AuselgungsVariante, _
                                                                       p_UebergabeParameter_getVerschaltungen, _
                                                                p_Multithread)


            verschaltungMitZubehoerBerechnen.Berechnen()
            erg = verschaltungMitZubehoerBerechnen.Ergebnis
            ' The result is returned through the function name.
            getVerschaltungen = erg

        End With

    End Function

    ''' <summary>
    ''' A missing dictionary or an article number without an entry both give
    ''' AuslegungsVariante.Standard, so callers always get a variant.
    ''' </summary>
    Private Function getAuselgungsVariante(ByVal p_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante), _
                                        ByVal p_Artikelnummer As Object) As AuslegungsVariante

        Dim erg As AuslegungsVariante

        If p_AuslegungsVariantenDic Is Nothing Then
            erg = AuslegungsVariante.Standard

        ElseIf Not p_AuslegungsVariantenDic.ContainsKey(CStr(p_Artikelnummer)) Then
            erg = AuslegungsVariante.Standard
        Else
            ' The article number is turned into a string with CStr for lookup, so an Integer 4711
            ' is looked up under the key "4711".
            erg = p_AuslegungsVariantenDic.Item(CStr(p_Artikelnummer))
        End If

        getAuselgungsVariante = erg

    End Function


    ''' <summary>
    ''' Compares candidate p_ver with the Verschaltung stored in p_htab under p_key, then either
    ''' overwrites that entry or hands p_ver to fillHashtable at p_position + 1. p_htab must hold a
    ''' Verschaltung under p_key, since every comparison reads it.
    ''' </summary>
    Private Sub fillHashtable_Kostal( _
                                   ByVal p_position As Integer, _
                                   ByVal p_MaxPosition As Integer, _
                                   ByRef p_htab As Hashtable, _
                                   ByVal p_DachInfo As List(Of DachInfo), _
                                   ByVal p_VerschiebungsFaktor As Double, _
                                   ByVal p_ver As Object, _
                                   ByVal p_AuslegungsVariantenDic As Dictionary(Of String, AuslegungsVariante), _
                                   ByVal p_AuslegungCancel As Object, _
                                   ByVal p_key As Object _
                                    )

        Dim geringereUmpp As Boolean
        Dim hoeherLV As Boolean
        Dim gleichAnzahlStrang As Boolean
        Dim gleichAnzahlDifferenzModuleProstrang As Boolean
        Dim geringereAnzahlStrangprommte As Boolean
        Dim hochereAnzahlMPPT As Boolean

        'Abbrechen 
        If CType(p_AuslegungCancel, AuslegungCancel).Cancel Then
            Exit Sub
        End If

        ' Only the first MPP tracker's UmppMinSymetrisch_V is compared, for both candidate and
        ' stored entry.
        Dim umppBisher As Double = CDbl(CType(p_htab(p_key), Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V)
        Dim umppNeu As Double = CDbl(CType(p_ver, Verschaltung).Wechselrichter.ListMPPTracker(0).UmppMinSymetrisch_V)

        ' False only in the case new = 0 while stored > 0 (or with negative values): new 500 over
        ' stored 0 passes, new 0 over stored 480 fails.
        geringereUmpp = (umppNeu > 0 AndAlso umppBisher = 0) OrElse _
                        (umppNeu = 0 AndAlso umppBisher = 0) OrElse _
                        (umppNeu > 0 AndAlso umppBisher > 0)

        ' True when the candidate's power ratio is at least the stored one, so equal ratios also
        ' pass.
        hoeherLV = CType(p_htab(p_key), Verschaltung).getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor) <= _
                    CType(p_ver, Verschaltung).getLeistungsverhaeltnis_prozent(True, False, p_VerschiebungsFaktor)

        ' True when the candidate uses at most as many strings as the stored entry.
        geringereAnzahlStrangprommte = CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge <= CType(p_htab(p_key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge
        gleichAnzahlStrang = CType(p_ver, Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge = CType(p_htab(p_key), Verschaltung).ArrAnschlussklemmen.getAnzahlStraenge
        ' Uses <=, so a smaller or equal spread of modules per string counts.
        gleichAnzahlDifferenzModuleProstrang = CType(p_ver, Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang <= CType(p_htab(p_key), Verschaltung).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang

        ' Starting value: true only when the candidate's inverter has more MPP trackers.
        hochereAnzahlMPPT = CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(p_key), Verschaltung).Wechselrichter.AnzahlMppTracker

        ' More trackers count only if the candidate actually has all its trackers connected.
        If CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker > CType(p_htab(p_key), Verschaltung).Wechselrichter.AnzahlMppTracker Then
            hochereAnzahlMPPT = CType(p_ver, Verschaltung).sindAlleMPPTBeschalten
        End If

        ' With equal tracker counts the flag ends true if the stored entry does not have all
        ' trackers connected, or if both have; it ends false when the stored entry has all
        ' connected and the candidate does not.
        If CType(p_ver, Verschaltung).Wechselrichter.AnzahlMppTracker = CType(p_htab(p_key), Verschaltung).Wechselrichter.AnzahlMppTracker Then
            If CType(p_htab(p_key), Verschaltung).sindAlleMPPTBeschalten Then
                If CType(p_htab(p_key), Verschaltung).sindAlleMPPTBeschalten = CType(p_ver, Verschaltung).sindAlleMPPTBeschalten Then
                    hochereAnzahlMPPT = True 'immer
                ElseIf CType(p_ver, Verschaltung).sindAlleMPPTBeschalten Then
                    hochereAnzahlMPPT = True
                End If
            Else
                hochereAnzahlMPPT = True
            End If

        End If

        ' The candidate must additionally have its trackers connected in descending order.
        Dim sindMPPTAbsteigendBeschalten As Boolean = CType(p_ver, Verschaltung).sindMPPTAbsteigendBeschalten

        ' All five conditions must hold before the string-count rules below apply.
        If geringereAnzahlStrangprommte AndAlso hoeherLV AndAlso hochereAnzahlMPPT AndAlso geringereUmpp AndAlso sindMPPTAbsteigendBeschalten Then
            If gleichAnzahlStrang Then
                If gleichAnzahlDifferenzModuleProstrang Then
                    ' At every position below p_MaxPosition each branch passes the candidate on,
                    ' so the comparison decides something only at the last position.
                    If p_position < p_MaxPosition Then
                        fillHashtable(p_position + 1, _
                                      p_MaxPosition, _
                                      p_htab, _
                                      p_DachInfo, _
                                      p_VerschiebungsFaktor, _
                                      p_ver, _
                                      p_AuslegungsVariantenDic, _
                                      p_AuslegungCancel)
                    Else
                        ' The stored entry is overwritten only at the last position.
                        p_htab(p_key) = p_ver
                    End If
                Else
                    ' Equal string count but a larger module spread never overwrites; the
                    ' candidate is only passed on.
                    If p_position < p_MaxPosition Then
                        fillHashtable(p_position + 1, _
                                      p_MaxPosition, _
                                      p_htab, _
                                      p_DachInfo, _
                                      p_VerschiebungsFaktor, _
                                      p_ver, _
                                      p_AuslegungsVariantenDic, _
                                      p_AuslegungCancel)
                    End If
                End If
            Else
                ' Here the candidate has strictly fewer strings, so it wins at the last position
                ' without checking the module spread.
                If p_position < p_MaxPosition Then
                    fillHashtable(p_position + 1, _
                                  p_MaxPosition, _
                                  p_htab, _
                                  p_DachInfo, _
                                  p_VerschiebungsFaktor, _
                                  p_ver, _
                                  p_AuslegungsVariantenDic, _
                                  p_AuslegungCancel)
                Else
                    p_htab(p_key) = p_ver
                End If
            End If
        Else
            ' A candidate failing any condition is still passed on below the last position, but
            ' never stored.
            If p_position < p_MaxPosition Then
                fillHashtable(p_position + 1, _
                              p_MaxPosition, _
                              p_htab, _
                              p_DachInfo, _
                              p_VerschiebungsFaktor, _
                              p_ver, _
                              p_AuslegungsVariantenDic, _
                              p_AuslegungCancel)
            End If
        End If

    End Sub

End Module
End Namespace
