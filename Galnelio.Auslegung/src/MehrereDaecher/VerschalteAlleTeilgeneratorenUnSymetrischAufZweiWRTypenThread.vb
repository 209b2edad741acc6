' Searches for pairs of interconnections that together take up the modules of several roofs. For
' each key of the scaling manager, a first interconnection is repeated as often as every roof it
' uses allows. The roofs that still have modules then form the key under which a matching second
' interconnection is looked up. Berechne runs this search and Ergebnis returns the collected list,
' so Berechne has to run first; until then the list created in the constructor is empty. The
' shared cancel object is polled between steps, and the search also ends once the configured
' number of combinations has been found.
Option Infer Off
Imports Galnelio.Auslegung.MehrereDaecher.VerschiedeneWRTeilgeneratorenverschaltenThread
Imports Galnelio.Berechnung.Teilgenerator
Imports Galnelio.WirkungsgradWechselrichter
Imports Galnelio.Typ
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Auslegung.Kombination
Imports Galnelio.Berechnung
Imports Galnelio.Interface
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Namespace MehrereDaecher


   ''' <summary>
   ''' Implements IHochskallieren. All settings are fixed in the constructor; only m_Ergebnis grows
   ''' during Berechne.
   ''' </summary>
   Public Class VerschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypenThread
      Implements IHochskallieren


#Region "Felder"
      ''' <summary>
      ''' Roofs in the order used for every per-roof loop; the rest-module list built later is
      ''' indexed in the same order.
      ''' </summary>
      Private ReadOnly m_ListeDachInfo As List(Of DachInfo)
      Private ReadOnly m_PhasenSchieflastACseitigignorieren As Boolean

      ''' <summary>
      ''' Passed on unchanged to addKombination together with the flag above, which judges the AC
      ''' phase imbalance of each stored combination.
      ''' </summary>
      Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double


      ''' <summary>
      ''' Handed to the second-interconnection search as the allowed gap between the power ratios of
      ''' the two interconnections.
      ''' </summary>
      Private ReadOnly m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent As Double
      ''' <summary>
      ''' Used both for the first interconnection's power ratio and inside the
      ''' second-interconnection search.
      ''' </summary>
      Private ReadOnly m_VerschiebungsFaktor As Double
      ''' <summary>
      ''' Upper limit on stored combinations; reaching it ends the whole search.
      ''' </summary>
      Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
      ''' <summary>
      ''' Subtracted from 1 to get the share of the highest repeat count that is still tried, so 0.2
      ''' allows down to 80 %.
      ''' </summary>
      Private ReadOnly m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
      Private ReadOnly m_AuslegungCancel As AuslegungCancel
      ''' <summary>
      ''' Groups the given interconnections by string key; both getKeys and the roof-ID lookups read
      ''' from it.
      ''' </summary>
      Private m_SkV As SkalierungsVerwaltung
      Private m_Ergebnis As Kombination.DataList
      Private m_AllgemeineMethoden As AllgemeineMethoden
      Private m_AuslegungsVariantenDic As Dictionary(Of String, Auslegung.Enum.AuslegungsVariante)


#End Region

#Region "Konstruktor"
      Public Sub New(p_ListeDachInfo As List(Of DachInfo), p_PhasenSchieflastACseitigignorieren As Boolean,
                     p_MaximaleSchwelleACSchieflast_kVA As Double, p_Verschaltungsliste As List(Of Verschaltung),
                     p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double,
                     p_VerschiebungsFaktor As Double, p_AnzahlKombinationenProFunktion As Integer, p_ProzentualeAbweichungEinzelnerVerschaltungen As Double,
                     p_AuslegungCancel As AuslegungCancel,
                     p_AuslegungsVariantenDic As Dictionary(Of String, Auslegung.Enum.AuslegungsVariante))

         m_ListeDachInfo = p_ListeDachInfo
         m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
         m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA


         m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent = p_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent
         m_VerschiebungsFaktor = p_VerschiebungsFaktor
         m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
         m_ProzentualeAbweichungEinzelnerVerschaltungen = p_ProzentualeAbweichungEinzelnerVerschaltungen
         m_AuslegungCancel = p_AuslegungCancel
         ' Created from the interconnection list here, so the caller's list is only read through
         ' this manager.
         m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)
         m_Ergebnis = New Kombination.DataList()
         m_AllgemeineMethoden = New AllgemeineMethoden()
         m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
      End Sub


      ''' <summary>
      ''' m_Ergebnis is not reset here, so a second call works on the same list as the first.
      ''' </summary>
      Public Sub Berechne() Implements IHochskallieren.Berechne
         Dim start As DateTime = DateTime.Now
         VerschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen()
         Dim ende As DateTime = DateTime.Now
         Dim dauer As TimeSpan = ende - start
         Dim anzahl As Integer = 0
         If m_Ergebnis IsNot Nothing AndAlso m_Ergebnis.getKombinationen IsNot Nothing Then
            anzahl = m_Ergebnis.getKombinationen.Count
         End If
      End Sub

      Private Sub VerschalteAlleTeilgeneratorenUnSymetrischAufZweiWRTypen()


         ' With no manager there is nothing to combine, and m_Ergebnis stays empty.
         If (m_SkV Is Nothing) Then
            Return
         End If

         If m_AuslegungCancel.Cancel() Then
            Return
         End If

         Dim anzahlGefundeneKombinationen As Integer = 0
         Dim index_schonVorhandenerMaxPatternAnzahl As Integer = -1
         ' For example, a value of 0.25 gives 0.75, which sets the lowest repeat count tried
         ' further down.
         Dim restLeistungsVerhaeltnisProduktionsverhaeltnis As Double = (1 - m_ProzentualeAbweichungEinzelnerVerschaltungen)

         For Each wechselrichterTyp As String In m_SkV.getKeys
            Dim passendeVerschaltungen As List(Of Verschaltung) = m_SkV.getVerschaltungsliste(wechselrichterTyp)

            For teilgeneratornr As Integer = 0 To m_ListeDachInfo.Count - 1
               If (passendeVerschaltungen Is Nothing) = False Then
                  ' The filter is applied once per roof on the already filtered list. An
                  ' interconnection survives if it uses no modules of that roof, or if the roof
                  ' has modules and holds at least one full set of what it needs there. A roof
                  ' with 0 modules therefore removes every interconnection that uses it.
                  passendeVerschaltungen = (From bal In passendeVerschaltungen Where (m_ListeDachInfo(teilgeneratornr).AnzahlModule > 0 _
                                                              AndAlso bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(teilgeneratornr).DachID) > 0 _
                                                              AndAlso CInt(Math.Floor(m_ListeDachInfo(teilgeneratornr).AnzahlModule / bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(teilgeneratornr).DachID))) > 0) _
                                                              OrElse bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(teilgeneratornr).DachID) = 0 _
                                                              ).ToList()
               End If

            Next

            If (passendeVerschaltungen Is Nothing) = False AndAlso passendeVerschaltungen.Count <> 0 Then
               For Each bal As Verschaltung In passendeVerschaltungen

                  If m_AuslegungCancel.Cancel() Then
                     Return
                  End If

                  ' Reset for each candidate so the minimum below covers only the roofs this
                  ' interconnection uses.
                  index_schonVorhandenerMaxPatternAnzahl = -1
                  Dim WechselrichterZuBenutzen As Boolean = True

                  For teilGeneratorID As Integer = 0 To m_ListeDachInfo.Count - 1
                     Dim anzahlModuleAufVerschaltung As Integer = bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(teilGeneratorID).DachID)
                     If anzahlModuleAufVerschaltung > 0 Then
                        ' Ends up as the smallest quotient over the used roofs, which is the most
                        ' copies that fit on all of them. Roof A with 20 modules and 6 per copy
                        ' gives 3; roof B with 10 and 4 per copy gives 2; the result is 2.
                        Dim patternAnzahl As Integer = CInt(Math.Floor(m_ListeDachInfo(teilGeneratorID).AnzahlModule / anzahlModuleAufVerschaltung))
                        If patternAnzahl = 0 Then
                           WechselrichterZuBenutzen = False
                           Exit For
                        End If
                        If index_schonVorhandenerMaxPatternAnzahl < 0 Then
                           index_schonVorhandenerMaxPatternAnzahl = patternAnzahl
                        End If
                        If index_schonVorhandenerMaxPatternAnzahl > patternAnzahl Then
                           index_schonVorhandenerMaxPatternAnzahl = patternAnzahl
                        End If
                     End If
                  Next

                  If index_schonVorhandenerMaxPatternAnzahl > 0 AndAlso WechselrichterZuBenutzen Then
                     ' For a maximum of 8 and a factor of 0.75, CInt(6.0) = 6, so the counts 8, 7
                     ' and 6 are tried. A result of 0 is raised to 1 so at least one count is
                     ' tried.
                     Dim minimalePatternAnzahl As Integer = CInt(index_schonVorhandenerMaxPatternAnzahl * restLeistungsVerhaeltnisProduktionsverhaeltnis)
                     If minimalePatternAnzahl = 0 Then
                        minimalePatternAnzahl = 1
                     End If

                     ' Counts are tried from highest to lowest, so the first combination accepted
                     ' for an interconnection is the one that uses it most often.
                     For aktuellerMaxPatternAnzahl As Integer = index_schonVorhandenerMaxPatternAnzahl To minimalePatternAnzahl Step -1
                        Dim kombinationMoeglich As Boolean = True
                        Dim restModulenAnzahlsliste As New List(Of Integer)()

                        If m_AuslegungCancel.Cancel() Then
                           Return
                        End If

                        For teilGeneratorNummer As Integer = 0 To m_ListeDachInfo.Count - 1
                           Dim anzahlModuleErsteVerschaltung As Integer = bal.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(teilGeneratorNummer).DachID)
                           ' Modules of this roof left for the second interconnection.
                           Dim restModuleAnzahlProTeilgeneratornummer As Integer = m_ListeDachInfo(teilGeneratorNummer).AnzahlModule - anzahlModuleErsteVerschaltung * aktuellerMaxPatternAnzahl
                           ' Once a roof goes negative, the partial list is discarded so nothing
                           ' of it is used.
                           If restModuleAnzahlProTeilgeneratornummer < 0 Then
                              kombinationMoeglich = False
                              restModulenAnzahlsliste = New List(Of Integer)()
                              Exit For
                           End If
                           restModulenAnzahlsliste.Add(m_ListeDachInfo(teilGeneratorNummer).AnzahlModule - anzahlModuleErsteVerschaltung * aktuellerMaxPatternAnzahl) ' die restliche eingabe sind module, die ich verschalten muss
                        Next

                        If kombinationMoeglich Then
                           Dim wechselrichterStachel As String

                           wechselrichterStachel = String.Empty

                           ' Joins the IDs of roofs that still have modules with ";"; the trailing
                           ' separator is removed below. For roofs 3 and 5 this gives "3;5".
                           For restanzahlanTeilgeneratoren As Integer = 0 To restModulenAnzahlsliste.Count - 1
                              If restModulenAnzahlsliste(restanzahlanTeilgeneratoren) > 0 Then
                                 wechselrichterStachel = wechselrichterStachel & CStr(m_ListeDachInfo(restanzahlanTeilgeneratoren).DachID) & ";"
                              End If
                           Next

                           ' An empty key means the first interconnection covers every module
                           ' alone; no pair is formed then and nothing is recorded for that count.
                           If wechselrichterStachel <> String.Empty AndAlso wechselrichterStachel <> "" Then
                              wechselrichterStachel = wechselrichterStachel.Substring(0, wechselrichterStachel.Length - 1)

                              If m_SkV.getVerschaltungsliste(wechselrichterStachel) Is Nothing = False Then
                                 ' Searches only the group for exactly these leftover roofs. It
                                 ' receives the first interconnection's power ratio, inverter type
                                 ' and manufacturer so the choice can be matched against them.
                                 Dim zweiteVerschaltung As Verschaltung = m_AllgemeineMethoden.findePassendeVerschaltung_KompletteRestAnzahlenABgedeckt(m_SkV.getVerschaltungsliste(wechselrichterStachel), m_ListeDachInfo, restModulenAnzahlsliste, aktuellerMaxPatternAnzahl, bal.getLeistungsverhaeltnis_prozent(True, True, m_VerschiebungsFaktor), m_MaximaleDifferenzZwischenLeistungsverhaeltnissenProzent, m_VerschiebungsFaktor, bal.Wechselrichter.Typ, bal.Wechselrichter.Hersteller)
                                 If zweiteVerschaltung Is Nothing = False Then
                                    Dim anzahlZweiteVerschaltung As Integer = -1

                                    For teilgeneratorIndex As Integer = 0 To restModulenAnzahlsliste.Count - 1
                                       Dim anzahlModuleZweiteVerschaltung As Integer = zweiteVerschaltung.getAnzahlModuleAufInternerVerschaltungen(m_ListeDachInfo(teilgeneratorIndex).DachID)
                                       If anzahlModuleZweiteVerschaltung <> 0 Then
                                          If anzahlZweiteVerschaltung < 0 Then
                                             ' The repeat count comes from the first roof the
                                             ' second interconnection uses. CInt rounds the
                                             ' quotient rather than truncating it, so 12/6 and
                                             ' 18/9 both give 2 and agree.
                                             anzahlZweiteVerschaltung = CInt(restModulenAnzahlsliste(teilgeneratorIndex) / anzahlModuleZweiteVerschaltung)
                                          End If
                                          ' Every other used roof must give the same rounded
                                          ' count; otherwise this repeat count is dropped.
                                          If anzahlZweiteVerschaltung <> CInt(restModulenAnzahlsliste(teilgeneratorIndex) / anzahlModuleZweiteVerschaltung) Then
                                             kombinationMoeglich = False
                                             Exit For
                                          End If
                                       End If
                                    Next

                                    If kombinationMoeglich Then
                                       Dim anzahlKostalBA As Integer = 0
                                       ' Counts how many inverters in the pair fall under this
                                       ' design variant, weighting each side by its repeat count.
                                       If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, bal.Wechselrichter.Artikelnummer) = AuslegungsVariante.KostalBA Then
                                          anzahlKostalBA += aktuellerMaxPatternAnzahl
                                       End If
                                       If m_AllgemeineMethoden.getAuselgungsVariante(m_AuslegungsVariantenDic, zweiteVerschaltung.Wechselrichter.Artikelnummer) = AuslegungsVariante.KostalBA Then
                                          anzahlKostalBA += anzahlZweiteVerschaltung
                                       End If

                                       ' Pairs with more than one such inverter are not stored.
                                       If anzahlKostalBA <= 1 Then
                                          ' Copies go into the combination, while the originals
                                          ' stay in the candidate lists for later iterations.
                                          Dim ersteKopie As Verschaltung = DirectCast(bal.copy, Verschaltung)
                                          Dim zweiteKopie As Verschaltung = DirectCast(zweiteVerschaltung.copy, Verschaltung)
                                          Dim neueKombination As New Kombination.Data()
                                          neueKombination.addVerschaltung(ersteKopie, aktuellerMaxPatternAnzahl)
                                          neueKombination.addVerschaltung(zweiteKopie, anzahlZweiteVerschaltung)
                                          ' The module count of the pair is passed together with
                                          ' the AC imbalance settings and the cancel object.
                                          m_Ergebnis.addKombination(neueKombination, neueKombination.getAnzahlPVModule(False), m_PhasenSchieflastACseitigignorieren, m_MaximaleSchwelleAcSchieflast_KVa, False, m_AuslegungCancel)
                                          anzahlGefundeneKombinationen += 1
                                          ' Below the limit, only the repeat-count loop is left,
                                          ' so each first interconnection yields at most one pair.
                                          ' At the limit the whole method returns. With a limit of
                                          ' 3, the first two finds move on to the next candidate
                                          ' and the third ends the search; with a limit of 1 or
                                          ' less, the first find ends it.
                                          If anzahlGefundeneKombinationen < m_AnzahlKombinationenProFunktion Then
                                             Exit For
                                          End If
                                          Return
                                       End If
                                    End If
                                 End If
                              End If
                           End If
                        End If
                     Next
                  End If
               Next

               ' Checked after each key's candidates, so a cancel also stops the search before the
               ' next key is started.
               If m_AuslegungCancel.Cancel() Then
                  Return
               End If
            End If

         Next

      End Sub


#End Region

#Region "Methoden"

      ''' <summary>
      ''' Returns the list kept in the field itself, including all additions made by Berechne.
      ''' </summary>
      Public Function Ergebnis() As Kombination.DataList Implements IHochskallieren.Ergebnis
         Return m_Ergebnis
      End Function


#End Region
   End Class

End Namespace
