' Estimates PV generation from the roof list and simulates the given batteries against the
' consumer load profile. It then keeps only the simulations whose battery passes both the charge
' and the discharge size check. The constructor only stores its inputs. Berechne must run before
' GetErgebnis, and GetErgebnis returns Nothing if no simulation exists or none passes.
' GetAkkuByArtikelnummer links each simulation result back to its battery, so that battery's
' capacity and efficiencies can be read.
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Artikel

Namespace Kombination
''' <summary>
''' Setzt den Lastgang mit den Akkus auf dem Groesten Dach in Relation 
''' </summary>
Public Class AbschaetzungDachFlaecheZwischenErgebnis
    Private m_MultiThread As Boolean
    ''' <summary>
    ''' Pairs the passing simulations with a list of the roofs; stays Nothing unless at least one
    ''' simulation passes.
    ''' </summary>
    Private m_Ergebins As Tuple(Of List(Of AkkuSimulation), List(Of DachDaten))
    Private m_ZeitschrittEinheitMinuten As Double
    Private m_ListeAkku As List(Of IPvSpeicher)
    Private m_LastgangVerbraucher As Berechnung.Elektrik.Lastprofil.Lastprofil_Data
    Private m_EigenVerbrauchsQuoteAbsolut As Double
    Private m_AutakieGradAbsolut As Double
    Private m_Dachliste() As DachDaten
    Private m_VorladungAbsolut As Double
    Private m_SpeicherVerlusteInBerechnungEinbeziehen As Boolean

    Public Sub New(ByVal p_ListeAkku As List(Of IPvSpeicher), ByVal p_LastgangVerbraucher As Galnelio.Berechnung.Elektrik.Lastprofil.Lastprofil_Data, ByVal p_Dachliste() As DachDaten, ByVal p_EigenVerbrauchsQuoteAbsolut As Double, ByVal p_AutakieGradAbsolut As Double, p_ZeitschrittEinheitMinuten As Double, ByVal p_MultiThread As Boolean, ByVal p_VorladungAbsolut As Double, ByVal p_SpeicherVerlusteInBerechnungEinbeziehen As Boolean)

        Me.m_ZeitschrittEinheitMinuten = p_ZeitschrittEinheitMinuten
        Me.m_ListeAkku = p_ListeAkku
        Me.m_LastgangVerbraucher = p_LastgangVerbraucher
        Me.m_EigenVerbrauchsQuoteAbsolut = p_EigenVerbrauchsQuoteAbsolut
        Me.m_AutakieGradAbsolut = p_AutakieGradAbsolut
        Me.m_MultiThread = p_MultiThread
        Me.m_Dachliste = p_Dachliste
        Me.m_VorladungAbsolut = p_VorladungAbsolut
        Me.m_SpeicherVerlusteInBerechnungEinbeziehen = p_SpeicherVerlusteInBerechnungEinbeziehen

    End Sub


    Public Sub Berechne()

        BerechneZwischenErgebnis()

    End Sub


    ''' <summary>
    ''' Simuliert den Lastgang
    ''' </summary>
    Private Sub BerechneZwischenErgebnis()

        Dim BerechneAkku As BerechneAkku

        Dim erzeugungslasgangAbschaetzung As ErzeugungslasgangAbschaetzung


        ' The generation estimate is computed once for all roofs together, and its result is the
        ' input for the battery simulation below.
        erzeugungslasgangAbschaetzung = New ErzeugungslasgangAbschaetzung(m_Dachliste.ToList(), 0.8, 0, m_ZeitschrittEinheitMinuten)
        erzeugungslasgangAbschaetzung.Simuliere()

        ' Berechnung der Erzeugung, Eigenverbrauch, AutarkieGrad, Überschuss für den Profilgang bei größte Akkuanlage
        BerechneAkku = New BerechneAkku(erzeugungslasgangAbschaetzung.GetErgebnis(), Me.m_ListeAkku, m_ZeitschrittEinheitMinuten, m_LastgangVerbraucher, m_EigenVerbrauchsQuoteAbsolut, m_AutakieGradAbsolut, Me.m_MultiThread, Me.m_VorladungAbsolut, m_SpeicherVerlusteInBerechnungEinbeziehen)
        'Berechnung des Lastganges und DachinventizierungsListe
        BerechneAkku.Berechne()

        ' Returning here leaves m_Ergebins unset, so GetErgebnis reports no result.
        If BerechneAkku.GetErgebnisListeAkkuSimulation() Is Nothing OrElse BerechneAkku.GetErgebnisListeAkkuSimulation.Count <= 0 Then
            Return
        End If

        Dim ergebin_liste As List(Of AkkuSimulation)
        Dim akku_gefunden As IPvSpeicher
        Dim klein_genug_laden As Boolean
        Dim klein_genug_entladen As Boolean

        ergebin_liste = New List(Of AkkuSimulation)

        ' Akkus übernehmen, die klein genug für die maximal ladbare und entladbare Energie sind
        For index As Integer = 0 To BerechneAkku.GetErgebnisListeAkkuSimulation.Count - 1

            ' Maps the simulation back to its battery through the article number stored in the
            ' simulation result.
            akku_gefunden = Me.GetAkkuByArtikelnummer(BerechneAkku.GetErgebnisListeAkkuSimulation.Item(index).GetErgebnis.AkkuArtikelnummer)

            ' Usable energy is capacity minus the discharge floor, divided by the charge
            ' efficiency to get the energy needed to fill it, e.g. (10000 - 1000) / 0.9 = 10000
            ' Wh.
            klein_genug_laden = BerechneAkku.GetErgebnisListeAkkuSimulation.Item(index).GetErgebnis.PVSpeicherKleinGenugFuerMaxLadbareEnergie((akku_gefunden.Kapatzitaet_Wh - akku_gefunden.Entladung_bis_Wh) / akku_gefunden.WirkungsgradLadenAbsolut)
            ' For discharging, usable energy is multiplied by the discharge efficiency instead,
            ' e.g. (10000 - 1000) * 0.95 = 8550 Wh deliverable.
            klein_genug_entladen = BerechneAkku.GetErgebnisListeAkkuSimulation.Item(index).GetErgebnis.PVSpeicherKleinGenugFuerMaxEntLadbareEnergie((akku_gefunden.Kapatzitaet_Wh - akku_gefunden.Entladung_bis_Wh) * akku_gefunden.WirkungsgradEntLadenAbsolut)

            ' A simulation is kept only if both checks pass, and kept simulations retain their
            ' original order.
            If klein_genug_laden Then
                If klein_genug_entladen Then
                    ergebin_liste.Add(BerechneAkku.GetErgebnisListeAkkuSimulation.Item(index))
                End If
            End If
        Next

        ' Returning when no simulation passed keeps m_Ergebins at Nothing rather than holding an
        ' empty list.
        If ergebin_liste Is Nothing OrElse ergebin_liste.Count <= 0 Then
            Return
        End If
        ' ToList puts the roofs into a new list object for the result tuple.
        Me.m_Ergebins = New Tuple(Of List(Of AkkuSimulation), List(Of DachDaten))(ergebin_liste, Me.m_Dachliste.ToList)

    End Sub

    ''' <summary>
    ''' Returns the first battery in m_ListeAkku whose article number matches, or Nothing if none
    ''' does.
    ''' </summary>
    Private Function GetAkkuByArtikelnummer(ByVal p_Artikelnummer As String) As IPvSpeicher
        Dim tmp_Ergebnis As IPvSpeicher

        For Each p_Speicher As IPvSpeicher In (From Speicher As IPvSpeicher In Me.m_ListeAkku Where Speicher.Artikelnummer = p_Artikelnummer)
            tmp_Ergebnis = p_Speicher
            Return tmp_Ergebnis
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns Nothing until Berechne has run and at least one simulation passed the size checks.
    ''' </summary>
    Public Function GetErgebnis() As Tuple(Of List(Of AkkuSimulation), List(Of DachDaten))
        Return m_Ergebins

    End Function


End Class
End Namespace
