' Five filters each walk a list of Verschaltung objects in order and copy the matching references
' into a new list, leaving the input list unchanged. Each filter builds its result lazily, so it
' returns Nothing rather than an empty list when the input is empty or nothing matches, and
' callers must test for Nothing. An enum names the filters, and a delegate type with the same
' signature lets a caller supply its own filter.
Option Strict On
Option Explicit On
Option Infer On

Imports Galnelio.Auslegung.Verschaltung

Namespace [Module]
Public Module Filter

#Region "Verschaltung"

    ''' <summary>
    ''' KeinFilter is fixed at 0, and the members after it take 1 to 6 in declaration order, so
    ''' reordering them changes their numeric values.
    ''' </summary>
    Public Enum VerschaltungsVorfilter
        KeinFilter = 0

        VerschaltungenOhnePereferiegeraete

        VerschaltungenMitModulverteilernEntpfernen
        VerschaltungMitYSteckerEntpfernen

        NurVerschaltungenMitModulverteilern
        NurVerschaltungenMitYSteckern

        Benutzerdefiniert

    End Enum

    ''' <summary>
    ''' Has the same signature as every filter in this module, so any of them can be assigned to it.
    ''' </summary>
    Public Delegate Function Benutzerdefiniert(p_ListeVonVerschaltungen As List(Of Verschaltung)) As List(Of Verschaltung)

    ''' <summary>
    ''' Bereinigt die Verschaltungen um solche, die keine Peripheriegeraete haben.
    ''' </summary>
    ''' <param name="p_ListeVonVerschaltungen">ZuBereinigendeListe</param>
    ''' <returns>Bereinigte Liste</returns>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function VerschaltungenOhnePereferiegeraete(p_ListeVonVerschaltungen As List(Of Verschaltung)) As List(Of Verschaltung)
        ' Stays Nothing until the first match, which is why an empty or fully rejected input
        ' yields Nothing.
        Dim res As List(Of Verschaltung) = Nothing
        ' If the argument is Nothing, For Each throws a NullReferenceException.
        For Each Verschaltung As Verschaltung In p_ListeVonVerschaltungen
            ' An element is kept only if all five checks hold: no Y-plugs, and
            ' ModulverteilerStufe1, ModulverteilerStufe2, Reduzierungskasten and
            ' DCFreischalterStufe are all Nothing. Any single one of them rejects the element.
            If Not Verschaltung.sindYSteckereVorhanden AndAlso Verschaltung.ModulverteilerStufe1 Is Nothing AndAlso Verschaltung.ModulverteilerStufe2 Is Nothing AndAlso Verschaltung.Reduzierungskasten Is Nothing AndAlso Verschaltung.DCFreischalterStufe Is Nothing Then
                If res Is Nothing Then
                    res = New List(Of Verschaltung)
                End If
                res.Add(Verschaltung)
            End If
        Next
        Return res

    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function VerschaltungenMitModulverteilernEntpfernen(p_ListeVonVerschaltungen As List(Of Verschaltung)) As List(Of Verschaltung)
        Dim res As List(Of Verschaltung) = Nothing
        For Each Verschaltung As Verschaltung In p_ListeVonVerschaltungen
            ' Only Stufe1 is tested here, so an element that has ModulverteilerStufe2 set but
            ' Stufe1 Nothing is kept.
            If Verschaltung.ModulverteilerStufe1 Is Nothing Then
                If res Is Nothing Then
                    res = New List(Of Verschaltung)
                End If
                res.Add(Verschaltung)
            End If
        Next
        Return res

    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function VerschaltungMitYSteckerEntpfernen(p_ListeVonVerschaltungen As List(Of Verschaltung)) As List(Of Verschaltung)
        Dim res As List(Of Verschaltung) = Nothing
        For Each Verschaltung As Verschaltung In p_ListeVonVerschaltungen
            If Not Verschaltung.sindYSteckereVorhanden Then
                If res Is Nothing Then
                    res = New List(Of Verschaltung)
                End If
                res.Add(Verschaltung)
            End If
        Next
        Return res

    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function NurVerschaltungenMitModulverteilern(p_ListeVonVerschaltungen As List(Of Verschaltung)) As List(Of Verschaltung)
        Dim res As List(Of Verschaltung) = Nothing
        For Each Verschaltung As Verschaltung In p_ListeVonVerschaltungen
            ' This is the exact complement of the test in
            ' VerschaltungenMitModulverteilernEntpfernen, so for the same input each element lands
            ' in exactly one of the two results.
            If Verschaltung.ModulverteilerStufe1 IsNot Nothing Then
                If res Is Nothing Then
                    res = New List(Of Verschaltung)
                End If
                res.Add(Verschaltung)
            End If
        Next
        Return res

    End Function
   
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function NurVerschaltungenMitYSteckern(p_ListeVonVerschaltungen As List(Of Verschaltung)) As List(Of Verschaltung)
        Dim res As List(Of Verschaltung) = Nothing
        For Each Verschaltung As Verschaltung In p_ListeVonVerschaltungen
            ' This is the complement of VerschaltungMitYSteckerEntpfernen. Given three elements
            ' (Y-plugs, no Y-plugs, Y-plugs), this filter returns two and that one returns one.
            If Verschaltung.sindYSteckereVorhanden Then
                If res Is Nothing Then
                    res = New List(Of Verschaltung)
                End If
                res.Add(Verschaltung)
            End If
        Next
        Return res

    End Function
#End Region


End Module
End Namespace
