' Builds inverter wiring combinations that cover every roof in the given roof list at once.
' Berechne joins the roof IDs into a key, fetches the matching wirings from a
' SkalierungsVerwaltung and passes them to VerschalteAlleTeilgeneratorenAufEinenWRTyp. That method
' makes two filtered passes over the wirings and adds each accepted wiring, with its multiplicity,
' to m_Ergebnis. Both passes share one counter, which stops the work once
' m_AnzahlKombinationenProFunktion combinations are found. Ergebnis returns that list, so it only
' has content after Berechne has run.
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace MehrereDaecher
    Public Class VerschalteAlleTeilgeneratorenAufEinenWRTypThread
        Implements IHochskallieren

        Private ReadOnly m_ListeDachInfo As List(Of DachInfo)
        Private ReadOnly m_PhasenSchieflastACseitigignorieren As Boolean
        Private ReadOnly m_MaximaleSchwelleAcSchieflast_KVa As Double
        Private ReadOnly m_BeachteMaxAnzahlBeiHochskallieren As Boolean
        Private ReadOnly m_AnzahlKombinationenProFunktion As Integer
        Private ReadOnly m_AuslegungCancel As AuslegungCancel

        ''' <summary>
        ''' Filled by both passes and returned unchanged by Ergebnis.
        ''' </summary>
        Private m_Ergebnis As Kombination.DataList
        Private m_SkV As SkalierungsVerwaltung
        Private m_ListeVonVerschaltungenMitAllenDaechern As List(Of Verschaltung)
        ''' <summary>
        ''' Shared by both passes, so the first pass uses up part of the limit that the second pass
        ''' may reach.
        ''' </summary>
        Private m_AnzGefundenenerKombinationen As Integer
        ''' <summary>
        ''' Looked up by the inverter's Artikelnummer to pick the design variant in the second pass.
        ''' </summary>
        Private m_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante)
        Private m_AllgemeineMethoden As AllgemeineMethoden

        Public Sub New(p_ListeDachInfo As List(Of DachInfo),
                       p_PhasenSchieflastACseitigignorieren As Boolean,
                       p_MaximaleSchwelleACSchieflast_kVA As Double,
                       p_Verschaltungsliste As List(Of Verschaltung),
                       p_BeachteMaxAnzahlBeiHochskallieren As Boolean,
                       p_AnzahlKombinationenProFunktion As Integer,
                       p_AuslegungCancel As AuslegungCancel,
                       p_AuslegungsVariantenDic As Dictionary(Of String, [Enum].AuslegungsVariante))

            Me.m_ListeDachInfo = p_ListeDachInfo
            Me.m_PhasenSchieflastACseitigignorieren = p_PhasenSchieflastACseitigignorieren
            Me.m_MaximaleSchwelleAcSchieflast_KVa = p_MaximaleSchwelleACSchieflast_kVA
            Me.m_BeachteMaxAnzahlBeiHochskallieren = p_BeachteMaxAnzahlBeiHochskallieren
            Me.m_AnzahlKombinationenProFunktion = p_AnzahlKombinationenProFunktion
            Me.m_AuslegungCancel = p_AuslegungCancel

            Me.m_Ergebnis = New Kombination.DataList()
            ' The full wiring list is handed over here; Berechne later asks it only for the
            ' wirings filed under this roof combination.
            Me.m_SkV = New SkalierungsVerwaltung(p_Verschaltungsliste)
            Me.m_AuslegungsVariantenDic = p_AuslegungsVariantenDic
            Me.m_AllgemeineMethoden = New AllgemeineMethoden()
        End Sub

        Public Sub Berechne() Implements IHochskallieren.Berechne
            Dim t1 As DateTime
            Dim t2 As DateTime
            Dim dachkombination As String

            dachkombination = String.Empty

            ' Joins the roof IDs with ";" and no trailing separator, e.g. roofs 3 and 7 give the
            ' key "3;7", so the key depends on the list order.
            For dachid As Integer = 0 To Me.m_ListeDachInfo.Count - 1
                If Me.m_ListeDachInfo.Count - 1 = dachid Then
                    dachkombination = dachkombination & Me.m_ListeDachInfo(dachid).DachID
                Else
                    dachkombination = dachkombination & Me.m_ListeDachInfo(dachid).DachID & ";"
                End If
            Next

            Me.m_ListeVonVerschaltungenMitAllenDaechern = Me.m_SkV.getVerschaltungsliste(dachkombination)

            ' Both a missing list and an empty list skip the calculation, so m_Ergebnis stays
            ' empty.
            If Me.m_ListeVonVerschaltungenMitAllenDaechern IsNot Nothing Then
                If Me.m_ListeVonVerschaltungenMitAllenDaechern.Count <> 0 Then
                    t1 = DateTime.Now

                    VerschalteAlleTeilgeneratorenAufEinenWRTyp()

                    t2 = DateTime.Now

                    Dim dauer As TimeSpan = t2 - t1
                    Dim anzahlKombinationen As Integer = 0

                    If Me.m_Ergebnis IsNot Nothing Then
                        If Me.m_Ergebnis.getKombinationen() IsNot Nothing Then
                            anzahlKombinationen = Me.m_Ergebnis.getKombinationen().Count
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub VerschalteAlleTeilgeneratorenAufEinenWRTyp()
            Dim Verschaltungsliste As List(Of Verschaltung)
            Dim VerschalteTeilgeneratoren As Kombination.Data
            Dim VerschaltungMitWR As Verschaltung

            Verschaltungsliste = Me.m_ListeVonVerschaltungenMitAllenDaechern

            ' First pass keeps only wirings whose module count on each roof equals that roof's
            ' module count exactly; each filter narrows the result of the previous roof.
            For LFDDachNr As Integer = 0 To Me.m_ListeDachInfo.Count - 1
                Verschaltungsliste =
                    Verschaltungsliste.Where(
                        Function(bal As Verschaltung) bal.getAnzahlModuleAufInternerVerschaltungen(
                        Me.m_ListeDachInfo(LFDDachNr).DachID) =
                        Me.m_ListeDachInfo(LFDDachNr).AnzahlModule).ToList()
            Next

            For Each Verschaltung As Verschaltung In Verschaltungsliste
                ' Counted before the cancel check and the add, so in this pass the counter tracks
                ' the wirings visited.
                Me.m_AnzGefundenenerKombinationen += 1

                If Me.m_AuslegungCancel.Cancel() Then
                    Exit Sub
                End If

                ' The combination is built from copy() rather than from the list entry itself,
                ' with multiplicity 1 because one wiring already fills every roof.
                VerschaltungMitWR = Verschaltung.copy()
                VerschalteTeilgeneratoren = New Kombination.Data()
                VerschalteTeilgeneratoren.addVerschaltung(VerschaltungMitWR, 1)

                Me.m_Ergebnis.addKombination(VerschalteTeilgeneratoren,
                                             Verschaltung.ArrAnschlussklemmen.getAnzahlModule(False),
                                             m_PhasenSchieflastACseitigignorieren,
                                             m_MaximaleSchwelleAcSchieflast_KVa,
                                             False,
                                             Me.m_AuslegungCancel)

                ' With a limit of 1 or less, the loop stops after the first added combination.
                If Me.m_AnzGefundenenerKombinationen >= Me.m_AnzahlKombinationenProFunktion Then
                    Exit Sub
                End If
            Next

            ' Exact matches are enough when more than five were found and the caller asked to
            ' respect the maximum count; otherwise scaling up follows.
            If Me.m_AnzGefundenenerKombinationen > 5 Then
                If Me.m_BeachteMaxAnzahlBeiHochskallieren Then
                    Exit Sub
                End If
            End If

            ' Hochskallieren bis maximale Anzahl schalten.
            Verschaltungsliste = Me.m_ListeVonVerschaltungenMitAllenDaechern

            ' Second pass starts again from the full list and keeps wirings that use at least one
            ' module on each roof and whose count divides that roof's module count evenly; the > 0
            ' check also guards the Mod against zero.
            For LFDDachNr As Integer = 0 To Me.m_ListeDachInfo.Count - 1
                Verschaltungsliste =
                    Verschaltungsliste.Where(
                        Function(bal As Verschaltung) (bal.getAnzahlModuleAufInternerVerschaltungen(
                        Me.m_ListeDachInfo(LFDDachNr).DachID) >
                        0 AndAlso
                        Me.m_ListeDachInfo(LFDDachNr).AnzahlModule Mod bal.getAnzahlModuleAufInternerVerschaltungen(
                        Me.m_ListeDachInfo(LFDDachNr).DachID) = 0)).ToList()
            Next

            For Each Verschaltung As Verschaltung In Verschaltungsliste
                If Me.m_AuslegungCancel.Cancel() Then
                    Exit Sub
                End If

                Dim AnzahlPasstAufAlleDaecher As Boolean = True
                ' -1 marks "not yet set"; with an empty roof list it stays -1 and the wiring is
                ' rejected below.
                Dim Anzahl_ATG As Integer = -1

                For LFDDachNr As Integer = 0 To Me.m_ListeDachInfo.Count - 1
                    ' Ermittlung der Anzahl der Teilgeneratoren.
                    If Anzahl_ATG < 0 Then
                        ' The first roof fixes the multiplicity, e.g. 20 modules on the roof with
                        ' 10 in the wiring gives 2; the filter above makes the division exact.
                        Anzahl_ATG = CInt(Me.m_ListeDachInfo(LFDDachNr).AnzahlModule /
                            Verschaltung.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(LFDDachNr).DachID))
                    End If

                    ' Every other roof must need the same multiplicity, e.g. a 30-module roof with
                    ' 15 in the wiring also gives 2 and passes, but with 10 in the wiring it gives
                    ' 3 and the wiring is rejected.
                    If Anzahl_ATG <> CInt(Me.m_ListeDachInfo(LFDDachNr).AnzahlModule /
                        Verschaltung.getAnzahlModuleAufInternerVerschaltungen(Me.m_ListeDachInfo(LFDDachNr).DachID)) Then
                        AnzahlPasstAufAlleDaecher = False
                        Exit For
                    End If
                Next

                ' ATG muss größer Null sein und ideal in der Modulanzahl aufgehen.
                If AnzahlPasstAufAlleDaecher Then
                    ' Zero only occurs when a roof has 0 modules, because 0 Mod n is 0.
                    If Anzahl_ATG > 0 Then
                        ' For the enum value compared here, only a single copy of the wiring is
                        ' allowed; every other variant may be multiplied.
                        If Me.m_AllgemeineMethoden.getAuselgungsVariante(Me.m_AuslegungsVariantenDic, Verschaltung.Wechselrichter.Artikelnummer) <> [Enum].AuslegungsVariante.KostalBA OrElse Anzahl_ATG <= 1 Then
                            VerschaltungMitWR = Verschaltung.copy()
                            VerschalteTeilgeneratoren = New Kombination.Data()
                            ' The wiring is added once with Anzahl_ATG as its count, rather than
                            ' as several separate entries.
                            VerschalteTeilgeneratoren.addVerschaltung(VerschaltungMitWR, Anzahl_ATG)

                            Me.m_Ergebnis.addKombination(
                                VerschalteTeilgeneratoren,
                                Verschaltung.ArrAnschlussklemmen.getAnzahlModule(False),
                                m_PhasenSchieflastACseitigignorieren,
                                m_MaximaleSchwelleAcSchieflast_KVa,
                                False,
                                Me.m_AuslegungCancel)

                            ' In this pass the counter only rises for wirings that were actually
                            ' added.
                            Me.m_AnzGefundenenerKombinationen += 1

                            If Me.m_AnzGefundenenerKombinationen >= Me.m_AnzahlKombinationenProFunktion Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

        Public Function Ergebnis() As Kombination.DataList Implements IHochskallieren.Ergebnis
            Return Me.m_Ergebnis
        End Function
    End Class
End Namespace
