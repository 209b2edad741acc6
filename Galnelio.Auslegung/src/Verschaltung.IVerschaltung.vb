' Answers per-MPP-tracker questions about a string wiring by scanning the entry array
' m_arrAnschlussklemmen.ArrAnschlussklemmen. Each query first checks for a missing holder, a
' missing array or an empty array and returns a fixed default, so GetLength is never reached on
' Nothing. It then walks the array in order, skips null entries, and either returns a field of the
' first entry whose MPPT matches or sums AnzahlStrings over the matching entries. The power-limit
' and cos phi checks read the Wechselrichter property instead, and the MPP voltage check hands
' this object to MehrereDaecher.AllgemeineMethoden.
Imports Galnelio.Typ.SMAHelper
Imports Galnelio.Typ.SMAHelper.Enum.MppTracker
Imports Galnelio.Auslegung.Akkumulator
Imports Galnelio.Berechnung.Enumeration
Imports Galnelio.Helper
Imports Galnelio.Typ
Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class Verschaltung
    Implements System.Xml.Serialization.IXmlSerializable
    Implements Galnelio.Interface.Strangverschaltung.IVerschaltung

#Region "Properties"
#End Region

#Region "Interface.Strangverschaltung.IVerschaltung"
    ''' <summary>
    ''' Only the first entry whose MPPT equals p_MPPT counts, so later entries on the same tracker
    ''' never change the result; returns Nothing when no entry matches or no usable array exists.
    ''' </summary>
    Public Function getPVModulAnMPPT(ByVal p_MPPT As Integer) As [Interface].Elektrik.IPVModul Implements [Interface].Strangverschaltung.IVerschaltung.getPVModulAnMPPT
        ' The guards run in this order so each one only dereferences what the previous guard has
        ' already checked for Nothing.
        If Not (Me.m_arrAnschlussklemmen IsNot Nothing) Then Return Nothing
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing) Then Return Nothing
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1) Then Return Nothing

        Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
        For Each Klemme In Klemmen
            If Klemme IsNot Nothing AndAlso _
                Klemme.MPPT = p_MPPT _
            Then
                Return CType(Klemme.PVModul, [Interface].Elektrik.IPVModul)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Sums AnzahlStrings over the matching entries, because one tracker can be fed by several
    ''' entries. Example: entries (MPPT 1, 2 strings), (MPPT 1, 1 string) and (MPPT 2, 3 strings)
    ''' give 3 for p_MPPT = 1, 3 for p_MPPT = 2 and 6 for any negative value.
    ''' </summary>
    Public Function getAnzahlStraengeAnMPPT(ByVal p_MPPT As Integer) As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getAnzahlStraengeAnMPPT
        Dim Anzahl As Integer = 0

        If Not (Me.m_arrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1) Then Return 0

        ' A negative tracker number acts as "all trackers" and gives the same total as
        ' getAnzahlStraengeGesamt.
        If p_MPPT < 0 Then
            Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
            For Each Klemme In Klemmen
                If Klemme IsNot Nothing Then
                    Anzahl += Klemme.AnzahlStrings
                End If
            Next
        Else
            Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
            For Each Klemme In Klemmen
                If Klemme IsNot Nothing AndAlso _
                    Klemme.MPPT = p_MPPT Then

                    Anzahl += Klemme.AnzahlStrings

                End If
            Next
        End If

        Return Anzahl
    End Function

    ''' <summary>
    ''' Adds the strings of every non-null entry whatever its MPPT; an empty or missing array yields
    ''' 0.
    ''' </summary>
    Public Function getAnzahlStraengeGesamt() As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getAnzahlStraengeGesamt
        Dim Anzahl As Integer = 0

        If Not (Me.m_arrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1) Then Return 0

        Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

        For Each Klemme In Klemmen
            If Klemme IsNot Nothing Then
                Anzahl += Klemme.AnzahlStrings
            End If
        Next
        Return Anzahl
    End Function

    ''' <summary>
    ''' Takes AnzahlModuleProString from the first matching entry only; other entries on the same
    ''' tracker are not compared with it.
    ''' </summary>
    Public Function getAnzahlModuleProStrangAnMPPT(ByVal p_MPPT As Integer) As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getAnzahlModuleProStrangAnMPPT
        If Not (Me.m_arrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1) Then Return 0

        Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
        For Each Klemme In Klemmen
            If Klemme IsNot Nothing AndAlso _
                 Klemme.MPPT = p_MPPT Then

                Return Klemme.AnzahlModuleProString
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 when the array is missing or empty but -1 when the array exists and no entry has
    ''' this MPPT.
    ''' </summary>
    Public Function getInterneVerschaltungIndexAnMPPT(ByVal p_MPPT As Integer) As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getInterneVerschaltungIndexAnMPPT
        If Not (Me.m_arrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing) Then Return 0
        If Not (Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1) Then Return 0

        Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
        For Each Klemme In Klemmen
            If Klemme IsNot Nothing AndAlso _
                Klemme.MPPT = p_MPPT Then
                Return Klemme.InterneVerschaltungsIndex
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the InterneVerschaltungsIndex of the first matching entry, the same value as
    ''' getInterneVerschaltungIndexAnMPPT, except that a tracker without a match yields 0 here
    ''' rather than -1.
    ''' </summary>
    Public Function getDachVonMPPT(ByVal p_MPPT As Integer) As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getDachVonMPPT
        If Not Me.m_arrAnschlussklemmen Is Nothing Then
            If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing Then
                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then
                    Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
                    For Each Klemme In Klemmen
                        If Klemme IsNot Nothing AndAlso _
                            Klemme.MPPT = p_MPPT Then
                            Return Klemme.InterneVerschaltungsIndex
                        End If
                    Next
                Else
                    Return 0
                End If
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Looks the entry up by its position through getAnschlussklemme rather than by tracker number;
    ''' returns -1 on every missing level and when that position holds no entry.
    ''' </summary>
    Public Function getDachVonASKIndex(ByVal p_ASKIndex As Integer) As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getDachVonASKIndex
        Dim DachID As Integer = -1

        If Me.m_arrAnschlussklemmen IsNot Nothing Then
            If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing Then
                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    If Me.m_arrAnschlussklemmen IsNot Nothing AndAlso _
                        Me.m_arrAnschlussklemmen.getAnschlussklemme(p_ASKIndex) IsNot Nothing Then
                        Return Me.m_arrAnschlussklemmen.getAnschlussklemme(p_ASKIndex).InterneVerschaltungsIndex
                    End If
                    Return DachID
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Works in the opposite direction: it collects the MPPT of every entry whose
    ''' InterneVerschaltungsIndex equals p_DachID, in array order. Example: entries (MPPT 1, index
    ''' 0), (MPPT 2, index 1) and (MPPT 3, index 0) with p_DachID = 0 give "1;3"; two entries on the
    ''' same tracker would list that tracker twice.
    ''' </summary>
    Public Function getMPPTVonDach(ByVal p_DachID As Integer) As String Implements [Interface].Strangverschaltung.IVerschaltung.getMPPTVonDach
        Dim temp As String = String.Empty

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then Return "-"

            If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                ' An index loop is used so that null entries can be skipped with Continue For.
                For j2 = 0 To Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) - 1
                    If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(j2) Is Nothing Then Continue For
                    If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(j2).InterneVerschaltungsIndex = p_DachID Then
                        ' The separator goes only between values, so the string neither starts nor
                        ' ends with ";".
                        If temp <> String.Empty Then
                            temp &= ";"
                        End If
                        temp &= CStr(Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(j2).MPPT)
                    End If
                Next
            Else
                Return "-"
            End If
        Else
            Return "-"
        End If

        ' When nothing matches, "-" is returned, the same text as for a missing or empty array, so
        ' callers always get a non-empty string.
        If temp = String.Empty Then temp = "-"

        Return temp
    End Function

    ''' <summary>
    ''' Ausrichtung of the first matching entry; when no entry matches, or no usable array exists,
    ''' the result is 0.
    ''' </summary>
    Public Function getAusrichtungAnMPPT(ByVal p_MPPT As Integer) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getAusrichtungAnMPPT
        If Me.m_arrAnschlussklemmen IsNot Nothing Then
            If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing AndAlso _
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then
                Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
                For Each Klemme In Klemmen
                    If Klemme IsNot Nothing AndAlso _
                        Klemme.MPPT = p_MPPT Then

                        Return Klemme.Ausrichtung
                    End If
                Next
                Return 0
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Neigung of the first matching entry; all three fallbacks return 0, so a missing tracker
    ''' looks the same as a tilt of 0.
    ''' </summary>
    Public Function getNeigungAnMPPT(ByVal p_MPPT As Integer) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getNeigungAnMPPT

        If Me.m_arrAnschlussklemmen IsNot Nothing Then
            If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing AndAlso _
                Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                Dim Klemmen = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
                For Each Klemme In Klemmen
                    If Klemme IsNot Nothing AndAlso _
                         Klemme.MPPT = p_MPPT Then

                        Return Klemme.Neigung
                    End If
                Next
            Else
                Return 0 'sehr unwarscheinlich
            End If
        Else
            Return 0 'sehr unwarscheinlich
        End If

        Return 0 'sehr unwarscheinlich
    End Function

    ''' <summary>
    ''' Evaluates as ((total PV power * p_Begrenzung) / tracker count) * 100, with
    ''' getGesamtPVLeistung_W called with False. Example: 10000 W, the default 0.7 and 2 trackers
    ''' give 7000 / 2 * 100 = 350000.
    ''' </summary>
    Public Function getProzentualeBegrenzungDerAcLeistungBezogenAufDcLeistung(Optional ByVal p_Begrenzung As Double = 0.7) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getProzentualeBegrenzungDerAcLeistungBezogenAufDcLeistung
        Return ((Me.getGesamtPVLeistung_W(False) * p_Begrenzung) / CInt(Me.Wechselrichter.AnzahlMppTracker) * 100)
    End Function

    ''' <summary>
    ''' Warns only when the inverter's CosPhi exceeds the configured m_CosPhi_Eingestellt and that
    ''' configured value is above 0.7. Example: inverter 0.95 with a setting of 0.9 gives True,
    ''' while a setting of 0.6 gives False however high the inverter value is.
    ''' </summary>
    Public Function CosPhiWarnung() As Boolean Implements [Interface].Strangverschaltung.IVerschaltung.CosPhiWarnung
        If Me.Wechselrichter.CosPhi > Me.m_CosPhi_Eingestellt AndAlso Me.m_CosPhi_Eingestellt > 0.7 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Has no Implements clause; the result comes entirely from the shared check in
    ''' MehrereDaecher.AllgemeineMethoden.
    ''' </summary>
    Public Function CheckMppSpannung(ByVal p_MinTemperaturGrad As Double, ByVal p_EinstrahlungWProQm As Double, ByVal p_AuslegungsVariante As [Enum].AuslegungsVariante) As Boolean

        'Benutze Vorhandene Methode/Berechnung
        Dim p_Aktuelles_Verteilerprojekt As New MehrereDaecher.AllgemeineMethoden
        ' A new helper instance is created on every call, and this wiring is passed in together
        ' with the temperature, irradiance and design variant.
        Return p_Aktuelles_Verteilerprojekt.CheckMppSpannung(Me, p_MinTemperaturGrad, p_EinstrahlungWProQm, p_AuslegungsVariante)

    End Function
#End Region

End Class
