' Generates variants of a multi-roof module layout by lowering and raising each roof's module
' count in steps, within that roof's own negative and positive limits. The constructor stores the
' baseline and records it as the first variant. Berechne then runs the reducing and increasing
' passes in the requested order and copies the collected variants into the list that Ergebnis
' returns. Each variant is a separate copy of the roof list, deduplicated in a dictionary keyed by
' its module counts. A shared cancel object is polled inside the loops, so a long run can stop
' early with a partial result.
Imports Galnelio.Berechnung
Imports Galnelio.Interface
Imports Galnelio.Typ

Namespace MehrereDaecher

''' <summary>
''' Ergebnis stays empty until Berechne has run. A second Berechne call appends the stored variants
''' again, because m_Ergebnis is never cleared.
''' </summary>
Public Class BerechneModulVariation
#Region "Member"

    ''' <summary>
    ''' Final output: one roof list per distinct combination of module counts, filled only at the
    ''' end of GetModulVariationsPVGeneratoren.
    ''' </summary>
    Dim m_Ergebnis As List(Of List(Of UebergabeParameter.DachInfo))
    ''' <summary>
    ''' Baseline layout. It is only read: the passes mutate copies of it, and every lower and upper
    ''' bound is measured from its counts.
    ''' </summary>
    Dim m_StartGeneratoren As List(Of UebergabeParameter.DachInfo)
    Dim m_ZuerstNegativeVariation As Boolean

    ''' <summary>
    ''' Collects variants by Getkey, so a combination reached along different paths is stored once.
    ''' </summary>
    Dim m_ErgebnisTemp As Dictionary(Of String, List(Of UebergabeParameter.DachInfo))

    ''' <summary>
    ''' Polled inside the loops. When Cancel is set, the passes return and whatever is in
    ''' m_ErgebnisTemp so far still ends up in the result.
    ''' </summary>
    Dim m_AuslegungCancel As UebergabeParameter.AuslegungCancel

#End Region 'Member

#Region "Constructor"

    ''' <param name="p_ZuerstNegativeVariation">Gibt an ob zurst die mit der negatien oder der positiven Variation ausgeführt werden soll.</param>
    Public Sub New(ByVal p_StartGeneratoren As List(Of UebergabeParameter.DachInfo), ByVal p_ZuerstNegativeVariation As Boolean, ByVal p_AuslegungCancel As UebergabeParameter.AuslegungCancel)
        m_StartGeneratoren = p_StartGeneratoren
        m_ZuerstNegativeVariation = p_ZuerstNegativeVariation
        m_Ergebnis = New List(Of List(Of UebergabeParameter.DachInfo))
        m_ErgebnisTemp = New Dictionary(Of String, List(Of UebergabeParameter.DachInfo))
        m_AuslegungCancel = p_AuslegungCancel
        ' Seeding with the baseline guarantees it is part of the result, and its key keeps the
        ' passes from adding it again.
        FuegeHinzu(m_StartGeneratoren)
    End Sub

#End Region 'Constructor

#Region "Public Methods"

    Public Sub Berechne()

        GetModulVariationsPVGeneratoren()

    End Sub

    ''' <summary>
    ''' Returns the internal list itself, so changes by the caller affect this instance.
    ''' </summary>
    Public Function Ergebnis() As List(Of List(Of UebergabeParameter.DachInfo))
        Return m_Ergebnis
    End Function

#End Region 'Public Methods

#Region "Private Methods"

    ''' <summary>
    ''' Only module counts, in list order, make up the key, for example counts 12 and 8 give
    ''' "12@8@". Variants that differ in other fields are treated as equal.
    ''' </summary>
    Private Function Getkey(ByVal p_Dachinfos As List(Of UebergabeParameter.DachInfo)) As String
        Dim key As String = String.Empty
        For Each pv As UebergabeParameter.DachInfo In p_Dachinfos
            key &= pv.AnzahlModule & "@"
        Next
        Return key
    End Function

    Private Sub FuegeHinzu(ByVal p_Hinzugeugen As List(Of UebergabeParameter.DachInfo))
        Dim key As String = Getkey(p_Hinzugeugen)
        If Not m_ErgebnisTemp.ContainsKey(key) Then
            ' A copy is stored because callers keep mutating the list they pass in. Storing the
            ' reference would make earlier entries change along with it.
            m_ErgebnisTemp.Add(key, GetNeuePVGeneratorInfo(p_Hinzugeugen))
        End If
    End Sub

    Private Sub GetModulVariationsPVGeneratoren()

        Dim KombinatonMoeglichkeiten As Integer = 1
        Dim Variationen = GetModulAnzahlListeMitModulVarianz(m_StartGeneratoren)

        For index As Integer = 0 To Variationen.Item1.Count - 1
            ' Counts module units, not steps. A roof with 2 down and 1 up allows 4 values and one
            ' with 0 down and 2 up allows 3, giving a cap of 12 for the dictionary size.
            KombinatonMoeglichkeiten *= Variationen.Item1(index) + Variationen.Item2(index) + 1
        Next
        ' Order matters: the second pass's extension phase starts from all variants found so far,
        ' so it combines its changes with those of the first pass.
        If m_ZuerstNegativeVariation Then
            VareireNegativ(Variationen.Item1, KombinatonMoeglichkeiten)
            VareirePositiv(Variationen.Item2, KombinatonMoeglichkeiten)
        Else
            VareirePositiv(Variationen.Item2, KombinatonMoeglichkeiten)
            VareireNegativ(Variationen.Item1, KombinatonMoeglichkeiten)
        End If

        ' The partial set is copied even when a pass was cancelled.
        For Each key As KeyValuePair(Of String, List(Of UebergabeParameter.DachInfo)) In m_ErgebnisTemp
            m_Ergebnis.Add(key.Value)
        Next

    End Sub


    ''' <summary>
    ''' Phase one walks every roof mask and lowers the affected roofs step by step. Phase two
    ''' repeatedly takes all stored variants and lowers them further under each mask, so reductions
    ''' on several roofs get combined.
    ''' </summary>
    Private Sub VareireNegativ(ByVal p_NegativeVariaton As List(Of Integer), ByVal p_MaxKombinatonMoeglichkeiten As Integer)
        ' Not reset between masks, so reductions made under one mask carry over into the next.
        Dim oStartDach = GetNeuePVGeneratorInfo(m_StartGeneratoren)
        Dim Generatorverteilungen = getGeneratorenVerteilung(m_StartGeneratoren.Count)

        For Each Verteilung In Generatorverteilungen 'jeder Generator
            If m_AuslegungCancel.Cancel Then
                Exit Sub
            End If
            For Generator As Integer = 0 To Verteilung.Count - 1
                For m As Integer = 0 To p_NegativeVariaton(Generator) - 1
                    If m_AuslegungCancel.Cancel Then
                        Exit Sub
                    End If
                    Dim schrittweite = m_StartGeneratoren(Generator).ModulAnzahlVariationSchrittweite
                    If Verteilung(Generator) Then 'Dach Beeinflusst
                        ' The count may not fall below the baseline minus the negative limit, nor
                        ' below 1. For example, a baseline of 10 with limit 4 and step 2 gives 8
                        ' and then 6, and 4 is refused.
                        If oStartDach(Generator).AnzahlModule - schrittweite >= m_StartGeneratoren(Generator).AnzahlModule - p_NegativeVariaton(Generator) AndAlso oStartDach(Generator).AnzahlModule - schrittweite >= 1 Then
                            oStartDach(Generator).AnzahlModule -= schrittweite
                            FuegeHinzu(oStartDach)
                        End If
                    End If
                Next
            Next
        Next



        ' The loop index is unused. The phase runs once per roof, and each round starts from
        ' everything the previous rounds added.
        For GeneratorIndex As Integer = 0 To m_StartGeneratoren.Count - 1
            Dim VerteilungTemp As New List(Of List(Of UebergabeParameter.DachInfo))
            ' Taking a snapshot first is required, because FuegeHinzu adds to m_ErgebnisTemp and
            ' changing a dictionary while enumerating it throws.
            For Each varianten As KeyValuePair(Of String, List(Of UebergabeParameter.DachInfo)) In m_ErgebnisTemp
                Dim pvinfo = GetNeuePVGeneratorInfo(varianten.Value)
                VerteilungTemp.Add(pvinfo)
            Next

            For Each PvInfoDerStartverteilung As List(Of UebergabeParameter.DachInfo) In VerteilungTemp
                For Each Verteilung In Generatorverteilungen 'jeder Generator
                    oStartDach = GetNeuePVGeneratorInfo(PvInfoDerStartverteilung)
                    Dim oInfoMaxVarianz As New List(Of Integer)
                    For Generator As Integer = 0 To oStartDach.Count - 1
                        ' Remaining reduction room in module units. Baseline 10, limit 4, current
                        ' 8 gives 2 iterations, and the bound check below still applies per step.
                        oInfoMaxVarianz.Add(oStartDach(Generator).AnzahlModule - m_StartGeneratoren(Generator).AnzahlModule + p_NegativeVariaton(Generator))
                    Next

                    For Generator As Integer = 0 To Verteilung.Count - 1
                        For m As Integer = 0 To oInfoMaxVarianz(Generator) - 1
                            If m_AuslegungCancel.Cancel Then
                                Exit Sub
                            End If
                            ' Leaves only the step loop for this roof, so the other roofs in the
                            ' mask are still processed.
                            If Not Verteilung(Generator) Then Exit For
                            Dim schrittweite = m_StartGeneratoren(Generator).ModulAnzahlVariationSchrittweite
                            ' Stops before a roof would reach zero modules.
                            If oStartDach(Generator).AnzahlModule - schrittweite <= 0 Then
                                'keine weitere Reduzieurng möglich
                                Exit For
                            Else
                                If Verteilung(Generator) Then 'Dach Beeinflusst
                                    If oStartDach(Generator).AnzahlModule - schrittweite >= m_StartGeneratoren(Generator).AnzahlModule - p_NegativeVariaton(Generator) Then
                                        oStartDach(Generator).AnzahlModule -= schrittweite
                                        FuegeHinzu(oStartDach)
                                    End If

                                    ' Ends this roof's steps once the next step would reach or
                                    ' pass the lower bound.
                                    If oStartDach(Generator).AnzahlModule - schrittweite <= m_StartGeneratoren(Generator).AnzahlModule - p_NegativeVariaton(Generator) Then
                                        'Module können im nißchtsten Schritt nicht verändert werden
                                        Exit For
                                    End If
                                    ' Once the dictionary holds as many variants as the computed
                                    ' cap, this pass ends. The other direction's pass still runs
                                    ' afterwards.
                                    If m_ErgebnisTemp.Count >= p_MaxKombinatonMoeglichkeiten Then
                                        Exit Sub
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Mirrors VareireNegativ for increases, bounded above by the baseline plus the positive limit,
    ''' with no lower-bound or zero checks.
    ''' </summary>
    Private Sub VareirePositiv(ByVal p_PositiveVariaton As List(Of Integer), ByVal p_MaxKombinatonMoeglichkeiten As Integer)
        Dim oStartDach = GetNeuePVGeneratorInfo(m_StartGeneratoren)
        Dim Generatorverteilungen = getGeneratorenVerteilung(m_StartGeneratoren.Count)

        For Each Verteilung In Generatorverteilungen 'jeder Generator
            For Generator As Integer = 0 To Verteilung.Count - 1
                For m As Integer = 0 To p_PositiveVariaton(Generator) - 1
                    If m_AuslegungCancel.Cancel Then
                        Exit Sub
                    End If
                    Dim schrittweite = m_StartGeneratoren(Generator).ModulAnzahlVariationSchrittweite
                    If Verteilung(Generator) Then 'Dach Beeinflusst

                        ' Baseline 10, limit 3, step 2 gives 12, and 14 is refused because it
                        ' exceeds 13.
                        If oStartDach(Generator).AnzahlModule + schrittweite <= m_StartGeneratoren(Generator).AnzahlModule + p_PositiveVariaton(Generator) Then
                            oStartDach(Generator).AnzahlModule += schrittweite
                            FuegeHinzu(oStartDach)
                        End If
                    End If
                Next
            Next
        Next

        For GeneratorIndex As Integer = 0 To m_StartGeneratoren.Count - 1
            Dim VerteilungTemp As New List(Of List(Of UebergabeParameter.DachInfo))
            For Each varianten As KeyValuePair(Of String, List(Of UebergabeParameter.DachInfo)) In m_ErgebnisTemp
                Dim pvinfo = GetNeuePVGeneratorInfo(varianten.Value)
                VerteilungTemp.Add(pvinfo)
            Next

            For Each PvInfoDerStartverteilung As List(Of UebergabeParameter.DachInfo) In VerteilungTemp
                For Each Verteilung In Generatorverteilungen 'jeder Generator
                    oStartDach = GetNeuePVGeneratorInfo(PvInfoDerStartverteilung)
                    Dim oInfoMaxVarianz As New List(Of Integer)
                    For Generator As Integer = 0 To oStartDach.Count - 1
                        ' Room up to the upper bound in module units. For a variant already
                        ' reduced to 8 with baseline 10 and limit 3, this gives 5 iterations, and
                        ' the check below caps it at 13.
                        oInfoMaxVarianz.Add(m_StartGeneratoren(Generator).AnzahlModule - oStartDach(Generator).AnzahlModule + p_PositiveVariaton(Generator))
                    Next

                    For Generator As Integer = 0 To Verteilung.Count - 1
                        For m As Integer = 0 To oInfoMaxVarianz(Generator) - 1
                            If m_AuslegungCancel.Cancel Then
                                Exit Sub
                            End If
                            If Not Verteilung(Generator) Then Exit For
                            Dim schrittweite = m_StartGeneratoren(Generator).ModulAnzahlVariationSchrittweite
                            If Verteilung(Generator) Then 'Dach Beeinflusst
                                If oStartDach(Generator).AnzahlModule + schrittweite <= m_StartGeneratoren(Generator).AnzahlModule + p_PositiveVariaton(Generator) Then
                                    oStartDach(Generator).AnzahlModule += schrittweite
                                    FuegeHinzu(oStartDach)
                                End If

                                ' Ends this roof's steps once the next step would reach or pass
                                ' the upper bound.
                                If oStartDach(Generator).AnzahlModule + schrittweite >= m_StartGeneratoren(Generator).AnzahlModule + p_PositiveVariaton(Generator) Then
                                    'Module können im nißchtsten Schritt nicht verändert werden
                                    Exit For
                                End If
                                If m_ErgebnisTemp.Count >= p_MaxKombinatonMoeglichkeiten Then
                                    Exit Sub
                                End If
                            End If


                        Next
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Item1 holds the negative limits and Item2 the positive ones, both in roof order, so index i
    ''' in each list belongs to roof i.
    ''' </summary>
    Private Function GetModulAnzahlListeMitModulVarianz(ByVal p_ListePVGeneratoren As List(Of UebergabeParameter.DachInfo)) As Tuple(Of List(Of Integer), List(Of Integer))
        Dim liNegativeVariatonen As New List(Of Integer)
        Dim liPositiveVariatonen As New List(Of Integer)
        For Each pv As UebergabeParameter.DachInfo In p_ListePVGeneratoren
            liNegativeVariatonen.Add(pv.ModulAnzahlVariationNegativ)
            liPositiveVariatonen.Add(pv.ModulAnzahlVariationPositiv)
        Next
        Return New Tuple(Of List(Of Integer), List(Of Integer))(liNegativeVariatonen, liPositiveVariatonen)

    End Function

    ''' <summary>
    ''' Uses the same key as FuegeHinzu, so it answers whether a variant with these module counts is
    ''' already stored.
    ''' </summary>
    Private Function IstDachListeEnthalen(ByVal p_Temp As List(Of UebergabeParameter.DachInfo)) As Boolean
        Return m_ErgebnisTemp.ContainsKey(Getkey(p_Temp))
    End Function

    ''' <summary>
    ''' Builds a new DachInfo for each element with the same field values. Changing AnzahlModule on
    ''' the result leaves the source list untouched.
    ''' </summary>
    Private Function GetNeuePVGeneratorInfo(ByVal p_PvGeneratorInfo As List(Of UebergabeParameter.DachInfo)) As List(Of UebergabeParameter.DachInfo)
        Dim oRueckgabe As New List(Of UebergabeParameter.DachInfo)
        For index As Integer = 0 To p_PvGeneratorInfo.Count - 1
            Dim oPvInfo As New UebergabeParameter.DachInfo(p_PvGeneratorInfo(index).DachID,
                                               p_PvGeneratorInfo(index).IPVModul,
                                               p_PvGeneratorInfo(index).AnzahlModule,
                                               p_PvGeneratorInfo(index).Ausrichtung,
                                               p_PvGeneratorInfo(index).Neigung,
                                               p_PvGeneratorInfo(index).OriginaleDachID,
                                               p_PvGeneratorInfo(index).Dachname,
                                               p_PvGeneratorInfo(index).ModulAnzahlVariationNegativ,
                                               p_PvGeneratorInfo(index).ModulAnzahlVariationPositiv,
                                               p_PvGeneratorInfo(index).ModulAnzahlVariationSchrittweite
                                               )
            oRueckgabe.Add(oPvInfo)
        Next

        Return oRueckgabe

    End Function

    ''' <summary>
    ''' Returns each nonempty roof mask for n roofs, built from the binary form of 0 to 2^n-1. For
    ''' n=2 this gives [F,T], [T,F] and [T,T]. For n of 31 or more, Convert.ToInt32 overflows.
    ''' </summary>
    Private Function getGeneratorenVerteilung(ByVal p_AnzahlGeneratoren As Integer) As List(Of List(Of Boolean))
        ' Berechunge die Möglichen Optionen
        Dim anzahlVerteilungsmoeglichkeiten = Convert.ToInt32(2 ^ p_AnzahlGeneratoren)

        'Ergebnis der State Ausgabe
        Dim lsStates As New List(Of String)
        For verteilung As Integer = 0 To anzahlVerteilungsmoeglichkeiten - 1
            Dim state As Integer = verteilung
            Dim Datenreihr As String = ""
            While state <> 0
                Dim ander = state And 1
                Datenreihr = ander & Datenreihr
                state = state >> 1
            End While
            ' Left padding with zeros gives every string length n, so character i always maps to
            ' roof i. The highest bit corresponds to the first roof.
            While Datenreihr.Length <> p_AnzahlGeneratoren
                Datenreihr = 0 & Datenreihr
            End While
            lsStates.Add(Datenreihr)
        Next
        'Jede Verteilung fasst eine liste an Aktivierungen der Generatoren
        Dim Verteilungen As New List(Of List(Of Boolean))
        For Each lsState In lsStates
            Dim lsZustandDerGeneratoren As New List(Of Boolean)
            For index As Integer = 0 To lsState.Length - 1
                If lsState(index) = "0"c Then
                    lsZustandDerGeneratoren.Add(False)
                Else
                    lsZustandDerGeneratoren.Add(True)
                End If
            Next
            ' Adds the mask only if at least one roof is active, which drops the all-false mask
            ' from 0.
            For Each aktiv In lsZustandDerGeneratoren
                If aktiv Then
                    Verteilungen.Add(lsZustandDerGeneratoren)
                    Exit For
                End If
            Next
        Next
        Return Verteilungen
    End Function

#End Region 'Private Methods

End Class

End Namespace
