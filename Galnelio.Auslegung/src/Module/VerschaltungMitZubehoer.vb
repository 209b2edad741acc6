' Extends each technically possible connection with accessories, using one shared Zubehoer object
' and one result list that every step receives, and returns that list. Each connection goes
' through a fixed chain of steps: plain terminals, one-stage and two-stage Y connectors, one-stage
' distributors with and without Y connectors, string coupling lines, and optionally two-stage
' distributors. DC disconnect switches are added afterwards to every collected entry. A second
' pass can repeat the chain, and the cancel object is checked after almost every step so that a
' cancel returns Nothing instead of a partial list.
Namespace [Module]
Public Module VerschaltungMitZubehoer

    ''' <summary>
    ''' The result is whatever list the Zubehoer steps leave in NeueVerschaltungen; the function
    ''' itself assigns it only once, to Nothing. p_UbergabeParameter and p_AuslegungCancel are typed
    ''' Object, so their members are resolved late at run time, and a missing member only fails when
    ''' that line runs.
    ''' </summary>
    Friend Function getListeVerschaltungenMitZubehoer(p_TechnischMoeglicheVerschaltungen As List(Of Verschaltung), p_anz As Integer, p_ListeVonModulverteilern As List(Of Galnelio.[Interface].Elektrik.IModulverteiler), p_ListeVonVerbindern As List(Of Galnelio.[Interface].Elektrik.IVerbindung), p_listeVonFreischaltern As List(Of Galnelio.[Interface].Elektrik.IFreischalter), p_ModulverteilerBevorzugen As Boolean, p_Neigung As Double, p_Ausrichtung As Double, p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean, p_AbWievielStringsProASKModulverteilerNotwendig As Dictionary(Of String, Integer), p_AuslegungCancel As Object, p_listeVonStrangkoppelleitung As List(Of Galnelio.[Interface].Elektrik.IStrangkoppelleitung), p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, p_AuselgungsVariante As Dictionary(Of String, Galnelio.Auslegung.[Enum].AuslegungsVariante), p_UbergabeParameter As Object, Optional ByRef p_DebugstringVerschaltungenMitZubehoer As System.Text.StringBuilder = Nothing, Optional p_schreibeDebugstringVerschaltungenMitZubehoer As Boolean = False) As List(Of Verschaltung)
        ' Hier werden für jede Verschaltung zusätzliches Zubehör hinzugefügt.
        ' Ergebnis ist eine lange Liste von Verschaltungen. Jeder Eintrag entspricht einer funktionierenden Möglichkeit.

        Dim zubehoerObj As Zubehoer = New Zubehoer()
        Dim NeueVerschaltungen As List(Of Verschaltung) = Nothing

        ' Null or empty input returns Nothing, not an empty list, so callers must test for
        ' Nothing.
        If p_TechnischMoeglicheVerschaltungen Is Nothing OrElse p_TechnischMoeglicheVerschaltungen.Count = 0 Then Return Nothing


        Dim anz As Integer = 0

        ' A missing cancel object is replaced by a fresh AuslegungCancel so that every later
        ' Cancel read has an object to query.
        If p_AuslegungCancel Is Nothing Then p_AuslegungCancel = New MehrereDaecher.UebergabeParameter.AuslegungCancel

        '        Vorgehensweise:
        '            1. Modulverteiler suchen
        '            2. Ist kein passender Modulverteiler vorhanden oder ist keiner Sinnvoll, Y-Stecker verwenden
        Dim versuche As Integer = 1
        ' m_ZweiteChanceZumFindenVonPereferieGeraete allows a second pass through all connections;
        ' the pass number is handed to the Y-connector and distributor steps as versuch.
        If p_UbergabeParameter.m_ZweiteChanceZumFindenVonPereferieGeraete Then versuche = 2

        ' AnzahlMoeglicheModule holds the list size recorded at the start of pass 1 and starts at
        ' -1. Pass 2 is skipped as soon as the list holds more entries than that. With the start
        ' value -1, a list of 0 entries already exceeds it.
        Dim AnzahlMoeglicheModule As Integer = -1
        For versuch = 1 To versuche
            If versuch = 1 Then
                If NeueVerschaltungen IsNot Nothing Then AnzahlMoeglicheModule = NeueVerschaltungen.Count
            Else
                If NeueVerschaltungen IsNot Nothing AndAlso NeueVerschaltungen.Count > AnzahlMoeglicheModule Then
                    Exit For
                End If
            End If

            ' Alle potenzielen Verschaltungen durchlaufen
            For Each VerschaltungPreferiert In p_TechnischMoeglicheVerschaltungen

                Dim VarianteAusApperanz As Galnelio.Auslegung.[Enum].AuslegungsVariante = Galnelio.Auslegung.[Enum].AuslegungsVariante.Standard
                ' The layout variant is looked up by the inverter's article number. Connections
                ' whose inverter has no entry, or calls with no dictionary at all, use Standard.
                If p_AuselgungsVariante IsNot Nothing AndAlso p_AuselgungsVariante.ContainsKey(VerschaltungPreferiert.Wechselrichter.Artikelnummer) Then VarianteAusApperanz = p_AuselgungsVariante.Item(VerschaltungPreferiert.Wechselrichter.Artikelnummer)

                ' User kann den Vorgang abbrechen
                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 4 at NLeitungVerteilung.VerschaltungMitZubehoer")
                    Return Nothing
                End If

                ' Only connections whose terminals carry at most p_anz modules, counted with
                ' getAnzahlModule(False), are processed. Larger ones are skipped without any entry
                ' or message.
                If VerschaltungPreferiert.ArrAnschlussklemmen.getAnzahlModule(False) <= p_anz Then

                    ' In principle-only mode the terminals are only marked as needing a
                    ' distributor. Continue For then moves on to the next connection, so none of
                    ' the accessory steps below run for it.
                    If p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen Then
                        'Der User möchte nur das die Klemmen Prizipiell festgelegt werden
                        zubehoerObj.SetzeKlemmenModulverteilerBenoetigt(NeueVerschaltungen, VerschaltungPreferiert, p_Neigung, p_Ausrichtung, VerschaltungPreferiert.PVModul, p_AbWievielStringsProASKModulverteilerNotwendig, VarianteAusApperanz, p_AuslegungCancel)

                        If p_AuslegungCancel.Cancel Then Return Nothing

                        Continue For
                    End If

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 0 at NLeitungVerteilung.VerschaltungMitZubehoer")
                        Return Nothing
                    End If
                    ' Terminals without accessories are set first, before any Y-connector or
                    ' distributor variant is added for the same connection.
                    zubehoerObj.SetzeKlemmenOhneZubehoer(NeueVerschaltungen, VerschaltungPreferiert, VarianteAusApperanz, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 1 at NLeitungVerteilung.VerschaltungMitZubehoer")
                        Return Nothing
                    End If

                    ' YStecker einbauen (Einstufig)
                    zubehoerObj.SetzeYSteckerEinstufig(NeueVerschaltungen, VerschaltungPreferiert, p_ListeVonVerbindern, VarianteAusApperanz, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 2 at NLeitungVerteilung.VerschaltungMitZubehoer")
                        Return Nothing
                    End If

                    ' YStecker einbauen (Zweistufig)
                    zubehoerObj.SetzeYSteckerZweistufig(NeueVerschaltungen, VerschaltungPreferiert, p_ListeVonVerbindern, VarianteAusApperanz, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 3 at NLeitungVerteilung.VerschaltungMitZubehoer")
                        Return Nothing
                    End If

                    ' Modulvierteiler einbauen (einstufig)
                    zubehoerObj.SetzteEinstufigeModulVerteiler(NeueVerschaltungen, VerschaltungPreferiert, p_ListeVonModulverteilern, VarianteAusApperanz, p_UbergabeParameter.m_getModulverteiler, versuch, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 13 at VerschaltungNeuBerechnen")
                        Return Nothing
                    End If

                    'Modulvierteiler mit Y-Stecker einbauen (einstufig)
                    zubehoerObj.SetzteEinstufigeModulVerteilerUndEinstufigenYstecker(NeueVerschaltungen, VerschaltungPreferiert, p_ListeVonModulverteilern, p_ListeVonVerbindern, VarianteAusApperanz, p_UbergabeParameter.m_getModulverteiler, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 18 at VerschaltungNeuBerechnen")
                        Return Nothing
                    End If

                    'Modulvierteiler mit Y-Stecker einbauen (einstufig)
                    zubehoerObj.SetzteEinstufigeModulVerteilerUndZweistufigenYstecker(NeueVerschaltungen, VerschaltungPreferiert, p_ListeVonModulverteilern, p_ListeVonVerbindern, VarianteAusApperanz, p_UbergabeParameter.m_getModulverteiler, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 18 at VerschaltungNeuBerechnen")
                        Return Nothing
                    End If

                    ' Strangkoppelleitung verschalten
                    zubehoerObj.SetzteStrangkoppelleitung(NeueVerschaltungen, VerschaltungPreferiert, p_listeVonStrangkoppelleitung, p_MaxAnzahlKnotenpunkteStrangkoppelleitung, VarianteAusApperanz, p_UbergabeParameter.m_getStrangkoppelleitungen, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then
                        'Verschaltung wurde abgebrochen
                        System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 18 at VerschaltungNeuBerechnen")
                        Return Nothing
                    End If

                    ' Two-stage distributors are tried only when
                    ' m_ZweiStufigeModulverteilerZulaessig is set. No cancel check follows this
                    ' step; a cancel raised here is caught at the next connection or by the checks
                    ' further down.
                    If p_UbergabeParameter.m_ZweiStufigeModulverteilerZulaessig Then
                        ' ersteMögliche zweistufigen Verschaltung einbauen
                        ' Die ersteMögliche hat das Inputarray mit der kleinsten Differenz
                        zubehoerObj.SetzteZweistufigeModulVerteiler(NeueVerschaltungen, VerschaltungPreferiert, p_ListeVonModulverteilern, VarianteAusApperanz, p_UbergabeParameter.m_getModulverteiler, versuch, p_AuslegungCancel)

                    End If
                End If

            Next

        Next

        ' DC Freischalter verschalten
        If p_listeVonFreischaltern IsNot Nothing AndAlso p_UbergabeParameter.m_DCFreischaterVerwenden AndAlso NeueVerschaltungen IsNot Nothing AndAlso NeueVerschaltungen.Count > 0 Then
            ' Disconnect switches are added per entry only after both passes have finished, and
            ' only when a switch list is given, m_DCFreischaterVerwenden is set and at least one
            ' entry exists. This loop does not check for cancel.
            For i As Integer = 0 To NeueVerschaltungen.Count - 1
                zubehoerObj.SetzteFreischalter(NeueVerschaltungen(i), p_listeVonFreischaltern, p_UbergabeParameter.m_getFreischalter) ' Muss überprüft werden, ob der Index 0 zu 1 geaddet werden muss
            Next i
        End If

        ' The debug text is built only on request. An inverter header is written whenever the
        ' article number differs from the previous entry's. For entries with inverters A, A, B, A
        ' this gives three headers: before the first A, before B and before the last A.
        If p_schreibeDebugstringVerschaltungenMitZubehoer AndAlso Not NeueVerschaltungen Is Nothing Then
            Dim letzterWechselrichter As Galnelio.[Interface].Elektrik.IWechselrichter = Nothing
            For Each neueVerschaltung In NeueVerschaltungen

                ' A cancel while the debug text is being written also discards the whole result,
                ' not just the text.
                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen (Neues Objekt) 3 at NLeitungVerteilung.VerschaltungMitZubehoer")
                    Return Nothing
                End If


                If letzterWechselrichter Is Nothing Then
                    Debug.SchreibeWechselrichterInString(neueVerschaltung.Wechselrichter, p_DebugstringVerschaltungenMitZubehoer)
                    letzterWechselrichter = neueVerschaltung.Wechselrichter
                ElseIf letzterWechselrichter.Artikelnummer <> neueVerschaltung.Wechselrichter.Artikelnummer Then
                    Debug.SchreibeWechselrichterInString(neueVerschaltung.Wechselrichter, p_DebugstringVerschaltungenMitZubehoer)
                    letzterWechselrichter = neueVerschaltung.Wechselrichter
                End If

                ' Each entry is written with the shift factor taken from the transfer parameters.
                Debug.SchreibeVerschaltungInString(neueVerschaltung, p_DebugstringVerschaltungenMitZubehoer, p_UbergabeParameter.m_VerschiebungsFaktor, -1)
                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen (Neues Objekt) 4 at NLeitungVerteilung.VerschaltungMitZubehoer")
                    Return Nothing
                End If

            Next
        End If

        ' A cancel that arrives after the last step still suppresses the result, even when the
        ' list is complete.
        If p_AuslegungCancel.Cancel Then Return Nothing
        Return NeueVerschaltungen

    End Function


End Module
End Namespace
