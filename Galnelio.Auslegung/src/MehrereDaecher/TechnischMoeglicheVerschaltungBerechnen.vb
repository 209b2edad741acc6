' Gathers technically possible Verschaltung results for all roofs in m_ListeDachinfo by creating
' one TechnischMoeglicheVerschaltungThread worker per Wechselrichter. Every worker gets the same
' roof data, temperature and Leistungsverhaeltnis limits, cancel object and lookup dictionaries.
' The constructor only stores the inputs, so BerechneVerschaltungen must run before Ergebnis holds
' anything. Depending on m_MultiThread, the workers run one after another on the calling thread or
' as parallel tasks that are awaited together. Their results are then appended to one list in the
' order of m_Wechselrichter.
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.Interface.Elektrik

Namespace MehrereDaecher

    Public Class TechnischMoeglicheVerschaltungBerechnen

#Region " Private Variablen "

        ''' <summary>
        ''' The readonly fields are handed unchanged to each worker, so list and dictionary
        ''' arguments are the same object references for all of them. In multithread mode they are
        ''' read by several workers at once.
        ''' </summary>
        Private ReadOnly m_ListeDachinfo As List(Of DachInfo)
        Private ReadOnly m_Wechselrichter As List(Of IWechselrichter)
        Private ReadOnly m_EinstrahlungWProQm As Double
        Private ReadOnly m_MinTemperaturGradFuerMpp As Double
        Private ReadOnly m_MinTemperaturGradFuerLeerlauf As Double
        Private ReadOnly m_MaxTemperaturGrad As Double
        Private ReadOnly m_MinLeistungsverhaeltnisProzent As Double
        Private ReadOnly m_MaxLeistungsverhaeltnisProzent As Double
        Private ReadOnly m_InitialwerteVerwenden As Boolean
        Private ReadOnly m_AuslegungCancel As AuslegungCancel
        Private ReadOnly m_IstStrangWechsleichterBeachten As Boolean
        Private ReadOnly m_AuselgungsVariante As Dictionary(Of String, [Enum].AuslegungsVariante)
        Private ReadOnly m_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung)
        Private ReadOnly m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
        Private ReadOnly m_VerschiebungsFaktor As Double
        Private ReadOnly m_ListeVonDcOptmierer As List(Of IDCOptimierer)
        Private ReadOnly m_GetDcOptimierer As [Module].Suche.DCOptimierer
        Private ReadOnly m_EinstrahlungKWhproQm As Dictionary(Of String, List(Of Double))
        Private ReadOnly m_UmgebungsTemperaturCelsius As Dictionary(Of String, List(Of Double))
        Private ReadOnly m_GeneratroInstallation As Dictionary(Of String, Berechnung.Elektrik.Simulation.GeneratroInstallation)
        Private ReadOnly m_MultiThread As Boolean

#End Region

#Region " Ergebniss "


        ''' <summary>
        ''' Created once per instance and only ever appended to. Each call of BerechneVerschaltungen
        ''' adds its results after any earlier ones, because nothing clears this list.
        ''' </summary>
        Private m_Ergebnis As New List(Of Verschaltung)

#End Region ' "Ergebniss"

#Region " New "

        ''' <summary>
        ''' Only stores references and does no checks or copies. The parameter order differs from
        ''' the field order and from the worker constructor's order, for example
        ''' p_MinTemperaturGradFuerLeerlauf comes after p_VerschiebungsFaktor, so positional callers
        ''' must follow this signature exactly.
        ''' </summary>
        Public Sub New(ByVal p_ListeDachinfo As List(Of DachInfo), p_Wechselrichter As List(Of IWechselrichter), ByVal p_EinstrahlungWProQm As Double, ByVal p_MinTemperaturGradFuerMpp As Double, ByVal p_MaxTemperaturGrad As Double, ByVal p_MinLeistungsverhaeltnisProzent As Double, ByVal p_MaxLeistungsverhaeltnisProzent As Double, ByVal p_InitialwerteVerwenden As Boolean, ByVal p_AuslegungCancel As AuslegungCancel, ByVal p_IstStrangWechsleichterBeachten As Boolean, ByVal p_AuselgungsVariante As Dictionary(Of String, [Enum].AuslegungsVariante), ByVal p_ListeVonStrangkoppelleitung As List(Of IStrangkoppelleitung), ByVal p_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer, ByVal p_VerschiebungsFaktor As Double, p_MinTemperaturGradFuerLeerlauf As Double, p_ListeVonDCOptmierer As List(Of IDCOptimierer), p_GetDCOptimierer As [Module].Suche.DCOptimierer, p_EinstrahlungKWhproQm As Dictionary(Of String, List(Of Double)), p_UmgebungsTemperaturCelsius As Dictionary(Of String, List(Of Double)), p_GeneratroInstallation As Dictionary(Of String, Berechnung.Elektrik.Simulation.GeneratroInstallation), p_MultiThread As Boolean)
            m_ListeDachinfo = p_ListeDachinfo
            m_Wechselrichter = p_Wechselrichter
            m_EinstrahlungWProQm = p_EinstrahlungWProQm
            m_MinTemperaturGradFuerMpp = p_MinTemperaturGradFuerMpp
            m_MinTemperaturGradFuerLeerlauf = p_MinTemperaturGradFuerLeerlauf
            m_MaxTemperaturGrad = p_MaxTemperaturGrad
            m_MinLeistungsverhaeltnisProzent = p_MinLeistungsverhaeltnisProzent
            m_MaxLeistungsverhaeltnisProzent = p_MaxLeistungsverhaeltnisProzent
            m_InitialwerteVerwenden = p_InitialwerteVerwenden
            m_AuslegungCancel = p_AuslegungCancel
            m_IstStrangWechsleichterBeachten = p_IstStrangWechsleichterBeachten
            m_AuselgungsVariante = p_AuselgungsVariante
            m_ListeVonStrangkoppelleitung = p_ListeVonStrangkoppelleitung
            m_MaxAnzahlKnotenpunkteStrangkoppelleitung = p_MaxAnzahlKnotenpunkteStrangkoppelleitung
            m_VerschiebungsFaktor = p_VerschiebungsFaktor
            m_ListeVonDcOptmierer = p_ListeVonDCOptmierer
            m_GetDcOptimierer = p_GetDCOptimierer
            m_EinstrahlungKWhproQm = p_EinstrahlungKWhproQm
            m_UmgebungsTemperaturCelsius = p_UmgebungsTemperaturCelsius
            m_GeneratroInstallation = p_GeneratroInstallation
            m_MultiThread = p_MultiThread
        End Sub

#End Region ' "New"

#Region " Berechne "

        Public Sub BerechneVerschaltungen()

            Dim liste As New List(Of TechnischMoeglicheVerschaltungThread)
            For Each wechselrichter In m_Wechselrichter
                Dim th As New TechnischMoeglicheVerschaltungThread(m_ListeDachinfo, wechselrichter, m_EinstrahlungWProQm, m_MinTemperaturGradFuerMpp, m_MaxTemperaturGrad, m_MinLeistungsverhaeltnisProzent, m_MaxLeistungsverhaeltnisProzent, m_InitialwerteVerwenden, m_AuslegungCancel, m_IstStrangWechsleichterBeachten, m_AuselgungsVariante, m_ListeVonStrangkoppelleitung, m_MaxAnzahlKnotenpunkteStrangkoppelleitung, m_VerschiebungsFaktor, m_MinTemperaturGradFuerLeerlauf, m_ListeVonDcOptmierer, m_GetDcOptimierer, m_EinstrahlungKWhproQm, m_UmgebungsTemperaturCelsius, m_GeneratroInstallation)

                ' Without multithreading, each worker finishes its calculation inside this loop
                ' before the next Wechselrichter's worker is created.
                If Not m_MultiThread Then
                    th.Berechne()
                End If
                liste.Add(th)
            Next
            'auf Berechnungen warten
            If m_MultiThread Then
                ' Tasks are only created after all workers exist, so every worker in liste is
                ' started, and none twice.
                Dim taskliste As New List(Of Task)
                For Each element In liste

                    ' New Task plus Start queues element.Berechne on the thread pool, and the
                    ' workers run concurrently.
                    Dim task As New Task(AddressOf element.Berechne)
                    taskliste.Add(task)
                    task.Start()

                Next
                ' Blocks until every task has ended. If any Berechne throws, WaitAll raises an
                ' AggregateException after all tasks finish, and none of the results below are
                ' merged.
                Task.WaitAll(taskliste.ToArray)
            End If

            ' The merge follows the order of liste, which matches m_Wechselrichter, not the order
            ' in which tasks finished. With Wechselrichter A, B and C where B finds nothing,
            ' Ergebnis holds A's results followed by C's.
            For Each element In liste

                If element.Ergebnis.Count <= 0 Then
                    Continue For
                Else
                    m_Ergebnis.AddRange(element.Ergebnis)
                End If


            Next
        End Sub

#End Region ' "Berechne"

#Region " Ergebnis "

        ''' <summary>
        ''' Returns the internal list itself, not a copy, so changes made by a caller affect this
        ''' instance. The list is empty until BerechneVerschaltungen has run.
        ''' </summary>
        Public ReadOnly Property Ergebnis As List(Of Verschaltung)
            Get
                Return m_Ergebnis
            End Get
        End Property

#End Region ' "Ergebnis"

    End Class

End Namespace
