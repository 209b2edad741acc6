Option Explicit On
Option Strict On
Option Infer Off


Imports System.Collections.Generic
Imports Galnelio.Helper
Imports Galnelio.Interface.Strangverschaltung
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.Anschlussklemme
Imports SI = Galnelio.Typ

Partial Public Class Verschaltung
Implements System.Xml.Serialization.IXmlSerializable
Implements IVerschaltung

#Region "Methoden"

#Region "Allgemein"

    ''' <summary>
    ''' SindMaxUnterschiedlicheStraengeEnthalten
    ''' </summary>
    ''' <param name="p_MaxAnz">Die maximale Anzahl an Strängen, die höchstens in der Verschaltung enthalten sein sollen</param>
    ''' <returns>True oder False , wenn die Anzahl überschritten wurde</returns>
    ''' <remarks></remarks>
    Public Function SindMaxUnterschiedlicheStraengeEnthalten(ByVal p_MaxAnz As Integer) As Boolean Implements IVerschaltung.SindMaxUnterschiedlicheStraengeEnthalten

        If Me.m_arrAnschlussklemmen Is Nothing Then Return False
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return False

        ' An empty assignment is reported as False, the same as a missing one.
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length > 0) Then
            Return False
        End If

        Dim ListeStraengeProAnschluss As New List(Of Integer)

        Dim mod1 As IPVModul = Nothing
        Dim ersterAnschluss As Boolean = True

        Dim i As Integer = 0
        Dim tmpanschl As Anschlussklemme.Data
        Dim a As Integer = 0

        ' Module auswerten
        For i = 0 To Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length - 1

            tmpanschl = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i)

            ' liegt kein Anschluss vor, dann weitermachen
            If tmpanschl Is Nothing Then
                GoTo weiter

            ElseIf ersterAnschluss Then
                ' Erster Anschluss eröffnet die erste Verschaltung
                ersterAnschluss = False
                ' The first existing terminal always opens a string, even without modules, and is
                ' not checked against p_MaxAnz.
                ListeStraengeProAnschluss.Add(tmpanschl.InterneVerschaltungsIndex)
                mod1 = DirectCast(tmpanschl.PVModul, IPVModul)
                ' The internal index of a terminal is the position of its string index in the
                ' order in which strings first appear. For example, string indices 5, 2, 5, 7 give
                ' internal indices 0, 1, 0, 2.
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i).InterneVerschaltungsIndex = ListeStraengeProAnschluss.IndexOf(tmpanschl.InterneVerschaltungsIndex)

                ' Neue Verschaltung? Nur wenn die Verschaltung Module enthält
            ElseIf tmpanschl.getAnzahlModule > 0 AndAlso Not ListeStraengeProAnschluss.Contains(tmpanschl.InterneVerschaltungsIndex) Then

                ' Neue Verschaltung hinzufügen
                a += 1
                ListeStraengeProAnschluss.Add(tmpanschl.InterneVerschaltungsIndex)

                ' The check runs after adding, so exactly p_MaxAnz distinct strings still pass.
                ' With p_MaxAnz = 2, the third new string returns False, and later terminals keep
                ' their previous internal index.
                If ListeStraengeProAnschluss.Count > p_MaxAnz Then
                    Return False
                End If

                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i).InterneVerschaltungsIndex = ListeStraengeProAnschluss.IndexOf(tmpanschl.InterneVerschaltungsIndex)

            ElseIf tmpanschl.getAnzahlModule <> 0 Then
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i).InterneVerschaltungsIndex = ListeStraengeProAnschluss.IndexOf(tmpanschl.InterneVerschaltungsIndex)

            ElseIf i <= 0 Then
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i).InterneVerschaltungsIndex = 0

            Else
                ' Ohne Module den Index des vorherigen Anschlusses übernehmen
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i).InterneVerschaltungsIndex = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i - 1).InterneVerschaltungsIndex
            End If

weiter:
        Next

        ' Reached only when the number of distinct strings never exceeded p_MaxAnz.
        Return True

    End Function

    ''' <summary>
    ''' SetzteInternenVerschaltungsindexGleich
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Der neue interne Verschaltungsindex, welcher allen Anschlussklemmen gegeben werden soll</param>
    ''' <returns>True, wenn die Anschlussklemmen neu indiziert wurden, sonst False</returns>
    ''' <remarks></remarks>
    Public Function SetzteInternenVerschaltungsindexGleich(ByVal p_InternerVerschaltungsindex As Integer) As Boolean Implements IVerschaltung.SetzteInternenVerschaltungsindexGleich

        ' Laufvariablen innerhalb der Zeile
        Dim i As Integer = 0
        Dim tmpanschl As Anschlussklemme.Data
        Dim letzterAnschluss As Anschlussklemme.Data = Nothing

        If Me.m_arrAnschlussklemmen Is Nothing Then Return False
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return False

        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length > 0) Then
            Return False
        End If

        ' Module auswerten
        For i = 0 To Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length - 1

            tmpanschl = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i)
            If tmpanschl Is Nothing Then
                ' wenn kein Anschluss vorbereitet wurde, diesen anhand des letzten Anschlusses anlegen
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i) = New Anschlussklemme.Data(0, 0, letzterAnschluss.MPPT, p_InternerVerschaltungsindex, letzterAnschluss.Neigung, letzterAnschluss.Ausrichtung, DirectCast(letzterAnschluss.PVModul, IPVModul))

            Else
                tmpanschl.InterneVerschaltungsIndex = p_InternerVerschaltungsindex
                ' Only existing terminals update letzterAnschluss, so several empty slots in a row
                ' all copy the same earlier terminal.
                letzterAnschluss = tmpanschl

            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' getAnzahlModuleAufInternerVerschaltungen
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Wie viele Module sind auf einer internen Verschaltung enthalten? Durch die Parallelschaltung mehrerer MPPT`s</param>
    ''' <returns>Die Anzahl an Modulen</returns>
    ''' <remarks></remarks>
    Public Function getAnzahlModuleAufInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Integer Implements IVerschaltung.getAnzahlModuleAufInternerVerschaltungen
        ' Anzahl der Module auf einer internen Verschaltung

        ' Anzahl worst Case
        Dim anz As Integer = 0

        If Me.m_arrAnschlussklemmen Is Nothing Then Return 0
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return 0

        ' Laufvariablen innerhalb der Zeile
        Dim i As Integer = 0
        Dim tmpanschl As Anschlussklemme.Data
        ' Module auswerten
        For i = 0 To Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length - 1

            ' wenn kein Anschluss vorbereitet wurde
            tmpanschl = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i)
            If tmpanschl Is Nothing Then
                GoTo weiter
            End If

            ' Nur die Anzahl an Modulen herauszählen
            If tmpanschl.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                ' Several trackers connected in parallel can share one internal index, so this sum
                ' can span more than one tracker.
                anz += tmpanschl.getAnzahlModule
            End If
weiter:
        Next

        ' Returns 0 when there is no assignment or no terminal carries this index.
        Return anz
    End Function

    ''' <summary>
    ''' getAnzahlModuleAnMPPT
    ''' </summary>
    ''' <param name="p_MPPT">Wie viele Module sind an diesem MPPT beschaltet</param>
    ''' <returns>Die anzahl an Modulen am MPPT</returns>
    ''' <remarks></remarks>
    Public Function getAnzahlModuleAnMPPT(ByVal p_MPPT As Integer) As Integer Implements IVerschaltung.getAnzahlModuleAnMPPT
        ' Anzahl der Module an einem MPPT

        ' Anzahl worst Case
        Dim anz As Integer = 0

        If Me.m_arrAnschlussklemmen Is Nothing Then Return 0
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return 0

        ' Laufvariablen innerhalb der Zeile
        Dim i As Integer = 0
        Dim tmpanschl As Anschlussklemme.Data
        ' Module auswerten
        For i = 0 To Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length - 1

            ' wenn kein Anschluss vorbereitet wurde
            tmpanschl = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i)
            If tmpanschl Is Nothing Then
                GoTo weiter
            End If

            ' Nur Anschlüsse an MPPT auswerten, ohne MPPT-Angabe alle Module zählen
            If p_MPPT >= 0 Then
                If tmpanschl.MPPT = p_MPPT Then
                    anz += tmpanschl.getAnzahlModule
                End If
            Else
                anz += tmpanschl.getAnzahlModule
            End If

weiter:
        Next


        Return anz
    End Function

#End Region

#Region "AbsteigendeLeistung"

    ''' <summary>
    ''' sindMPPTAufeinanderfolgendBeschalten
    ''' </summary>
    ''' <returns>True oder false für die Sortierung der MPPT mit aufeinanderfolgender Indizierung</returns>
    ''' <remarks></remarks>
    Public Function sindMPPTAufeinanderfolgendBeschalten() As Boolean Implements IVerschaltung.sindMPPTAufeinanderfolgendBeschalten
        ' Liegt eine aufeinanderfolgende Beschaltung der MPPT vor?

        Dim ZustaendeMaxMPPT As List(Of Boolean)
        Dim k As Integer

        If Me.m_arrAnschlussklemmen Is Nothing Then Return True
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return True
        ' A single occupied tracker passes even if it is not tracker 0. When no tracker is
        ' occupied, every flag is False and the result is also True.
        If Me.getAnzahlBeschaltenerMPPT() = 1 Then Return True

        ZustaendeMaxMPPT = New List(Of Boolean)

        ' Alle MPPT durchlaufen und festhalten, ob Module an ihnen beschaltet sind
        For k = 0 To Me.Wechselrichter.AnzahlMppTracker - 1
            ' Only tracker indices below MppCount are considered here.
            If Me.getAnzahlModuleAnMPPT(k) > 0 Then
                ZustaendeMaxMPPT.Add(True)
            Else
                ZustaendeMaxMPPT.Add(False)
            End If
        Next

        Dim lückegefunden As Boolean = False

        ' Occupied trackers must form an unbroken run starting at tracker 0. Once an empty tracker
        ' is seen, any later occupied one fails. [T,T,F] passes, while [T,F,T] and [F,T,T] fail.
        For Each hinzufüge As Boolean In ZustaendeMaxMPPT
            If hinzufüge Then
                If lückegefunden Then
                    Return False
                End If
            Else
                lückegefunden = True
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Sind die MPPT absteigend nach Leistung(Strings * Module je String) beschalten
    ''' </summary>
    ''' <returns>True oder false für die Sortierung der MPPT nach AbsteigendeLeistung</returns>
    ''' <remarks></remarks>
    Public Function sindMPPTAbsteigendBeschalten() As Boolean Implements IVerschaltung.sindMPPTAbsteigendBeschalten
        ' Kontrollvariablen, welchder MPPT Absteigend beschaltet wurden

        Dim MaxLeistungMPPT As Integer = 0

        ' Unlike the consecutive check, a missing assignment counts as not descending.
        If Me.m_arrAnschlussklemmen Is Nothing Then Return False
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return False

        MaxLeistungMPPT = 0

        ' Alle MPPT durchlaufen und herausfinden, ob die Leistung je MPPT abnimmt
        For j As Integer = 0 To Me.Wechselrichter.AnzahlMppTracker - 1
            ' Die maximal leistung festlegen, an der man sich orientiert
            If j = 0 Then
                MaxLeistungMPPT = Me.getAnzahlStraengeAnMPPT(j) * Me.getAnzahlModuleProStrangAnMPPT(j)
            ElseIf Me.getAnzahlStraengeAnMPPT(j) * Me.getAnzahlModuleProStrangAnMPPT(j) <= MaxLeistungMPPT Then
                MaxLeistungMPPT = Me.getAnzahlStraengeAnMPPT(j) * Me.getAnzahlModuleProStrangAnMPPT(j)
            Else
                Return False
            End If
        Next


        Return True
    End Function

    ''' <summary>
    ''' Wie viele MPPT's sind beschaltet
    ''' </summary>
    ''' <returns>Anzahl an beschalteten MPPT's</returns>
    ''' <remarks></remarks>
    Public Function getAnzahlBeschaltenerMPPT() As Integer Implements IVerschaltung.getAnzahlBeschaltenerMPPT
        ' Alle MPPT durchlaufen und herausfinden, an welchen Module beschaltet sind
        ' Nur die Gesamtzahl interessiert!
        Dim ListeMPPT As New List(Of Integer)

        If Me.m_arrAnschlussklemmen Is Nothing Then Return 0
        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return 0

        ' Laufvariablen innerhalb der Zeile
        Dim i As Integer = 0
        Dim tmpanschl As Anschlussklemme.Data
        ' Module auswerten
        For i = 0 To Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.Length - 1

            ' wenn kein Anschluss vorbereitet wurde
            tmpanschl = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(i)
            If tmpanschl Is Nothing Then
                GoTo weiter
            End If

            ' Anschlüsse ohne Module nicht berücksichtigen
            If tmpanschl.getAnzahlModule <= 0 Then
                GoTo weiter
            End If

            ' Liegt noch kein anstehender MPPT vor, dann hinzufügen
            If Not ListeMPPT.Contains(tmpanschl.MPPT) Then
                ListeMPPT.Add(tmpanschl.MPPT)
            End If

weiter:
        Next


        Return ListeMPPT.Count
    End Function

#End Region

#End Region


End Class
