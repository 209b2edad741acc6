' Estimates how many PV modules to place on each of several roofs, and which storage units go with
' them, by simulating many candidate module counts and keeping the one whose self-consumption
' ratio or autarky degree lands nearest a target. The constructor only stores its inputs, so
' Berechne must run before GetErgebnis returns anything. Berechne sorts the roofs by summed
' irradiation and builds one intermediate result per roof and module count. It then computes each
' one and passes its storage simulations and roof layouts to SetErgebnis. The roof lookup helpers
' all search the stored roof list by DachID, so that list also supplies the attributes of the
' reported distribution.
Imports Galnelio.Berechnung.Elektrik
Imports Galnelio.Berechnung.Elektrik.Lastprofil
Imports Galnelio.Berechnung.Elektrik.Simulation
Imports Galnelio.Interface
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace Kombination
    Public Class AbschaetzungDachFlaeche

#Region "Variablen"

        Private m_ErzeugungsLasgang As List(Of Double)
        Private m_ListeAkku As List(Of IPvSpeicher)
        Private m_ZeitschrittEinheitMinuten As Double
        Private m_LastgangVerbraucher As Lastprofil_Data
        Private m_EigenVerbrauchsQuoteAbsolut As Double
        Private m_AutakieGradAbsolut As Double
        ''' <summary>
        ''' Best result so far; it stays Nothing until SetErgebnis accepts a first non-null
        ''' intermediate result and is not reset between calls to Berechne.
        ''' </summary>
        Private m_Ergebnis As AbschaetzungDachFlaecheErgebnis
        Private m_MultiThread As Boolean
        ''' <summary>
        ''' Stored by reference, so the sort in Berechne reorders the caller's list as well; every
        ''' lookup by DachID searches this list.
        ''' </summary>
        Private m_ListeDachInfo As List(Of DachInfo) = Nothing
        ''' <summary>
        ''' Keyed by "Neigung/Ausrichtung" built with CStr, e.g. "30/180"; Berechne and the sort
        ''' both index it directly, so a roof whose key is missing raises KeyNotFoundException.
        ''' </summary>
        Private m_EinstrahlungsListen As Dictionary(Of String, List(Of Double))
        Private m_TemperaturListen As Dictionary(Of String, List(Of Double))
        Private m_VorladungAbsolut As Double
        Private m_SpeicherVerlusteInBerechnungEinbeziehen As Boolean

#End Region

#Region "Konstruktor"

        ''' <summary>
        ''' Only stores the arguments; lists and dictionaries are kept as references and are read
        ''' when Berechne runs.
        ''' </summary>
        Public Sub New(ByVal p_ListeAkku As List(Of IPvSpeicher),
                        ByVal p_ListeDachInfo As List(Of DachInfo),
                       ByVal p_LastgangVerbraucher As Lastprofil_Data,
                       ByVal p_EinstrahlungsListen As Dictionary(Of String, List(Of Double)),
                       ByVal p_TemperaturListen As Dictionary(Of String, List(Of Double)),
                       ByVal p_ZeitschrittEinheitMinuten As Double,
                       ByVal p_EigenVerbrauchsQuoteAbsolut As Double,
                       ByVal p_AutakieGradAbsolut As Double,
                       ByVal p_MultiThread As Boolean,
                       ByVal p_VorladungAbsolut As Double,
                       ByVal p_SpeicherVerlusteInBerechnungEinbeziehen As Boolean)

            m_ListeDachInfo = p_ListeDachInfo

            m_ListeAkku = p_ListeAkku
            m_ZeitschrittEinheitMinuten = p_ZeitschrittEinheitMinuten
            m_LastgangVerbraucher = p_LastgangVerbraucher
            m_EigenVerbrauchsQuoteAbsolut = p_EigenVerbrauchsQuoteAbsolut
            m_AutakieGradAbsolut = p_AutakieGradAbsolut
            m_MultiThread = p_MultiThread
            m_EinstrahlungsListen = p_EinstrahlungsListen
            m_TemperaturListen = p_TemperaturListen
            m_VorladungAbsolut = p_VorladungAbsolut
            m_SpeicherVerlusteInBerechnungEinbeziehen = p_SpeicherVerlusteInBerechnungEinbeziehen


        End Sub

#End Region

#Region "Methoden"

        ''' <summary>
        ''' Roofs are processed from highest to lowest summed irradiation. For roof i, module counts
        ''' are tried in steps. Earlier roofs keep the count from their last tried step in the
        ''' array, so each candidate combines all earlier roofs at their final count with roof i at
        ''' the current count. All candidates are built first, then computed and rated in the order
        ''' they were built.
        ''' </summary>
        Public Sub Berechne()
            Dim jj As List(Of AbschaetzungDachFlaecheZwischenErgebnis)

            Dim ModulDaten As DachDaten() = Nothing

            Dim PvModulDaten As PvModulTechnischeDaten

            Dim Schrittweite As Integer

            Dim Daten As DachDaten
            Dim Key As String
            Dim ZwischenErgebnis As AbschaetzungDachFlaecheZwischenErgebnis

            m_ListeDachInfo.Sort(New Comparison(Of DachInfo)(AddressOf SortDachNachEinstrahlung))

            jj = New List(Of AbschaetzungDachFlaecheZwischenErgebnis)

            For i As Integer = 0 To m_ListeDachInfo.Count - 1

                PvModulDaten = New PvModulTechnischeDaten

                ' Millimetre dimensions become square metres, e.g. 1000 mm × 1700 mm / 1,000,000 =
                ' 1.7 m².
                PvModulDaten.Flaeche_Qm = CDbl(m_ListeDachInfo(i).IPVModul.Breite_mm * m_ListeDachInfo(i).IPVModul.Laenge_mm / 1000000D)
                PvModulDaten.LeistungMPP_W = CDbl(m_ListeDachInfo(i).IPVModul.Pmpp_W)
                ' The power temperature coefficient is made relative to rated power, e.g. −1.3 W/K
                ' at 310 W gives about −0.0042 per kelvin; a zero coefficient falls back to
                ' −0.0042 below.
                PvModulDaten.LeistungsKoeefizientPVModul_EinsProKelvin = CDbl(m_ListeDachInfo(i).IPVModul.TK_Pmpp_WproK / m_ListeDachInfo(i).IPVModul.Pmpp_W)

                If PvModulDaten.LeistungsKoeefizientPVModul_EinsProKelvin = 0.0 Then
                    PvModulDaten.LeistungsKoeefizientPVModul_EinsProKelvin = -0.0042
                End If

                PvModulDaten.WirkungsgradSTC_Absolut = CDbl(m_ListeDachInfo(i).IPVModul.ETA_STC_absolut)

                ' Larger roofs are sampled more coarsely to limit the number of simulations. Above
                ' 100 modules every 2nd count is tried, above 200 every 4th, above 300 every 6th
                ' and above 400 every 8th; the checks run in ascending order, so the last match
                ' wins.
                Schrittweite = 1

                If m_ListeDachInfo(i).AnzahlModule > 100 Then
                    Schrittweite = 2
                End If

                If m_ListeDachInfo(i).AnzahlModule > 200 Then
                    Schrittweite = 4
                End If

                If m_ListeDachInfo(i).AnzahlModule > 300 Then
                    Schrittweite = 6
                End If

                If m_ListeDachInfo(i).AnzahlModule > 400 Then
                    Schrittweite = 8
                End If

                ' Counts start at 1 and may stop short of the full module count, e.g. 250 modules
                ' with step 4 try 1, 5, …, 249. A roof with zero modules adds no candidates, and
                ' its slot stays Nothing.
                For Anzahl As Integer = 1 To m_ListeDachInfo(i).AnzahlModule Step Schrittweite

                    ' Irradiation and temperature are looked up with the same orientation key, so
                    ' roofs sharing slope and azimuth share weather series.
                    Key = CStr(m_ListeDachInfo(i).Neigung) & "/" & CStr(m_ListeDachInfo(i).Ausrichtung)

                    Daten = New DachDaten(PvModulDaten, Anzahl, m_EinstrahlungsListen(Key), m_TemperaturListen(Key), GeneratroInstallation.Gebaeude, m_ListeDachInfo(i).DachID)

                    ' ReDim Preserve allocates a new array and copies earlier entries, so each
                    ' intermediate result keeps its own snapshot of the layout rather than sharing
                    ' one array that later steps overwrite.
                    ReDim Preserve ModulDaten(i)

                    ModulDaten(i) = Daten

                    ZwischenErgebnis = New AbschaetzungDachFlaecheZwischenErgebnis(m_ListeAkku, m_LastgangVerbraucher, ModulDaten, m_EigenVerbrauchsQuoteAbsolut, m_AutakieGradAbsolut, m_ZeitschrittEinheitMinuten, m_MultiThread, m_VorladungAbsolut, m_SpeicherVerlusteInBerechnungEinbeziehen)

                    jj.Add(ZwischenErgebnis)

                Next
            Next

            ' The Boolean returned by SetErgebnis is discarded here; rejected candidates simply
            ' leave the stored best unchanged.
            For Each Item As AbschaetzungDachFlaecheZwischenErgebnis In jj

                Item.Berechne()

                SetErgebnis(Item.GetErgebnis, VerbraucherArt.Gebaeude)

            Next

        End Sub

        ''' <summary>
        ''' Überprüft, ob das als Parameter übergebene Ergebnis das beste ist.
        ''' Wenn ein neues Ergebnis angegeben wird, dass entweder eine bessere oder genauso gute Eigenverbrauchsquote oder Autarkiegrad hat, wird das 
        ''' beste Ergebnis überschrieben. Ausnahme ist, wenn die Eigenverbrauchsquote oder der Autarkiegrad Absolut vorgegeben ist. Dann wird genau das
        ''' Ergebnis genommen, das am nächtsen an diesen Werten liegt
        ''' </summary>
        ''' <param name="p_Zwischenergebnis"></param>
        ''' <param name="p_key"></param>
        ''' <remarks></remarks>
        Private Function SetErgebnis(p_Zwischenergebnis As Tuple(Of List(Of AkkuSimulation), List(Of DachDaten)), p_key As VerbraucherArt) As Boolean

            Dim Ergebnis As AbschaetzungDachFlaecheErgebnis

            Dim AddedAkku As Boolean
            Dim DachInformation As DachInfo

            ' A missing intermediate result is skipped but still reported as handled with True.
            If IsNothing(p_Zwischenergebnis) Then
                Return True
            End If

            Ergebnis = New AbschaetzungDachFlaecheErgebnis

            ' First accepted result: every simulated storage unit is listed, while autarky and
            ' self-consumption are overwritten on each pass, so the last simulation's values
            ' remain.
            If m_Ergebnis Is Nothing Then

                For Each Simulation As AkkuSimulation In p_Zwischenergebnis.Item1

                    Ergebnis.GewaehlteAkkus.Add(GetAkkuByArtikelnummer(Simulation.GetErgebnis.AkkuArtikelnummer))

                    Ergebnis.AutarkieGrad = Simulation.GetErgebnis.GetAutarkieGrad(p_key)

                    Ergebnis.EigenverbrauchsQuote = Simulation.GetErgebnis.GetEigenverbrauchsQuote(p_key)

                Next

                For Each Dach As DachDaten In p_Zwischenergebnis.Item2

                    DachInformation = GetDachInfo(Dach)

                    Ergebnis.ModulVerteilung.Add(DachInformation)

                Next

                m_Ergebnis = Ergebnis

            Else
                AddedAkku = False

                ' Each simulation is compared with the stored best, not with the result being
                ' built. Several simulations of one candidate can therefore all be added, and the
                ' ratios end up from the last one added.
                For Each Simulation As AkkuSimulation In p_Zwischenergebnis.Item1

                    ' A positive self-consumption target selects by distance to that target;
                    ' otherwise distance to the autarky target decides. Example: target 0.30,
                    ' stored 0.35, new 0.32 gives 0.02 < 0.05, so the new value is taken; a tie
                    ' keeps the stored one.
                    If m_EigenVerbrauchsQuoteAbsolut > 0 Then

                        If (Not m_Ergebnis Is Nothing AndAlso m_Ergebnis.EigenverbrauchsQuote > 0) AndAlso
                            (Math.Abs(Simulation.GetErgebnis.GetEigenverbrauchsQuote(p_key) - m_EigenVerbrauchsQuoteAbsolut) < Math.Abs(m_Ergebnis.EigenverbrauchsQuote - m_EigenVerbrauchsQuoteAbsolut)) Then
                            Ergebnis.GewaehlteAkkus.Add(GetAkkuByArtikelnummer(Simulation.GetErgebnis.AkkuArtikelnummer))

                            Ergebnis.AutarkieGrad = Simulation.GetErgebnis.GetAutarkieGrad(p_key)

                            Ergebnis.EigenverbrauchsQuote = Simulation.GetErgebnis.GetEigenverbrauchsQuote(p_key)
                            AddedAkku = True

                        ElseIf m_Ergebnis Is Nothing OrElse m_Ergebnis.EigenverbrauchsQuote <= 0 Then
                            Ergebnis.GewaehlteAkkus.Add(GetAkkuByArtikelnummer(Simulation.GetErgebnis.AkkuArtikelnummer))

                            Ergebnis.AutarkieGrad = Simulation.GetErgebnis.GetAutarkieGrad(p_key)

                            Ergebnis.EigenverbrauchsQuote = Simulation.GetErgebnis.GetEigenverbrauchsQuote(p_key)
                            AddedAkku = True

                        End If
                    Else

                        If Not m_Ergebnis Is Nothing AndAlso m_Ergebnis.AutarkieGrad > 0 AndAlso (Math.Abs(Simulation.GetErgebnis.GetAutarkieGrad(p_key) - m_AutakieGradAbsolut) < Math.Abs(m_Ergebnis.AutarkieGrad - m_AutakieGradAbsolut)) Then

                            Ergebnis.GewaehlteAkkus.Add(GetAkkuByArtikelnummer(Simulation.GetErgebnis.AkkuArtikelnummer))

                            Ergebnis.AutarkieGrad = Simulation.GetErgebnis.GetAutarkieGrad(p_key)

                            Ergebnis.EigenverbrauchsQuote = Simulation.GetErgebnis.GetEigenverbrauchsQuote(p_key)
                            AddedAkku = True

                        ElseIf m_Ergebnis Is Nothing OrElse m_Ergebnis.AutarkieGrad <= 0 Then
                            Ergebnis.GewaehlteAkkus.Add(GetAkkuByArtikelnummer(Simulation.GetErgebnis.AkkuArtikelnummer))

                            Ergebnis.AutarkieGrad = Simulation.GetErgebnis.GetAutarkieGrad(p_key)

                            Ergebnis.EigenverbrauchsQuote = Simulation.GetErgebnis.GetEigenverbrauchsQuote(p_key)
                            AddedAkku = True

                        End If
                    End If
                Next

                ' The roof layout is built even when no storage unit was accepted, but the return
                ' below then discards it.
                For Each Dach As DachDaten In p_Zwischenergebnis.Item2

                    DachInformation = GetDachInfo(Dach)

                    Ergebnis.ModulVerteilung.Add(DachInformation)

                Next

                ' Returning False leaves m_Ergebnis untouched.
                If AddedAkku = False Then
                    Return False
                End If

                m_Ergebnis = Ergebnis
            End If

            Return True

        End Function

        ''' <summary>
        ''' Turns a simulated roof back into a DachInfo. The module count comes from the candidate,
        ''' and every other attribute is looked up in m_ListeDachInfo by DachID.
        ''' </summary>
        Private Function GetDachInfo(ByVal p_Item2 As DachDaten) As DachInfo

            Dim DachInformation As DachInfo = New DachInfo
            DachInformation.AnzahlModule = p_Item2.Anazahl
            DachInformation.DachID = p_Item2.DachID
            DachInformation.IPVModul = Me.GetPvModul(p_Item2.DachID)
            ' The original ID is fetched as a string and converted with CInt, so the DachID must
            ' exist in the roof list for this to yield a number.
            DachInformation.OriginaleDachID = CInt(GetOriginaleDachID(p_Item2.DachID))
            DachInformation.Ausrichtung = Me.GetAusrichtung(p_Item2.DachID)
            DachInformation.Neigung = Me.GetNeigung(p_Item2.DachID)
            DachInformation.Dachname = GetDachName(p_Item2.DachID)

            Return DachInformation

        End Function

        ''' <summary>
        ''' Returns the module of the first roof with this DachID, or Nothing. The helpers below
        ''' follow the same first-match pattern, with −1 or an empty string as fallback.
        ''' </summary>
        Private Function GetPvModul(p_DachID As Object) As IPVModul
            For Each Info As DachInfo In (From Eintrag As DachInfo In m_ListeDachInfo Where Eintrag.DachID = p_DachID)
                Return Info.IPVModul
            Next
            Return Nothing
        End Function

        Private Function GetAusrichtung(p_DachID As Object) As Double
            For Each Info As DachInfo In (From Eintrag As DachInfo In m_ListeDachInfo Where Eintrag.DachID = p_DachID)
                Return Info.Ausrichtung
            Next
            Return -1
        End Function

        Private Function GetNeigung(p_DachID As Object) As Double
            For Each Info As DachInfo In (From Eintrag As DachInfo In m_ListeDachInfo Where Eintrag.DachID = p_DachID)
                Return Info.Neigung
            Next
            Return -1
        End Function

        Private Function GetDachName(p_DachID As Object) As String
            For Each Info As DachInfo In (From Eintrag As DachInfo In m_ListeDachInfo Where Eintrag.DachID = p_DachID)
                Return Info.Dachname
            Next
            Return String.Empty
        End Function

        Private Function GetOriginaleDachID(ByVal p_DachID As Object) As String
            For Each Info As DachInfo In (From Eintrag As DachInfo In m_ListeDachInfo Where Eintrag.DachID = p_DachID)
                Return CStr(Info.OriginaleDachID)
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Comparison for List.Sort that orders roofs by descending summed irradiation. It returns
        ''' −1 when p_X has the larger sum and 1 when its sum is smaller; identical keys or equal
        ''' sums give 0. Both sums are recomputed on every comparison.
        ''' </summary>
        Private Function SortDachNachEinstrahlung(ByVal p_X As DachInfo, ByVal p_Y As DachInfo) As Integer
            Dim KeyY As String
            Dim KeyX As String

            KeyX = CStr(p_X.Neigung) & "/" & CStr(p_X.Ausrichtung)
            KeyY = CStr(p_Y.Neigung) & "/" & CStr(p_Y.Ausrichtung)

            If m_EinstrahlungsListen(KeyX).Sum > m_EinstrahlungsListen(KeyY).Sum Then

                Return -1

            ElseIf Not KeyX = KeyY Then

                If m_EinstrahlungsListen(KeyX).Sum < m_EinstrahlungsListen(KeyY).Sum Then

                    Return 1

                End If
            End If

            Return 0

        End Function

        ''' <summary>
        ''' Returns the first storage unit with a matching article number, or Nothing when none
        ''' matches.
        ''' </summary>
        Private Function GetAkkuByArtikelnummer(ByVal p_Artikelnummer As String) As IPvSpeicher

            For Each item As IPvSpeicher In (From i As IPvSpeicher In m_ListeAkku Where i.Artikelnummer = p_Artikelnummer)
                Return item
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Nothing until Berechne has run and SetErgebnis has accepted a result; repeated runs only
        ''' replace it with closer results.
        ''' </summary>
        Public Function GetErgebnis() As AbschaetzungDachFlaecheErgebnis
            Return m_Ergebnis
        End Function

#End Region

    End Class
End Namespace
