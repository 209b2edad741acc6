' Computes the accessory variants for a single principle connection and returns one of them as the
' chosen connection. getVerschaltungenMitZubehoer runs the Zubehoer steps on a shared result list;
' SolarEdge projects use only a SolarEdge-specific step instead. ReturnVerschaltungAusListe then
' takes the first list entry and, when weather and installation data are present, stores the
' maximum generator power on it. A shared cancel object can end the run at several checkpoints, in
' which case Nothing is returned.
Imports Galnelio.Helper.LogDateiErstellen

Namespace [Module]
Public Module VerschaltungNeuBerechnen

    ''' <summary>
    ''' Unlike getListeVerschaltungenMitZubehoer, this takes one connection instead of a list, uses
    ''' typed transfer parameters, applies no module-count limit and returns a single connection.
    ''' </summary>
    Public Function getVerschaltungenMitZubehoer(p_PrinzipVerschaltung As Verschaltung, _
                                                 p_ListeVonModulverteilern As List(Of Galnelio.[Interface].Elektrik.IModulverteiler), _
                                                 p_ListeVonVerbindern As List(Of Galnelio.[Interface].Elektrik.IVerbindung), _
                                                 p_listeVonFreischaltern As List(Of Galnelio.[Interface].Elektrik.IFreischalter), _
                                                 p_listeVonStrangkoppelleitung As List(Of Galnelio.[Interface].Elektrik.IStrangkoppelleitung), _
                                                 p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, _
                                                 p_ModulverteilerBevorzugen As Boolean, p_Neigung As Double, p_Ausrichtung As Double, _
                                                 p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean, _
                                                 p_AbWievielStringsProASKModulverteilerNotwendig As Dictionary(Of String, Integer), _
                                                 p_AuselgungsVariante As Dictionary(Of String, Galnelio.Auslegung.[Enum].AuslegungsVariante), _
                                                 p_UbergabeParameter As MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen, _
                                                 p_AuslegungCancel As MehrereDaecher.UebergabeParameter.AuslegungCancel) As Verschaltung
        Dim zubehoerObj As Zubehoer = New Zubehoer()
        Dim p_NeueVerschaltungen As List(Of Verschaltung) = Nothing


        ' A missing principle connection returns Nothing before any lookup on its inverter.
        If p_PrinzipVerschaltung Is Nothing Then Return Nothing
        Dim anz As Integer = 0

        Dim VarianteAusAnwendernSicht As Galnelio.Auslegung.[Enum].AuslegungsVariante = Galnelio.Auslegung.[Enum].AuslegungsVariante.Standard
        ' The variant is looked up by the inverter's article number and decides below between the
        ' SolarEdge path and the standard path; the default is Standard.
        If p_AuselgungsVariante IsNot Nothing AndAlso p_AuselgungsVariante.ContainsKey(p_PrinzipVerschaltung.Wechselrichter.Artikelnummer) Then VarianteAusAnwendernSicht = p_AuselgungsVariante.Item(p_PrinzipVerschaltung.Wechselrichter.Artikelnummer)

        ' A cancel that is already set returns before any work. This check runs before a missing
        ' cancel object is replaced, so it must tolerate Nothing.
        If p_AuslegungCancel IsNot Nothing AndAlso p_AuslegungCancel.Cancel Then
            Return Nothing
        End If

'        Vorgehensweise:
'            1. Modulverteiler suchen
'            2. Ist kein passender Modulverteiler vorhanden oder ist keiner Sinnvoll, Y-Stecker verwenden

        Dim versuche As Integer = 1
        ' From here on p_AuslegungCancel is never Nothing, so the later checks read Cancel
        ' directly.
        If p_AuslegungCancel Is Nothing Then p_AuslegungCancel = New MehrereDaecher.UebergabeParameter.AuslegungCancel

        If p_UbergabeParameter.m_ZweiteChanceZumFindenVonPereferieGeraete Then versuche = 2
        ' As in the list version, pass 2 runs only if the list has not grown past the size
        ' recorded at the start of pass 1. That size starts at -1, so any existing list, even an
        ' empty one, ends the loop.
        Dim AnzahlMoeglicheModule As Integer = -1
        For versuch = 1 To versuche
            If versuch = 1 Then
                If p_NeueVerschaltungen IsNot Nothing Then AnzahlMoeglicheModule = p_NeueVerschaltungen.Count
            Else
                If p_NeueVerschaltungen IsNot Nothing AndAlso p_NeueVerschaltungen.Count > AnzahlMoeglicheModule Then
                    Exit For
                End If
            End If

            ' SolarEdge connections get only the SolarEdge terminal step. It receives the whole
            ' transfer parameter object, and it is followed by no cancel check inside the loop.
            If VarianteAusAnwendernSicht = Galnelio.Auslegung.[Enum].AuslegungsVariante.SolarEdgeStandard Then
                ' Wenn im Projekt gewuenscht sind SolarEdge Module eingebaut
                zubehoerObj.SetzeKlemmenSolarEdge(p_NeueVerschaltungen, p_PrinzipVerschaltung, VarianteAusAnwendernSicht, p_UbergabeParameter, p_AuslegungCancel)

            Else
                ' Wenn im Projekt Standard wunsch besteht
                If p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen Then

                    ' Principle-only mode marks the terminals as needing a distributor. Here
                    ' Continue For continues the pass loop, so the next pass starts and the
                    ' accessory steps are skipped.
                    zubehoerObj.SetzeKlemmenModulverteilerBenoetigt(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_Neigung, p_Ausrichtung, p_PrinzipVerschaltung.PVModul, p_AbWievielStringsProASKModulverteilerNotwendig, VarianteAusAnwendernSicht, p_AuslegungCancel)

                    If p_AuslegungCancel.Cancel Then Return Nothing

                    Continue For
                End If

                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 6 at VerschaltungNeuBerechnen")
                    Return Nothing
                End If

                ' The steps run in this order, except that the Y-connector steps follow the
                ' distributor steps when distributors are preferred, and each one receives the same
                ' list. A cancel check after every step stops the run before the next one. Unlike
                ' getListeVerschaltungenMitZubehoer, this path has no distributor with two-stage Y
                ' step, no two-stage distributors and no DC disconnect switches.
                zubehoerObj.SetzeKlemmenOhneZubehoer(p_NeueVerschaltungen, p_PrinzipVerschaltung, VarianteAusAnwendernSicht, p_AuslegungCancel)

                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 7 at VerschaltungNeuBerechnen")
                    Return Nothing
                End If
                ' The Y-connector steps appear twice, guarded by opposite tests of
                ' p_ModulverteilerBevorzugen, so for any call they run exactly once.
                If Not p_ModulverteilerBevorzugen Then
                ' YStecker einbauen (Einstufig)
                zubehoerObj.SetzeYSteckerEinstufig(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_ListeVonVerbindern, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 8 at VerschaltungNeuBerechnen")
                    Return Nothing
                End If

                ' YStecker einbauen (Zweistufig)
                zubehoerObj.SetzeYSteckerZweistufig(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_ListeVonVerbindern, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 9 at VerschaltungNeuBerechnen")
                    Return Nothing
                End If
                End If

                ' Modulvierteiler einbauen (einstufig)
                zubehoerObj.SetzteEinstufigeModulVerteiler(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_ListeVonModulverteilern, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getModulverteiler, versuch, p_AuslegungCancel)

                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 10 at VerschaltungNeuBerechnen")
                    Return Nothing
                End If
                'Modulvierteiler mit Y-Stecker einbauen (einstufig)
                zubehoerObj.SetzteEinstufigeModulVerteilerUndEinstufigenYstecker(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_ListeVonModulverteilern, p_ListeVonVerbindern, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getModulverteiler, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)

                If p_AuslegungCancel.Cancel Then
                    'Verschaltung wurde abgebrochen
                    System.Diagnostics.Debug.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & "--> Abgebrochen 11 at VerschaltungNeuBerechnen")
                    Return Nothing
                End If

                ' On this branch a cancel returns without writing a debug line, unlike the other
                ' checkpoints.
                If p_ModulverteilerBevorzugen Then
                    ' YStecker einbauen (Einstufig)
                    zubehoerObj.SetzeYSteckerEinstufig(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_ListeVonVerbindern, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)
                    If p_AuslegungCancel.Cancel Then Return Nothing
                    ' YStecker einbauen (Zweistufig)
                    zubehoerObj.SetzeYSteckerZweistufig(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_ListeVonVerbindern, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getYStecker, versuch, p_AuslegungCancel)
                    If p_AuslegungCancel.Cancel Then Return Nothing
                End If

                ' Strangkoppelleitung verschalten
                zubehoerObj.SetzteStrangkoppelleitung(p_NeueVerschaltungen, p_PrinzipVerschaltung, p_listeVonStrangkoppelleitung, p_MaxAnzahlKnotenpunkteStrangkoppelleitung, VarianteAusAnwendernSicht, p_UbergabeParameter.m_getStrangkoppelleitungen, p_AuslegungCancel)

            End If

        Next

        ' String coupling and SolarEdge steps have no check of their own, so this final test
        ' catches a cancel raised in them.
        If p_AuslegungCancel.Cancel Then Return Nothing

        ' Irradiation, ambient temperature and generator installation come from the transfer
        ' parameters. They are used only to attach the peak power to the chosen connection.
        Return ReturnVerschaltungAusListe(p_NeueVerschaltungen, p_UbergabeParameter.m_Einstrahlung_kWhproQm, p_UbergabeParameter.m_UmgebungsTemperatur_Celsius, p_UbergabeParameter.m_generatroInstallation)

    End Function

    ''' <summary>
    ''' Picks the first list entry as the result. No ranking happens here, so the choice depends on
    ''' the order in which the Zubehoer steps filled the list.
    ''' </summary>
    Private Function ReturnVerschaltungAusListe(p_ListeVonVerschaltungen As List(Of Verschaltung), p_Einstrahlung_kWhproQm As Dictionary(Of String, List(Of Double)), p_UmgebungsTemperatur_Celsius As Dictionary(Of String, List(Of Double)), p_generatroInstallation As Dictionary(Of String, Galnelio.Berechnung.Elektrik.Simulation.GeneratroInstallation)) As Verschaltung

        ' A missing or empty list yields Nothing, which getVerschaltungenMitZubehoer passes on to
        ' its caller.
        If p_ListeVonVerschaltungen Is Nothing OrElse p_ListeVonVerschaltungen.Count <= 0 Then Return Nothing

        Dim NeueVerschaltung As Verschaltung = p_ListeVonVerschaltungen.Item(0)

        ' All three dictionaries must be present. If any is missing, the first entry is returned
        ' without a peak power value being set.
        If Not p_Einstrahlung_kWhproQm Is Nothing AndAlso Not p_UmgebungsTemperatur_Celsius Is Nothing AndAlso Not p_generatroInstallation Is Nothing Then

            Dim besteNeigung As Double


            Dim lvMethoden As New Auslegung.MehrereDaecher.AllgemeineMethoden()
            ' getLVUebergabe converts the dictionaries and the chosen connection into a seven-part
            ' tuple. Its items are passed in order, Item1 to Item7, to the power calculation.
            Dim obj As Tuple(Of List(Of List(Of Double)), List(Of List(Of Double)), List(Of Double), List(Of Double), List(Of Double), List(Of Berechnung.Elektrik.Simulation.GeneratroInstallation), List(Of Double)) = lvMethoden.getLVUebergabe(p_Einstrahlung_kWhproQm, p_UmgebungsTemperatur_Celsius, p_generatroInstallation, NeueVerschaltung)

            ' Despite its name, besteNeigung receives the result of getMaxLeistungAnGenerator, and
            ' that value is stored as LeistungsPeak_WproQm.
            besteNeigung = Berechnung.Elektrik.Leistungsverhaeltnis.getMaxLeistungAnGenerator(obj.Item1, obj.Item2, obj.Item3, obj.Item4, obj.Item5, obj.Item6, obj.Item7)


            NeueVerschaltung.LeistungsPeak_WproQm = besteNeigung

        End If

        ' The returned connection is the first list entry, with the peak power set when the data
        ' above was available.
        Return NeueVerschaltung
    End Function


End Module
End Namespace
