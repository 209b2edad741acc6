' Builds one AkkuSimulation per storage unit, with every unit facing the same generation and
' consumption profiles, then runs all the simulations and hands back the list. Berechne must run
' first: it creates the simulations and starts them either as parallel tasks or one after another
' on the calling thread. Until then GetErgebnisListeAkkuSimulation returns Nothing.
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung
Imports Galnelio.[Interface].Elektrik

Namespace Kombination
    Public Class BerechneAkkuErgebnisListe

        Private m_ErzeugungsLasgang As List(Of Double)
        Private m_ListeAkku As List(Of IPvSpeicher)
        Private m_ZeitschrittEinheitMinutenFaktor As Double
        Private m_LastgangVerbraucher As Lastprofil.Lastprofil_Data
        Private m_ErgebnisListe As List(Of AkkuSimulation) = Nothing
        Private m_MultiThread As Boolean
        Private m_VorladungAbsolut As Double
        ''' <summary>
        ''' Kept as a Double but only compared with zero, so any nonzero value, for example 0.5,
        ''' switches loss handling on in every simulation.
        ''' </summary>
        Private m_SpeicherVerlusteInBerechnungEinbeziehen As Double

        ''' <summary>
        ''' Ausgangspunkt für akkusimulationen
        ''' </summary>
        ''' <param name="p_ErzeugungsLasgang">[W]</param>
        ''' <param name="p_LastgangVerbraucher">[W]</param>
        Public Sub New(
            ByVal p_ErzeugungsLasgang As List(Of Double),
            ByVal p_ListeAkku As List(Of IPvSpeicher),
            ByVal p_ZeitschrittEinheitMinutenFaktor As Double,
            ByVal p_LastgangVerbraucher As Lastprofil.Lastprofil_Data,
            ByVal p_MultiThread As Boolean,
            ByVal p_VorladungAbsolut As Double,
            ByVal p_SpeicherVerlusteInBerechnungEinbeziehen As Double
            )
            m_ErzeugungsLasgang = p_ErzeugungsLasgang
            m_ListeAkku = p_ListeAkku
            m_ZeitschrittEinheitMinutenFaktor = p_ZeitschrittEinheitMinutenFaktor
            m_LastgangVerbraucher = p_LastgangVerbraucher
            m_MultiThread = p_MultiThread
            m_VorladungAbsolut = p_VorladungAbsolut
            m_SpeicherVerlusteInBerechnungEinbeziehen = p_SpeicherVerlusteInBerechnungEinbeziehen
        End Sub


        Public Sub Berechne()
            ' The list is rebuilt on each call, so calling Berechne again drops earlier results
            ' and simulates from scratch.
            m_ErgebnisListe = GetAkkuSimulationsListe()

            If m_MultiThread Then
                Dim Tasks As New List(Of System.Threading.Tasks.Task)

                ' Each unit gets its own task. WaitAll blocks until all of them finish, and an
                ' exception in any task is rethrown there wrapped in an AggregateException.
                For Each x In m_ErgebnisListe
                    Dim oTask As New System.Threading.Tasks.Task(AddressOf x.Simuliere)
                    Tasks.Add(oTask)
                    oTask.Start()
                Next

                System.Threading.Tasks.Task.WaitAll(Tasks.ToArray)
            Else
                ' This path runs the simulations in list order on the calling thread.
                For Each x In m_ErgebnisListe
                    x.Simuliere()
                Next
            End If

        End Sub

        Private Function GetAkkuSimulationsListe() As List(Of AkkuSimulation)
            Dim oList As New List(Of AkkuSimulation)

            For Each x In m_ListeAkku
                ' Technical data is taken from each storage unit, with a fixed 0 as the last
                ' argument.
                Dim oAkkuTechDaten = New AkkuTechnischeDaten(x.WirkungsgradEntLadenAbsolut,
                                                             x.WirkungsgradLadenAbsolut, x.LeistungLadenDauer_W,
                                                             x.LeistungEntLadenDauer_W, x.Entladung_bis_Wh,
                                                             x.Kapatzitaet_Wh, x.EntladeSchwelle_W,
                                                             x.TeilZyklenBisZwangsladung, x.TageBisZwangsladung,
                                                             x.VorladungMoeglich, x.Netzparallel, x.Berechnungssystem, 0)
                ' Only the technical data and the article number differ between simulations.
                ' Profiles, time-step factor and preload are shared.
                Dim oAkku = New AkkuSimulation(m_ErzeugungsLasgang, m_LastgangVerbraucher, oAkkuTechDaten,
                                               m_ZeitschrittEinheitMinutenFaktor, x.Artikelnummer, m_VorladungAbsolut,
                                               m_SpeicherVerlusteInBerechnungEinbeziehen <> 0)
                oList.Add(oAkku)
            Next
            ' An empty storage list gives an empty result, so Berechne then simulates nothing.
            Return oList
        End Function

        Public Function GetErgebnisListeAkkuSimulation() As List(Of AkkuSimulation)
            Return m_ErgebnisListe
        End Function

    End Class
End Namespace
