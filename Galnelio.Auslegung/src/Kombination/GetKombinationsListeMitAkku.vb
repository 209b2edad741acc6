' Builds one extended combination record for each battery-storage simulation result, so the
' combination list can be widened by the available storage units. Berechne walks the simulation
' results and passes each one to GetKombination. GetKombination copies the base record, attaches
' the storage unit found by article number in m_ListeAkku, and fills in self-sufficiency,
' self-consumption, grid and loss values for the given consumer kind. Power series in watts become
' kWh through m_ZeitschrittEinheitMinutenFaktor. The collected records are read through
' GetErgebnisListeAkkuSimulation once Berechne has run.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Artikel
Imports Galnelio.Berechnung.Elektrik

Namespace Kombination
''' <summary>Ermittelt die erweiterte Kombinationsliste</summary>
''' <remarks>Eine Felderweiterung hat über Akkus stattzufinden.</remarks>
Public Class GetKombinationsListeMitAkku

#Region "Objektvariable"
    ''' <summary>Ursprünglicher Kombinationsdatensatz</summary>
    Private m_Kombination As Data
    ''' <summary>Ergebnislistee der Akkus</summary>
    Private m_ErgenislisteAkkuSimulation As List(Of AkkuSimulation)
    ''' <summary>Liste verfügbarer Akkus</summary>
    Private m_ListeAkku As List(Of IPvSpeicher)
    ''' <summary>Faktoren zur Umrechnung des Zeitschritts in Stunde</summary>
    Private m_ZeitschrittEinheitMinutenFaktor As Double
    ''' <summary>
    ''' Output list, created empty in the constructor and only appended to by Berechne.
    ''' </summary>
    Private m_ErgebnisListeKombinationMitAkku As Generic.List(Of Data) = Nothing
#End Region

#Region "Konstrukor"
    Public Sub New(p_ListeAkku As List(Of IPvSpeicher), ByVal p_ZeitschrittEinheitMinutenFaktor As Double, ByVal p_ErgenislisteAkkuSimulation As List(Of AkkuSimulation), _
                   ByVal p_Kombination As Data)
        m_Kombination = p_Kombination
        m_ListeAkku = p_ListeAkku
        m_ZeitschrittEinheitMinutenFaktor = p_ZeitschrittEinheitMinutenFaktor
        m_ErgenislisteAkkuSimulation = p_ErgenislisteAkkuSimulation
        m_ErgebnisListeKombinationMitAkku = New Generic.List(Of Data)
    End Sub

#End Region

#Region "Methoden"
    ''' <summary>
    ''' Records are appended in the order of the simulation result list, and results for which
    ''' GetKombination returns Nothing are skipped. A second call appends again without clearing, so
    ''' the list then holds each record twice.
    ''' </summary>
    Public Sub Berechne(ByVal p_key As VerbraucherArt)
        Dim lKombination As Data
        For Each lErgebnisAkkuSimulation As AkkuSimulation In m_ErgenislisteAkkuSimulation
            lKombination = Me.GetKombination(m_Kombination, lErgebnisAkkuSimulation, p_key)
            If lKombination IsNot Nothing Then
                m_ErgebnisListeKombinationMitAkku.Add(lKombination)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns the first storage unit in m_ListeAkku whose article number equals p_Artikelnummer,
    ''' or Nothing when none matches.
    ''' </summary>
    Private Function GetAkkuByArtikelnummer(ByVal p_Artikelnummer As String) As IPvSpeicher
        Dim lAkku As IPvSpeicher
        Dim lAkkuGefunden As IPvSpeicher = Nothing
        For Each lAkku In From item In m_ListeAkku Where item.Artikelnummer = p_Artikelnummer
            lAkkuGefunden = lAkku
            Exit For
        Next
        If lAkkuGefunden Is Nothing Then
            Return Nothing
        Else
            Return lAkkuGefunden
        End If
    End Function
    ''' <summary>Ermittelt anhand eines Kombinationsdatensatz und eines Akkuergebnisses den  erweiterten Kombinationsdatensatz</summary>
    ''' <param name="p_Kombination">Kombinationsdatensatz</param>
    ''' <param name="p_ErgebnisAkkuSimulation">Ergebniss des AKkus des entsprechenden Akkus</param>
    ''' <returns>Kombinationsdatensatz(erweitert)</returns>
    Public Function GetKombination(ByVal p_Kombination As Data, ByVal p_ErgebnisAkkuSimulation As AkkuSimulation, ByVal p_key As VerbraucherArt) As Data
        Dim lKombinationsListenErgebnis As Data
        ' A missing simulation result yields no record, which Berechne then leaves out.
        If p_ErgebnisAkkuSimulation Is Nothing Then
            Return Nothing
        End If
        ' All fields below are set on the object returned by Copy, not on p_Kombination itself.
        lKombinationsListenErgebnis = p_Kombination.Copy()
        ' If the article number is not in m_ListeAkku, PVSpeicher stays Nothing but the record is
        ' still returned.
        lKombinationsListenErgebnis.PVSpeicher = Me.GetAkkuByArtikelnummer(p_ErgebnisAkkuSimulation.GetErgebnis.AkkuArtikelnummer)
        lKombinationsListenErgebnis.AutakieGrad_Absolut = p_ErgebnisAkkuSimulation.GetErgebnis.GetAutarkieGrad(p_key)
        lKombinationsListenErgebnis.EigenverbrauchsQuote_Absolut = p_ErgebnisAkkuSimulation.GetErgebnis.GetEigenverbrauchsQuote(p_key)
        ' Energy is the sum of the per-time-step power in W, times the step-length factor, divided
        ' by 1000 for kWh. For example, four 500 W samples with a factor of 0.25 give 2000 × 0.25
        ' / 1000 = 0.5 kWh. The kWh fields below use the same conversion.
        lKombinationsListenErgebnis.EingespeistNetz_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.LeistungEingespeisstNetz_W Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        ' Grid draw, direct use and the values without storage are taken for p_key, while feed-in
        ' and storage losses are read without it.
        lKombinationsListenErgebnis.BezogenNetz_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.getLeistungBezogenNetz_W(p_key) Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        lKombinationsListenErgebnis.DirektVerbrauch_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.getDirektVerbrauch_W(p_key) Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        lKombinationsListenErgebnis.DirektVerbrauchOhnePVSpeicher_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.getDirektVerbrauchOhnePVSpeicher_W(p_key) Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        ' Full and partial cycle counts are copied as they stand, with no time-step conversion.
        lKombinationsListenErgebnis.GesamtZyklen = p_ErgebnisAkkuSimulation.GetErgebnis.GesamtZyclen
        lKombinationsListenErgebnis.EigenverbrauchsQuoteOhnePVSpeicher_Absolut = p_ErgebnisAkkuSimulation.GetErgebnis.GetEigenverbrauchsQuoteOhnePVSpeicher(p_key)
        lKombinationsListenErgebnis.AutakieGradOhnePVSpeicher_Absolut = p_ErgebnisAkkuSimulation.GetErgebnis.GetAutarkieGradOhnePVSpeicher(p_key)
        lKombinationsListenErgebnis.TeilZyklen = p_ErgebnisAkkuSimulation.GetErgebnis.TeilZyclen
        lKombinationsListenErgebnis.EingespeisstNetzOhnePVSpeicher_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.LeistungEingespeisstNetzOhnePVSpeicher_W Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        lKombinationsListenErgebnis.BezogenNetzOhnePVSpeicher_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.getLeistungBezogenNetzOhnePVSpeicher_W(p_key) Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        lKombinationsListenErgebnis.SpeicherVerluste_kWh = (From Ergebnis In p_ErgebnisAkkuSimulation.GetErgebnis.SpeicherVerluste_W Select Ergebnis).Sum * m_ZeitschrittEinheitMinutenFaktor / 1000
        Return lKombinationsListenErgebnis
    End Function
    ''' <summary>
    ''' Returns the internal list itself, which stays empty until Berechne has run.
    ''' </summary>
    Public Function GetErgebnisListeAkkuSimulation() As Generic.List(Of Data)
        Return m_ErgebnisListeKombinationMitAkku
    End Function
#End Region

#Region "Properties"
#End Region

End Class

End Namespace
