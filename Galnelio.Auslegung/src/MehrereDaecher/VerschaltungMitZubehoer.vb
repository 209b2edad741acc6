Imports System.Text
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports System.Collections.Generic
Imports Galnelio.Interface.Elektrik

Namespace MehrereDaecher

    ''' <summary>
    ''' Diverse Methoden, um eine Verschaltung um ein Zubehör zu erweitern. Wenn kein Zubehoer notwendig ist, dann wird es auch nicht hinzufuegen
    ''' </summary>
    Module VerschaltungMitZubehoer

        ''' <summary>
        ''' Adds the needed accessories to each technically possible wiring. Every step below works
        ''' on the shared result list l_VerschaltungenMitZubehoer. The result is Nothing on empty
        ''' input, on cancellation, or if no step supplies a list.
        ''' </summary>
        Friend Function getListeVerschaltungenMitZubehoer(
        ByVal p_TechnischMoeglicheVerschaltungen As List(Of Verschaltung),
         ByVal p_ListeVonModulverteilern As List(Of IModulverteiler),
                         ByVal p_ListeVonVerbindern As List(Of IVerbindung),
                          ByVal p_listeVonFreischaltern As List(Of IFreischalter),
                          ByVal p_ModulverteilerBevorzugen As Boolean,
                          ByVal p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean,
                          ByVal p_AbWievielStringsProASKModulverteilerNotwendig As Dictionary(Of String, Integer),
                          ByVal p_AuslegungCancel As Object,
                            ByVal p_listeVonStrangkoppelleitung As List(Of IStrangkoppelleitung),
                            ByVal p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer,
                           ByVal p_AuselgungsVariante As Dictionary(Of String, [Enum].AuslegungsVariante),
                           ByVal p_UbergabeParameter As Object,
                                  Optional ByRef p_DebugstringVerschaltungenMitZubehoer As StringBuilder = Nothing,
                                  Optional p_schreibeDebugstringVerschaltungenMitZubehoer As Boolean = False) As List(Of Verschaltung)

            Dim l_Zubehoer As New [Module].Zubehoer()
            Dim l_VerschaltungenMitZubehoer As List(Of Verschaltung) = Nothing

            ' Empty or missing input returns Nothing, not an empty list, so callers must check for
            ' Nothing.
            If p_TechnischMoeglicheVerschaltungen Is Nothing OrElse p_TechnischMoeglicheVerschaltungen.Count = 0 Then
                Return Nothing
            End If

            '1. Durchlauf: es werden alle Lösungen gesucht, wo man Netzparallel und Netzgekoppelte Verbraucher optimal versorgt bekommt
            '2. Duchrlauf: Lösungen fuer Pereferieverbuaucher: es werden Module nur netzparallel gesucht, da Strom ueber andere Stringes auch eingespeist wird
            '1. If 2 stufier Y-Stecker, dann wird kein 1 stufiger Y Stecker verwendet.
            '2. Wenn das der Fall ist, dann vefaengt sich die Kaskade
            Dim l_Durchlaufanzahl As Integer = 1
            ' Every cancel check below casts this object to AuslegungCancel and calls Cancel().
            ' Without this default, Nothing would raise a NullReferenceException at the first
            ' check. The parameter is ByVal, so the caller never sees the new object.
            If p_AuslegungCancel Is Nothing Then
                p_AuslegungCancel = New UebergabeParameter.AuslegungCancel()
            End If

            ' p_UbergabeParameter must be an UebergabeParameter_getVerschaltungen. It is cast and
            ' read at once, so Nothing or another type fails here. The second pass runs only when
            ' this flag is set.
            If CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_ZweiteChanceZumFindenVonPereferieGeraete = True Then
                l_Durchlaufanzahl = 2
            End If

            Dim l_Anzahl1Durchlauf As Integer = -1
            ' The pass number i is handed to the Y-connector and module distributor steps. The
            ' result list is not reset between passes, so the second pass adds to the first.
            For i As Integer = 1 To l_Durchlaufanzahl
                'nur beim 1 Durchlauf festlegen, da nun die Mindest anaxhahl der Moodule erreicht ist, die verschalten wurden, ohne das Pereferieverbraucher23 versorgt waerend
                'die 2 Optiominerung ist nur dann nett, wenn durch eine Umpolung dieser dur Erhoehung einen Strang gemacht werden kann
                'Umpolungen sind unguenstig, da diese die Fehleranfaelligkeit erhoehen 
                If i = 1 Then
                    If Not l_VerschaltungenMitZubehoer Is Nothing Then
                        l_Anzahl1Durchlauf = l_VerschaltungenMitZubehoer.Count
                    End If
                Else
                    'beim 2 Druchlouffällt auf wenn es zu einer Reduktion kommt. 
                    If Not l_VerschaltungenMitZubehoer Is Nothing Then
                        If l_VerschaltungenMitZubehoer.Count > l_Anzahl1Durchlauf Then
                            Exit For
                        End If
                    End If
                End If


                ' Handles every input wiring in turn, in list order. The variant is looked up
                ' again for each one, because a single call can mix inverters.
                For Each l_Verschaltung As Verschaltung In p_TechnischMoeglicheVerschaltungen

                    '*******************************************************************
                    'SolarEdgeStandard berücksichtigen
                    '*******************************************************************
                    'Hier wird die Standardvariante umgesetzt, welche vom Hersteller vorgeschrieben ist.
                    '-Alle Strings werden mit DC-Optimierern versorgt
                    '-Alle Stringanfaenge oder DC Optimierer, wenn vorhanden, wird inen mit einem Y-Stecker verbunden,
                    'wobei z.B: 3 Stringanfaenge mit einem Y-Stecker reciht, wenn es der maximale Eingang ist.
                    'da man bei SolarEdge nicht beliebig viele Y-Stecker verbinden kann, darf nur so verbunden werden, wie
                    'es die Hersteller zulassen.

                    Dim l_Auslegungsvariante As [Enum].AuslegungsVariante = [Enum].AuslegungsVariante.Standard

                    ' A missing dictionary or a missing article number leaves the variant at
                    ' Standard. Every wiring needs a Wechselrichter here, or reading Artikelnummer
                    ' fails.
                    If Not p_AuselgungsVariante Is Nothing Then
                        If p_AuselgungsVariante.ContainsKey(l_Verschaltung.Wechselrichter.Artikelnummer) = True Then
                            l_Auslegungsvariante = p_AuselgungsVariante(l_Verschaltung.Wechselrichter.Artikelnummer)
                        End If
                    End If

                    ' SolarEdgeStandard uses only SetzeKlemmenSolarEdge and skips every later
                    ' accessory step for this wiring. No cancel check follows in this branch. The
                    ' next check comes with the next wiring or after the loops.
                    If l_Auslegungsvariante = [Enum].AuslegungsVariante.SolarEdgeStandard Then

                        'Alle Strings werden auf die einzelnen StringDC-Optimierer mit der entpsprechenden Anzahl von Anschlüssen verteilt
                        'e muss keine weitere Verarbeitung (Y-Stecker) erfolgen.
                        l_Zubehoer.SetzeKlemmenSolarEdge(l_VerschaltungenMitZubehoer, l_Verschaltung, l_Auslegungsvariante, DirectCast(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen), p_AuslegungCancel)

                    Else


                        '*******************************************************************
                        'Kann mehrere Stringanfänge direkt auf Modulverteler anschraube, da es per extra Flag festgelegt wird
                        '*******************************************************************
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            ' Cancellation drops everything found so far. Jumping to ende also
                            ' skips the DC disconnectors and the debug listing.
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If

                        'In der regel laeuft eine Verkabelung mit:(Stringanfang=>Y-Stecker=>Modulverteiler)
                        'hierbei ist aber die Lage auszunützen, dass alle Strings nebeneinander liegen und diese jeweils auf einen Modulverteiler geführt werden.
                        'Grundlegende annahme ist: Der Vertiefer hat so viele Anschluesse wie er Strings hat.
                        If p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen Then

                            'Z.B. Bei einem Wechselrichter mit 10 Anschlüssen, bei der auf jeden Anschlusss nur 2 Strings angeschlossen werden, mehr unter Module.Zubehoer
                            l_Zubehoer.SetzeKlemmenModulverteilerBenoetigt_MehereDaecher(l_VerschaltungenMitZubehoer, l_Verschaltung, p_AbWievielStringsProASKModulverteilerNotwendig, l_Auslegungsvariante, p_AuslegungCancel)

                            ' In this mode only the terminal distribution applies. Continue For
                            ' skips the Y-connector, module distributor and string coupling steps
                            ' for this wiring.
                            If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                                getListeVerschaltungenMitZubehoer = Nothing
                                GoTo ende
                            End If
                            Continue For
                        End If


                        '*******************************************************************


                        '*******************************************************************
                        'Gibt es >1 Strings bei denen jeder Stringaanfangs Thyristorsicher ist
                        'Diese Methode wird nur sichtbar, wenn vorher die Anschlussklemmen geschaltet wurden (Bedingung)
                        '*******************************************************************
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If

                        ' The terminal-only step runs before any Y-connector or distributor step.
                        ' The steps below rely on that order, so it must not be moved.
                        l_Zubehoer.SetzeKlemmenOhneZubehoer(l_VerschaltungenMitZubehoer, l_Verschaltung, l_Auslegungsvariante, p_AuslegungCancel)
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If


                        '*******************************************************************



                        '*******************************************************************
                        'Gibt es genügent Y-Stecker, welche mehrere Stringanfaenge verbinden, und nochmal mehere Stringanfaenge am Wechselrichter anschliessen
                        'Diese Methode wird nur sichtbar, wenn vorher die Anschlussklemmen geschaltet wurden (Bedingung)
                        '*******************************************************************
                        l_Zubehoer.SetzeYSteckerEinstufig(l_VerschaltungenMitZubehoer, l_Verschaltung, p_ListeVonVerbindern, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getYStecker, i, p_AuslegungCancel)

                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If

                        ' Two-stage Y-connectors are tried only after the one-stage step, and only
                        ' when the flag allows them.
                        If CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_ZweistufigeYSteckerZulaessig = True Then
                            l_Zubehoer.SetzeYSteckerZweistufig(l_VerschaltungenMitZubehoer, l_Verschaltung, p_ListeVonVerbindern, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getYStecker, i, p_AuslegungCancel)
                        End If

                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If


                        '*******************************************************************



                        '*******************************************************************
                        'Gibt es genügent Modulverteiler,welche die Strings Zusammenfassen und am Wechelsrirchter anschliessen
                        'Diese Methode wird nur sichtbar, wenn vorher die Anschlussklemmen geschaltet wurden (Bedingung)
                        '*******************************************************************
                        l_Zubehoer.SetzteEinstufigeModulVerteiler(l_VerschaltungenMitZubehoer, l_Verschaltung, p_ListeVonModulverteilern, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getModulverteiler, i, p_AuslegungCancel)
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If

                        '*******************************************************************


                        '*******************************************************************
                        'Gibt es genügent einstufige Modulverteiler, die direkt ohne Y-Stecker an den Stringanfang anegschlossen werden
                        'Die Methode SetzteEinstufigeModulVerteiler setzt voraus, dass die Anschlussklemmen Modulverteiler Thyristor Sicher sind und der Klemme
                        '*******************************************************************
                        l_Zubehoer.SetzteEinstufigeModulVerteilerUndEinstufigenYstecker(l_VerschaltungenMitZubehoer, l_Verschaltung, p_ListeVonModulverteilern, p_ListeVonVerbindern, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getModulverteiler, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getYStecker, i, p_AuslegungCancel)
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If
                        ' The two-stage variant of the distributor with Y-connector follows the
                        ' one-stage variant and uses the same flag as the two-stage Y-connectors.
                        If CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_ZweistufigeYSteckerZulaessig = True Then
                            l_Zubehoer.SetzteEinstufigeModulVerteilerUndZweistufigenYstecker(l_VerschaltungenMitZubehoer, l_Verschaltung, p_ListeVonModulverteilern, p_ListeVonVerbindern, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getModulverteiler, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getYStecker, i, p_AuslegungCancel)
                        End If
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If


                        '*******************************************************************

                        '*******************************************************************
                        'Strangkoppleitung suchen, wenn die Phasen Identisch sind
                        '*******************************************************************
                        l_Zubehoer.SetzteStrangkoppelleitung(l_VerschaltungenMitZubehoer, l_Verschaltung, CType(p_listeVonStrangkoppelleitung, List(Of IStrangkoppelleitung)), p_MaxAnzahlKnotenpunkteStrangkoppelleitung, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getStrangkoppelleitungen, p_AuslegungCancel)


                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If


                        ' Two-stage module distributors are the last step for a wiring. No cancel
                        ' check follows directly. The next one comes at the next wiring or after
                        ' the loops.
                        If CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_ZweiStufigeModulverteilerZulaessig Then
                            '*******************************************************************
                            'Zweistufigen Modulverteiler suchen
                            '*******************************************************************
                            l_Zubehoer.SetzteZweistufigeModulVerteiler(l_VerschaltungenMitZubehoer, l_Verschaltung, p_ListeVonModulverteilern, l_Auslegungsvariante, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getModulverteiler, i, p_AuslegungCancel)

                        End If
                    End If

                Next


            Next

            'DC-Frreischalter setzten
            If Not p_listeVonFreischaltern Is Nothing Then
                ' DC disconnectors are added once, after both passes, to every result wiring. This
                ' happens only when a disconnector list exists and the flag is set. This loop has
                ' no cancel check, but the check after the debug listing still discards the
                ' result.
                If CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_DCFreischaterVerwenden = True Then
                    If Not l_VerschaltungenMitZubehoer Is Nothing AndAlso l_VerschaltungenMitZubehoer.Count > 0 Then
                        For i As Integer = 0 To l_VerschaltungenMitZubehoer.Count - 1
                            l_Zubehoer.SetzteFreischalter(l_VerschaltungenMitZubehoer(i), p_listeVonFreischaltern, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_getFreischalter)
                        Next
                    End If
                End If
            End If

            ' The debug listing is written only on request. It uses the caller's StringBuilder
            ' passed by reference.
            If p_schreibeDebugstringVerschaltungenMitZubehoer = True Then

                If Not l_VerschaltungenMitZubehoer Is Nothing Then
                    Dim l_tmpWRKurz As IWechselrichter = Nothing
                    For Each l_verschaltung As Verschaltung In l_VerschaltungenMitZubehoer
                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If

                        ' An inverter header is written only when the article number differs from
                        ' the previous wiring. Consecutive wirings of one inverter share one
                        ' header. If the same inverter appears again later, its header is
                        ' repeated.
                        If l_tmpWRKurz Is Nothing Then
                            [Module].Debug.SchreibeWechselrichterInString(l_verschaltung.Wechselrichter, p_DebugstringVerschaltungenMitZubehoer)
                            l_tmpWRKurz = l_verschaltung.Wechselrichter
                        Else
                            If l_tmpWRKurz.Artikelnummer <> l_verschaltung.Wechselrichter.Artikelnummer Then
                                [Module].Debug.SchreibeWechselrichterInString(l_verschaltung.Wechselrichter, p_DebugstringVerschaltungenMitZubehoer)
                                l_tmpWRKurz = l_verschaltung.Wechselrichter
                            End If
                        End If
                        ' m_VerschiebungsFaktor and -1 are passed on unchanged to the debug
                        ' writer.
                        [Module].Debug.SchreibeVerschaltungInString(l_verschaltung, p_DebugstringVerschaltungenMitZubehoer, CType(p_UbergabeParameter, UebergabeParameter.UebergabeParameter_getVerschaltungen).m_VerschiebungsFaktor, -1)

                        'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
                        If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                            getListeVerschaltungenMitZubehoer = Nothing
                            GoTo ende
                        End If
                    Next
                End If

            End If


            'In Helper gibt es einen Thread der abgetrechen werden kann. Diesen muss man auch aenderen
            If CType(p_AuslegungCancel, AuslegungCancel).Cancel() = True Then
                getListeVerschaltungenMitZubehoer = Nothing
                GoTo ende
            End If

            ' The result is returned through the function name. The ende label only ends the
            ' function, so every jump there returns Nothing.
            getListeVerschaltungenMitZubehoer = l_VerschaltungenMitZubehoer

ende:
        End Function


    End Module




End Namespace
