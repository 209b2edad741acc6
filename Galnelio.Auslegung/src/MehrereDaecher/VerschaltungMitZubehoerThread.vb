' Searches the connection accessories for one technically possible connection and collects every
' resulting variant in a single list. The design variant is looked up by the inverter's article
' number. For SolarEdgeStandard one terminal step runs; otherwise either only
' SetzeKlemmenModulverteilerBenoetigt_MehereDaecher runs, or a fixed chain runs from plain
' terminals through Y connectors, distributors and string coupling cables, stopping at the first
' step that leaves results in the list. The chain runs once, or a second time with pass value 2
' when that is enabled and the first pass found nothing. Afterwards disconnectors are added to
' each result, and cancellation checks between the steps can end the search early.
Imports Galnelio.Auslegung.Enum


Namespace MehrereDaecher
    Public Class VerschaltungMitZubehoerThread

        ''' <summary>
        ''' The connection whose accessories are sought; its inverter's article number selects the
        ''' design variant.
        ''' </summary>
        Private ReadOnly m_TechnischMoeglicheVerschaltung As Verschaltung
        Private ReadOnly m_ListeVonModulverteilern As List(Of Galnelio.Interface.Elektrik.IModulverteiler)
        Private ReadOnly m_ListeVonVerbindern As List(Of Galnelio.Interface.Elektrik.IVerbindung)
        Private ReadOnly m_ListeVonFreischaltern As List(Of Galnelio.Interface.Elektrik.IFreischalter)
        Private ReadOnly m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean
        Private ReadOnly m_AbWievielStringsProAskModulverteilerNotwendig As Dictionary(Of String, Integer)
        Private ReadOnly m_AuslegungCancel As UebergabeParameter.AuslegungCancel
        Private ReadOnly m_ListeVonStrangkoppelleitung As List(Of Galnelio.Interface.Elektrik.IStrangkoppelleitung)
        Private ReadOnly m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
        Private ReadOnly m_AuselgungsVariante As Dictionary(Of String, AuslegungsVariante)
        Private ReadOnly m_UbergabeParameter As UebergabeParameter.UebergabeParameter_getVerschaltungen
        ''' <summary>
        ''' Results shared by every step; the list starts empty and is never reset, so each step's
        ''' additions show up as a growing Count.
        ''' </summary>
        Private m_Ergebnis As List(Of Verschaltung)


        ''' <summary>
        ''' Only stores the given references; the lists and dictionaries are shared with the caller,
        ''' not copied.
        ''' </summary>
        Public Sub New(p_TechnischMoeglicheVerschaltung As Verschaltung, _
                       p_ListeVonModulverteilern As List(Of Galnelio.Interface.Elektrik.IModulverteiler), _
                       p_ListeVonVerbindern As List(Of Galnelio.Interface.Elektrik.IVerbindung), _
                       p_ListeVonFreischaltern As List(Of Galnelio.Interface.Elektrik.IFreischalter), _
                       p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean, _
                       p_AbWievielStringsProAskModulverteilerNotwendig As Dictionary(Of String, Integer), _
                       p_AuslegungCancel As UebergabeParameter.AuslegungCancel, _
                       p_ListeVonStrangkoppelleitung As List(Of Galnelio.Interface.Elektrik.IStrangkoppelleitung), _
                       p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, _
                       p_AuselgungsVariante As Dictionary(Of String, AuslegungsVariante), _
                       p_UbergabeParameter As UebergabeParameter.UebergabeParameter_getVerschaltungen)
            Me.m_TechnischMoeglicheVerschaltung = p_TechnischMoeglicheVerschaltung
            Me.m_ListeVonModulverteilern = p_ListeVonModulverteilern
            Me.m_ListeVonVerbindern = p_ListeVonVerbindern
            Me.m_ListeVonFreischaltern = p_ListeVonFreischaltern
            Me.m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen
            Me.m_AbWievielStringsProAskModulverteilerNotwendig = p_AbWievielStringsProAskModulverteilerNotwendig
            Me.m_AuslegungCancel = p_AuslegungCancel
            Me.m_ListeVonStrangkoppelleitung = p_ListeVonStrangkoppelleitung
            Me.m_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
            Me.m_AuselgungsVariante = p_AuselgungsVariante
            Me.m_UbergabeParameter = p_UbergabeParameter

            Me.m_Ergebnis = New List(Of Verschaltung)
        End Sub

        ''' <summary>
        ''' Public entry point; the results are read through Ergebnis afterwards. A second call
        ''' appends to the same list rather than replacing it.
        ''' </summary>
        Public Sub BerechneVerschaltungen()
            Me.GetListeVerschaltungenMitZubehoer()
        End Sub

#Region " Get Methode - Private Methoden und Funktionen "
        Private Sub GetListeVerschaltungenMitZubehoer()

            ' One Zubehoer instance serves all steps and passes.
            Dim t_Zubehoer As New Galnelio.Auslegung.Module.Zubehoer

            ' A second pass is possible only when m_ZweiteChanceZumFindenVonPereferieGeraete is
            ' set.
            Dim t_AnzahlDurchlaeufe As Integer = 1
            If Me.m_UbergabeParameter.m_ZweiteChanceZumFindenVonPereferieGeraete Then t_AnzahlDurchlaeufe = 2

            Dim t_AnzahlVerschaltungenErsterDurchlauf As Integer = -1
            Dim t_AuslegungsVariante As AuslegungsVariante

            ' The pass number, 1 or 2, is handed to the Y connector and distributor steps as
            ' AktuelleIterationMaxAnzahlModulverteiler.
            For AktuelleIterationMaxAnzahlModulverteiler As Integer = 1 To t_AnzahlDurchlaeufe

                ' The count is recorded at the start of pass 1, normally 0. Pass 2 is skipped when
                ' pass 1 added anything: one result after pass 1 ends the loop, and only an empty
                ' pass 1 leads to pass 2.
                If AktuelleIterationMaxAnzahlModulverteiler = 1 Then
                    If Me.m_Ergebnis IsNot Nothing Then t_AnzahlVerschaltungenErsterDurchlauf = Me.m_Ergebnis.Count
                Else
                    If Me.m_Ergebnis IsNot Nothing Then
                        If Me.m_Ergebnis.Count > t_AnzahlVerschaltungenErsterDurchlauf Then Exit For
                    End If
                End If

                ' Ermittelung der Auslegungsvariante anhand der initialisierten Variablen - m_AuselgungsVariante
                t_AuslegungsVariante = AuslegungsVariante.Standard
                ' The variant is keyed by the inverter's article number and is Standard when there
                ' is no dictionary or no entry.
                If Me.m_AuselgungsVariante IsNot Nothing Then
                    If Me.m_AuselgungsVariante.ContainsKey(Me.m_TechnischMoeglicheVerschaltung.Wechselrichter.Artikelnummer) Then
                        t_AuslegungsVariante = Me.m_AuselgungsVariante.Item(Me.m_TechnischMoeglicheVerschaltung.Wechselrichter.Artikelnummer)
                    End If
                End If

                ' The SolarEdge branch runs its single step without a cancellation check before
                ' it; whether it found anything is decided at the top of the next pass.
                If t_AuslegungsVariante = AuslegungsVariante.SolarEdgeStandard Then
                    t_Zubehoer.SetzeKlemmenSolarEdge(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, t_AuslegungsVariante, Me.m_UbergabeParameter, Me.m_AuslegungCancel)
                Else
                    ' Realisierung, dass ein Thread abgebrochen wird. 
                    If Me.m_AuslegungCancel.Cancel() Then Return

                    ' In this mode only the distributor-where-needed step is tried, and no other
                    ' step follows in the same pass, whether or not it found results.
                    If Me.m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen Then
                        t_Zubehoer.SetzeKlemmenModulverteilerBenoetigt_MehereDaecher(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_AbWievielStringsProAskModulverteilerNotwendig, t_AuslegungsVariante, Me.m_AuslegungCancel)
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For
                    Else
                        If Me.m_AuslegungCancel.Cancel() Then Return

                        ' Alle Stränge an Klemmen verschalten
                        t_Zubehoer.SetzeKlemmenOhneZubehoer(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, t_AuslegungsVariante, Me.m_AuslegungCancel)
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        ' Continue For ends the pass as soon as a step leaves results, so each
                        ' later step runs only when all earlier ones found nothing.
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        t_Zubehoer.SetzeYSteckerEinstufig(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonVerbindern, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getYStecker, AktuelleIterationMaxAnzahlModulverteiler, Me.m_AuslegungCancel)
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        ' Two-stage Y connectors are tried only when allowed. The checks after the
                        ' If run either way and simply find the list still empty when the step was
                        ' skipped.
                        If Me.m_UbergabeParameter.m_ZweistufigeYSteckerZulaessig Then
                            t_Zubehoer.SetzeYSteckerZweistufig(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonVerbindern, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getYStecker, AktuelleIterationMaxAnzahlModulverteiler, Me.m_AuslegungCancel)
                        End If
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        t_Zubehoer.SetzteEinstufigeModulVerteiler(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonModulverteilern, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getModulverteiler, AktuelleIterationMaxAnzahlModulverteiler, Me.m_AuslegungCancel)
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        ' Combines single-stage distributors with single-stage Y connectors; the
                        ' next step pairs them with two-stage connectors when allowed.
                        t_Zubehoer.SetzteEinstufigeModulVerteilerUndEinstufigenYstecker(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonModulverteilern, Me.m_ListeVonVerbindern, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getModulverteiler, Me.m_UbergabeParameter.m_getYStecker, AktuelleIterationMaxAnzahlModulverteiler, Me.m_AuslegungCancel)
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        If Me.m_UbergabeParameter.m_ZweistufigeYSteckerZulaessig Then
                            t_Zubehoer.SetzteEinstufigeModulVerteilerUndZweistufigenYstecker(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonModulverteilern, Me.m_ListeVonVerbindern, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getModulverteiler, Me.m_UbergabeParameter.m_getYStecker, AktuelleIterationMaxAnzahlModulverteiler, Me.m_AuslegungCancel)
                        End If
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        ' String coupling cables are limited by
                        ' m_MaxAnzahlKnotenpunkteStrangkoppelleitung and get no pass number.
                        t_Zubehoer.SetzteStrangkoppelleitung(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonStrangkoppelleitung, Me.m_MaxAnzahlKnotenpunkteStrangkoppelleitung, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getStrangkoppelleitungen, Me.m_AuslegungCancel)
                        If Me.m_AuslegungCancel.Cancel() Then Return
                        If Me.m_Ergebnis.Count > 0 Then Continue For

                        ' Two-stage distributors are the last option and are tried only when
                        ' allowed. No result check follows, so the loop moves straight to the next
                        ' pass.
                        If Me.m_UbergabeParameter.m_ZweiStufigeModulverteilerZulaessig Then
                            t_Zubehoer.SetzteZweistufigeModulVerteiler(Me.m_Ergebnis, Me.m_TechnischMoeglicheVerschaltung, Me.m_ListeVonModulverteilern, t_AuslegungsVariante, Me.m_UbergabeParameter.m_getModulverteiler, AktuelleIterationMaxAnzahlModulverteiler, Me.m_AuslegungCancel)
                        End If
                    End If
                End If
            Next

            ' A cancellation during the last step skips the disconnectors and leaves the results
            ' as collected.
            If Me.m_AuslegungCancel.Cancel() Then Return

            ' Freischalter setzen
            If Me.m_ListeVonFreischaltern IsNot Nothing Then
                If Me.m_UbergabeParameter.m_DCFreischaterVerwenden Then
                    If Me.m_Ergebnis IsNot Nothing Then
                        If Me.m_Ergebnis.Count > 0 Then
                            For ModulverteilerIndex As Integer = 0 To Me.m_Ergebnis.Count - 1 Step 1
                                t_Zubehoer.SetzteFreischalter(Me.m_Ergebnis(ModulverteilerIndex), Me.m_ListeVonFreischaltern, Me.m_UbergabeParameter.m_getFreischalter)
                            Next
                        End If
                    End If
                End If
            End If

            If Me.m_AuslegungCancel.Cancel() Then Return
        End Sub
#End Region

        ''' <summary>
        ''' Returns the live result list. After a cancelled run it holds whatever the steps had
        ''' added until then, possibly without disconnectors.
        ''' </summary>
        Public ReadOnly Property Ergebnis() As List(Of Verschaltung)
            Get
                Return Me.m_Ergebnis
            End Get
        End Property

    End Class
End Namespace
