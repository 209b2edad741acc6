' Builds inverter combinations that split every roof's modules between two interconnection
' layouts, with the same inverter count of each type on every roof. Berechne joins the roof IDs
' into a key and fetches the matching layouts from a SkalierungsVerwaltung built in the
' constructor. It then runs the search, which reads the settings held in read-only fields. The
' search takes each candidate as the first type and tries inverter counts from the largest that
' fits every roof downward. For each count it asks AllgemeineMethoden for a second layout that
' covers the remaining modules. Accepted pairs go into m_Ergebnis, which Ergebnis returns after
' Berechne has run.
Imports Galnelio.Auslegung.MehrereDaecher
Namespace MehrereDaecher
    Public Class VerschalteAlleTeilgeneratorenSymetrischAufZweiWRTypenThread
        Implements IHochskallieren


#Region " Private Member "
        ''' <summary>
        ''' Roof order matters: the lookup key and the per-roof remaining module counts are both
        ''' built in this order and later matched back by index.
        ''' </summary>
        Private ReadOnly m_ListeDachInfo As List(Of UebergabeParameter.DachInfo)
        Private ReadOnly m_PhasenSchieflastACseitigignorieren As Boolean
        Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
        Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
        Private ReadOnly m_VerschiebungsFaktor As Double
        ''' <summary>
        ''' Upper limit on combinations stored by one search run; reaching it ends the whole search
        ''' at once.
        ''' </summary>
        Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
        ''' <summary>
        ''' Fraction by which the first type's inverter count may drop below its maximum; 0.2 lets a
        ''' maximum of 10 inverters go down to 8.
        ''' </summary>
        Private ReadOnly m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
        ''' <summary>
        ''' Polled before the search, for each candidate and for each inverter count, so a cancel
        ''' takes effect between steps.
        ''' </summary>
        Private ReadOnly m_AuslegungCancel As UebergabeParameter.AuslegungCancel
        ''' <summary>
        ''' Layouts covering all roofs, set by Berechne; the search filters its own list from this
        ''' one but passes this unfiltered list to the second-type lookup.
        ''' </summary>
        Private m_ListeVonVerschaltungenMitAllenDaechern As List(Of Verschaltung)
        Private m_SkV As SkalierungsVerwaltung
        ''' <summary>
        ''' Created empty here and never reassigned, so Ergebnis does not return Nothing even when
        ''' Berechne exits early.
        ''' </summary>
        Private m_Ergebnis As Kombination.DataList
        Private m_AllgemeineMethoden As AllgemeineMethoden
        Private m_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante)
#End Region

        Sub New(ByVal p_ListeDachInfo As List(Of UebergabeParameter.DachInfo), p_PhasenSchieflastACseitigignorieren As Boolean, p_MaximaleSchwelleACSchieflast_kVA As Double, p_Verschaltungsliste As List(Of Verschaltung), p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double, p_VerschiebungsFaktor As Double, p_AnzahlKombinationenProFunktion As Integer, p_ProzentualeAbweichungEinzelnerVerschaltungen As Double, p_AuslegungCancel As UebergabeParameter.AuslegungCancel, ByVal p_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante))
            m_ListeDachInfo = p_ListeDachInfo
            m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
            m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
            m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
            m_VerschiebungsFaktor = p_VerschiebungsFaktor
            m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
            m_ProzentualeAbweichungEinzelnerVerschaltungen = p_ProzentualeAbweichungEinzelnerVerschaltungen
            m_AuslegungCancel = p_AuslegungCancel
            ' The layouts are handed to SkalierungsVerwaltung, which Berechne later queries with
            ' the roof key.
            m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)
            m_Ergebnis = New Kombination.DataList
            m_AllgemeineMethoden = New AllgemeineMethoden()
            m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
        End Sub

        ''' <summary>
        ''' Must run before Ergebnis holds any combinations; it works on the roof list given to the
        ''' constructor.
        ''' </summary>
        Public Sub Berechne() Implements IHochskallieren.Berechne
            'Schlüssel aus allen Dach-IDs bilden, z.B. "0;4;6"
            Dim Key As String = String.Empty
            ' Each roof ID but the last is followed by a semicolon, so the key follows the order
            ' of m_ListeDachInfo.
            For I As Integer = 0 To m_ListeDachInfo.Count - 1
                If Not I = m_ListeDachInfo.Count - 1 Then
                    Key = Key & m_ListeDachInfo(I).DachID & ";"
                Else
                    Key = Key & m_ListeDachInfo(I).DachID
                End If
            Next
            m_ListeVonVerschaltungenMitAllenDaechern = m_SkV.getVerschaltungsliste(Key)
            ' Without layouts for this roof set there is nothing to search, and m_Ergebnis stays
            ' empty.
            If m_ListeVonVerschaltungenMitAllenDaechern Is Nothing Then Exit Sub
            If m_ListeVonVerschaltungenMitAllenDaechern.Count = 0 Then Exit Sub

            Dim start As DateTime = DateTime.Now
            VerschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen()
            Dim ende As DateTime = DateTime.Now
            Dim duration As TimeSpan = ende - start

            Dim AnzahlKombinationen As Integer = 0
            If m_Ergebnis Is Nothing Then Exit Sub
            If m_Ergebnis.getKombinationen IsNot Nothing Then
                AnzahlKombinationen = m_Ergebnis.getKombinationen.Count
            End If
        End Sub


#Region " Verschalten "
        Private Sub VerschalteAlleTeilgeneratorenSymetrischAufZweiWRTypen()
            ' With a deviation of 0.2 the factor is 0.8, which sets the lowest first-type inverter
            ' count tried below.
            Dim faktor As Double = (1.0 - m_ProzentualeAbweichungEinzelnerVerschaltungen)
            If m_AuslegungCancel.Cancel Then Exit Sub
            Dim AnzahlGefundeneKombinationen As Integer = 0
            Dim MinimaleAnzahlWR As Integer = -1
            Dim ListeVonVerschaltungen As List(Of Verschaltung) = m_ListeVonVerschaltungenMitAllenDaechern
            Dim DachIndex As Integer = 0

            'Nur Verschaltungen behalten, die auf jedem Dach mindestens einen WR belegen können
            For I As Integer = 0 To m_ListeDachInfo.Count - 1
                DachIndex = I
                If ListeVonVerschaltungen Is Nothing Then Continue For
                ' ToList runs the filter within each pass, so the lambda reads DachIndex for the
                ' current roof; each pass narrows the list left by the previous one.
                ListeVonVerschaltungen = ListeVonVerschaltungen.Where(Function(bal As Verschaltung)
                                                                          ' Drops layouts with no modules on this roof or with
                                                                          ' more modules per inverter than the roof holds; 20
                                                                          ' modules at 12 per inverter give Floor(1.67) = 1
                                                                          ' and pass.
                                                                          If bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(DachIndex).DachID) <= 0 OrElse CInt(Math.Floor(m_ListeDachInfo(DachIndex).AnzahlModule / bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(DachIndex).DachID))) <= 0 Then
                                                                              Return False
                                                                          End If
                                                                          Return True
                                                                      End Function).ToList()
            Next
            If ListeVonVerschaltungen Is Nothing Then Exit Sub
            If ListeVonVerschaltungen.Count = 0 Then Exit Sub

            For Each element As Verschaltung In ListeVonVerschaltungen
                If m_AuslegungCancel.Cancel Then Exit Sub
                MinimaleAnzahlWR = -1
                Dim AlleDaecherBelegbar As Boolean = True

                'kleinste Anzahl an WR ermitteln, die auf allen Dächern möglich ist
                For DachNr As Integer = 0 To m_ListeDachInfo.Count - 1
                    ' The loop keeps the smallest whole-inverter count over all roofs, so the
                    ' first type fits everywhere; roofs allowing 5, 3 and 4 inverters give 3.
                    Dim ModuleProWR As Integer = element.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(DachNr).DachID)
                    If ModuleProWR = 0 Then
                        AlleDaecherBelegbar = False
                        Exit For
                    End If
                    Dim AnzahlWR As Integer = CInt(Math.Floor(m_ListeDachInfo(DachNr).AnzahlModule / ModuleProWR))
                    If AnzahlWR = 0 Then
                        AlleDaecherBelegbar = False
                        Exit For
                    End If
                    If MinimaleAnzahlWR < 0 Then
                        MinimaleAnzahlWR = AnzahlWR
                    End If
                    If MinimaleAnzahlWR > AnzahlWR Then
                        MinimaleAnzahlWR = AnzahlWR
                    End If
                Next

                If MinimaleAnzahlWR <= 0 Then Continue For
                If Not AlleDaecherBelegbar Then Continue For

                ' CInt rounds to nearest: a minimum of 3 with factor 0.8 gives 2.4 and a lower
                ' bound of 2; a bound of 0 is raised to 1 so at least one first-type inverter is
                ' tried.
                Dim UntergrenzeWR As Integer = CInt(MinimaleAnzahlWR * faktor)
                If UntergrenzeWR = 0 Then
                    UntergrenzeWR = 1
                End If

                ' Counts run from the largest downward, so the first count that yields a valid
                ' pair is the one kept for this candidate.
                For AnzahlWRErsterTyp As Integer = MinimaleAnzahlWR To UntergrenzeWR Step -1
                    If m_AuslegungCancel.Cancel Then Exit Sub
                    Dim Gueltig As Boolean = True
                    Dim ListeRestModule As New List(Of Integer)

                    'Restanzahlen je Dach für den zweiten WR-Typ ermitteln
                    For DachNr As Integer = 0 To m_ListeDachInfo.Count - 1
                        ' Every roof needs modules left over for the second type; a roof used up
                        ' exactly rejects this count.
                        Dim VerbrauchteModule As Integer = element.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(DachNr).DachID) * AnzahlWRErsterTyp
                        Dim RestModule As Integer = m_ListeDachInfo(DachNr).AnzahlModule - VerbrauchteModule
                        If RestModule > 0 Then
                            ListeRestModule.Add(RestModule)
                        Else
                            Gueltig = False
                            ListeRestModule = New List(Of Integer)
                            Exit For
                        End If
                    Next
                    If Not Gueltig Then Continue For

                    ' The lookup searches the full layout list and receives the remaining counts
                    ' in roof order, the first type's count, its power ratio, the allowed ratio
                    ' difference, the shift factor and the first inverter's type and maker;
                    ' Nothing means no second layout fits this count.
                    Dim KleinsteVerantwortlicheVerschaltung As Verschaltung = m_AllgemeineMethoden.findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(m_ListeVonVerschaltungenMitAllenDaechern, m_ListeDachInfo, ListeRestModule, AnzahlWRErsterTyp, element.getLeistungsverhaeltnis_prozent(True, False, m_VerschiebungsFaktor), m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, element.Wechselrichter.Typ, element.Wechselrichter.Hersteller)
                    If KleinsteVerantwortlicheVerschaltung Is Nothing Then Continue For

                    'der zweite WR-Typ muss auf allen Dächern dieselbe Anzahl an WR ergeben
                    Dim AnzahlWRZweiterTyp As Integer = -1
                    ' RestIndex lines up with m_ListeDachInfo because the rests were added in roof
                    ' order and a short list was already rejected.
                    For RestIndex As Integer = 0 To ListeRestModule.Count - 1
                        Dim ModuleProWRZweiterTyp As Integer = KleinsteVerantwortlicheVerschaltung.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(RestIndex).DachID)
                        If AnzahlWRZweiterTyp < 0 Then
                            ' Integer division with / gives a Double and CInt rounds it to
                            ' nearest; rests of 12 and 18 at 6 and 9 modules per inverter both
                            ' give 2 and are kept, while differing counts reject this first-type
                            ' count.
                            AnzahlWRZweiterTyp = CInt(ListeRestModule(RestIndex) / ModuleProWRZweiterTyp)
                        End If
                        If AnzahlWRZweiterTyp <> CInt(ListeRestModule(RestIndex) / ModuleProWRZweiterTyp) Then
                            Gueltig = False
                            Exit For
                        End If
                    Next
                    If Not Gueltig Then Continue For

                    'höchstens ein WR der Auslegungsvariante KostalBA
                    Dim AnzahlKostalBA As Integer = 0
                    ' Both types add their full inverter count, so a pair is rejected once this
                    ' variant appears on more than one inverter in total.
                    If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, element.Wechselrichter.Artikelnummer) = [Enum].AuslegungsVariante.KostalBA Then
                        AnzahlKostalBA += AnzahlWRErsterTyp
                    End If
                    If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, KleinsteVerantwortlicheVerschaltung.Wechselrichter.Artikelnummer) = [Enum].AuslegungsVariante.KostalBA Then
                        AnzahlKostalBA += AnzahlWRZweiterTyp
                    End If
                    If AnzahlKostalBA > 1 Then Continue For

                    ' The combination receives the objects returned by copy() rather than the
                    ' candidates held in the search lists.
                    Dim ErsteVerschaltungsKopie As Verschaltung = DirectCast(element.copy(), Verschaltung)
                    Dim VerschaltungsKopie As Verschaltung = DirectCast(KleinsteVerantwortlicheVerschaltung.copy(), Verschaltung)
                    Dim neueKombination As New Kombination.Data()
                    neueKombination.addVerschaltung(ErsteVerschaltungsKopie, AnzahlWRErsterTyp)
                    neueKombination.addVerschaltung(VerschaltungsKopie, AnzahlWRZweiterTyp)
                    'Füge letztlich die Kombination hinzu
                    m_Ergebnis.addKombination(neueKombination, neueKombination.getAnzahlPVModule(False), m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, False, m_AuslegungCancel)

                    ' The check follows the add, so a limit of 0 or less still lets the first pair
                    ' through before the search ends.
                    AnzahlGefundeneKombinationen += 1
                    If AnzahlGefundeneKombinationen >= m_AnzahlKombinationenProFunktion Then Exit Sub
                    ' Only the first valid count per candidate is kept; the search moves on to the
                    ' next first-type layout.
                    Exit For
                Next
            Next
            If m_AuslegungCancel.Cancel Then Exit Sub
        End Sub
#End Region

        ''' <summary>
        ''' Returns the list filled by Berechne; before Berechne runs, or when it found no layouts,
        ''' this is the empty list from the constructor.
        ''' </summary>
        Public Function Ergebnis() As Kombination.DataList Implements IHochskallieren.Ergebnis
            Return m_Ergebnis
        End Function

    End Class
End Namespace
