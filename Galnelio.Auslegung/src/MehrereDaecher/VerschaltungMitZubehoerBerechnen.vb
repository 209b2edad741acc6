' Takes a list of technically possible interconnections and hands each one to its own
' VerschaltungMitZubehoerThread, which works out that interconnection with accessories. It then
' merges all non-empty worker results into one list. The constructor only stores its inputs, so
' Berechnen must run before Ergebnis holds anything. Every worker receives references to the same
' component lists, dictionaries, cancel object and parameter object. With multithreading on, each
' worker runs as its own Task; otherwise each worker runs right after it is created.
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Berechnung.Elektrotechnik
Imports Galnelio.Interface.Elektrik

Namespace MehrereDaecher
    Public Class VerschaltungMitZubehoerBerechnen

        ''' <summary>
        ''' Only stores the arguments. m_Ergebnis starts as an empty list, so Ergebnis returns an
        ''' empty list rather than Nothing if read before Berechnen.
        ''' </summary>
        Public Sub New(p_TechnischMoeglicheVerschaltungen As List(Of Verschaltung),
                       p_ListeVonModulverteilern As List(Of IModulverteiler),
                       p_ListeVonVerbindern As List(Of IVerbindung),
                       p_ListeVonFreischaltern As List(Of IFreischalter),
                       p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean,
                       p_AbWievielStringsProAskModulverteilerNotwendig As Dictionary(Of String, Integer),
                       p_AuslegungCancel As AuslegungCancel,
                       p_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung),
                       p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer,
                       p_AuselgungsVariante As Dictionary(Of String, Galnelio.Auslegung.Enum.AuslegungsVariante),
                       p_UbergabeParameter As UebergabeParameter_getVerschaltungen,
                       p_MultiThread As Boolean)

            m_TechnischMoeglicheVerschaltungen = p_TechnischMoeglicheVerschaltungen
            m_ListeVonModulverteilern = p_ListeVonModulverteilern
            m_ListeVonVerbindern = p_ListeVonVerbindern
            m_ListeVonFreischaltern = p_ListeVonFreischaltern
            m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = p_StringsNurPrinzipiellAufAnschlussklemmenVerteilen
            m_AbWievielStringsProAskModulverteilerNotwendig = p_AbWievielStringsProAskModulverteilerNotwendig
            m_AuslegungCancel = p_AuslegungCancel
            m_ListeVonStrangkoppelleitung = p_ListeVonStrangkoppelleitung
            m_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
            m_AuselgungsVariante = p_AuselgungsVariante
            m_UbergabeParameter = p_UbergabeParameter
            m_MultiThread = p_MultiThread
            m_Ergebnis = New List(Of Verschaltung)

        End Sub


#Region "Eigenschaften"
        Private ReadOnly m_TechnischMoeglicheVerschaltungen As List(Of Verschaltung)
        Private ReadOnly m_ListeVonModulverteilern As List(Of IModulverteiler)
        Private ReadOnly m_ListeVonVerbindern As List(Of IVerbindung)
        Private ReadOnly m_ListeVonFreischaltern As List(Of IFreischalter)
        Private ReadOnly m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean
        Private ReadOnly m_AbWievielStringsProAskModulverteilerNotwendig As Dictionary(Of String, Integer)
        Private ReadOnly m_AuslegungCancel As AuslegungCancel
        Private ReadOnly m_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung)
        Private ReadOnly m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
        Private ReadOnly m_AuselgungsVariante As Dictionary(Of String, Galnelio.Auslegung.Enum.AuslegungsVariante)
        Private ReadOnly m_UbergabeParameter As UebergabeParameter_getVerschaltungen
        Private ReadOnly m_MultiThread As Boolean

        ''' <summary>
        ''' Berechnen only appends to this list and never clears it, so a second call adds the
        ''' results again.
        ''' </summary>
        Private m_Ergebnis As List(Of Verschaltung)
#End Region

        ''' <summary>
        ''' Builds one worker per input interconnection, runs them either sequentially or in
        ''' parallel, and then collects their results.
        ''' </summary>
        Public Sub Berechnen()

            Dim ListeVerschaltung As New List(Of VerschaltungMitZubehoerThread)
            Dim t As New List(Of Task)()

            Dim verschaltung As VerschaltungMitZubehoerThread
            For Each v As Verschaltung In m_TechnischMoeglicheVerschaltungen
                verschaltung = New VerschaltungMitZubehoerThread(v, m_ListeVonModulverteilern, m_ListeVonVerbindern, m_ListeVonFreischaltern, m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen, m_AbWievielStringsProAskModulverteilerNotwendig, m_AuslegungCancel, m_ListeVonStrangkoppelleitung, m_MaxAnzahlKnotenpunkteStrangkoppelleitung,
                                                                m_AuselgungsVariante, m_UbergabeParameter)
                ' In sequential mode each worker finishes its calculation before the next one is
                ' created, so every worker is done when the loop ends.
                If Not m_MultiThread Then
                    verschaltung.BerechneVerschaltungen()
                End If
                ' Workers are kept in input order in both modes, and that order decides the order
                ' of the merged results.
                ListeVerschaltung.Add(verschaltung)
            Next

            If m_MultiThread Then

                '*****************Paralel********************
                '**netFramework 4.0-implementierung
                For Each verschaltungThread In ListeVerschaltung
                    ' The Task is created first and started separately. AddressOf binds the
                    ' delegate to this iteration's worker instance.
                    Dim aTask As New Task(AddressOf verschaltungThread.BerechneVerschaltungen)
                    t.Add(aTask)
                    aTask.Start()
                Next

                ' Blocks until every task has finished, so the collection loop below never reads a
                ' partial result. If any worker throws, Task.WaitAll rethrows the exception here
                ' wrapped in an AggregateException.
                Task.WaitAll(t.ToArray())
                '***************************************************

            End If


            ' Concatenates worker results in input order. For example, workers yielding 2, 0 and 3
            ' interconnections give 5 entries, and the empty one is skipped.
            For Each verschaltungThredItem In ListeVerschaltung
                If verschaltungThredItem.Ergebnis.Count > 0 Then
                    m_Ergebnis.AddRange(verschaltungThredItem.Ergebnis)
                End If
            Next


        End Sub

        ''' <summary>
        ''' Returns the internal list itself, so changes made by a caller also change the object's
        ''' stored result.
        ''' </summary>
        Public ReadOnly Property Ergebnis As List(Of Verschaltung)
            Get
                Return m_Ergebnis
            End Get
        End Property
    End Class
End Namespace
