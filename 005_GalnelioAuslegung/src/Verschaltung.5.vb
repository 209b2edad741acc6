Imports System.Xml.Serialization

Partial Public Class Verschaltung
    Implements IXmlSerializable, Galnelio.[Interface].Strangverschaltung.IVerschaltung

    ''' <summary>
    ''' Returns ModuleProString of the first non-empty terminal on the given MPPT; later terminals
    ''' on the same MPPT are ignored. Gives 0 when none matches.
    ''' </summary>
    Public Overloads Function getModuleProStringAmMPPT(ByVal p_mppt As Integer) As Double Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getModuleProStringAmMPPT

        If Not Anschlussklemmen Is Nothing Then

            If Not Anschlussklemmen.Items Is Nothing Then

                If Anschlussklemmen.Items.GetLength(0) >= 1 Then

                    For Each dataItem As Anschlussklemme.Data In Anschlussklemmen.Items
                        If Not dataItem Is Nothing Then
                            If Not dataItem.MPPT = p_mppt Then
                                Continue For
                            End If

                            Return dataItem.ModuleProString

                        End If
                    Next

                End If

            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Unlike getModuleProStringAmMPPT, this adds up AnzahlStrings over every terminal on the MPPT,
    ''' so two terminals with 2 strings each give 4.
    ''' </summary>
    Public Overloads Function getStringsAmMPPT(ByVal p_mppt As Integer) As Integer Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getStringsAmMPPT

        Dim strang As Integer = 0

        If Anschlussklemmen Is Nothing Then
            Return strang
        End If

        If Anschlussklemmen.Items Is Nothing Then
            Return strang
        End If

        If Anschlussklemmen.Items.GetLength(0) < 1 Then
            Return strang
        End If

        For Each dataItem As Anschlussklemme.Data In Anschlussklemmen.Items

            If dataItem Is Nothing Then
                Continue For
            End If

            If dataItem.MPPT = p_mppt Then
                strang += dataItem.AnzahlStrings
            End If

        Next

        Return strang

    End Function

    Public Overloads Function getModuleAnzahl() As Double Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getModuleAnzahl

        If Not Anschlussklemmen Is Nothing Then

            If Not Anschlussklemmen.Items Is Nothing Then

                If Anschlussklemmen.Items.GetLength(0) >= 1 Then

                    ' Counts with getAnzahlModule(True), while the area and the texts count with
                    ' False, so the two figures may differ.
                    Return Anschlussklemmen.getAnzahlModule(True)

                End If

            End If

        End If

        Return 0

    End Function

    Public Overloads Function getGeneratorFlaeche_qm() As Double Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getGeneratorFlaeche_qm

        If Not Anschlussklemmen Is Nothing Then

            If Not Anschlussklemmen.Items Is Nothing Then

                If Anschlussklemmen.Items.GetLength(0) >= 1 Then

                    ' Dividing by 1,000,000 turns mm² into m² when Laenge and Breite are in
                    ' millimetres, so 10 modules of 1700 × 1000 give 17 m².
                    Return CDbl(((Anschlussklemmen.getAnzahlModule(False) * Modul.Laenge) * Modul.Breite) / 1000000)

                End If

            End If

        End If

        Return 0

    End Function

    Public Overloads Function ToString() As String

        Dim strReturn As String

        strReturn = String.Empty

        strReturn = strReturn & Anschlussklemmen.getAnzahlModule(False).ToString("") & ""

        For Each dataItem As Anschlussklemme.Data In Anschlussklemmen.Items

            If dataItem Is Nothing Then
                strReturn &= ""
                Continue For
            End If

            strReturn = strReturn & dataItem.AnzahlStrings.ToString() & "" & dataItem.ModuleProString.ToString() & ""

        Next

        Return strReturn

    End Function

    ''' <summary>
    ''' Appends parts in a fixed order: name, two string voltages, current, optional inverter,
    ''' string count, then DC disconnect and distributor stages 1 and 2.
    ''' </summary>
    Public Overloads Function ToString(ByVal p_zeigeWRTyp As Boolean, ByVal p_VerschiebungsFaktor As Double) As String

        Dim intAnzahlStraenge As Integer
        Dim strReturn As String

        strReturn = String.Empty

        strReturn = strReturn & "" & Trim(Replace(Me.Bezeichnung, "", "")) & "" & Me.getStrangspannung(True, False, p_VerschiebungsFaktor).ToString("#,##0 V") & "" & Me.getStrangspannung(False, False, p_VerschiebungsFaktor).ToString("#,##0 V") & "" & Me.StrangstromText

        If p_zeigeWRTyp = True Then

            If Not Me.Wechselrichter Is Nothing Then
                strReturn = strReturn & "" & Me.Wechselrichter.Bezeichnung
            End If

        End If

        intAnzahlStraenge = Me.getAnzahlStraenge()

        ' With no strings the stage parts are never appended, even if stages are set.
        If intAnzahlStraenge <= 0 Then
            strReturn &= ""
            Return strReturn
        End If

        strReturn = strReturn & "" & intAnzahlStraenge.ToString("") & ""

        If Not m_DCFreischalterStufe Is Nothing Then
            strReturn = strReturn & m_DCFreischalterStufe.Typ.Bezeichnung & "" & CStr(m_DCFreischalterStufe.Anzahl) & ""
        End If

        If Not m_ModulverteilerStufe1 Is Nothing Then
            strReturn = strReturn & m_ModulverteilerStufe1.Typ.Bezeichnung & "" & CStr(m_ModulverteilerStufe1.Anzahl) & ""
        End If

        ' Stage 2 only follows stage 1 in the text; a missing stage 2 ends the text here.
        If m_ModulverteilerStufe2 Is Nothing Then
            Return strReturn
        End If

        strReturn = strReturn & m_ModulverteilerStufe2.Typ.Bezeichnung & "" & CStr(m_ModulverteilerStufe2.Anzahl) & ""

        Return strReturn

    End Function

    Public Overloads Function ToStringMehereDaecher() As String

        Dim strReturn As String

        strReturn = String.Empty

        strReturn = strReturn & Anschlussklemmen.getAnzahlModule(False).ToString("") & ""

        For Each dataItem As Anschlussklemme.Data In Anschlussklemmen.Items

            If dataItem Is Nothing Then
                strReturn &= ""
                Continue For
            End If

            ' Every non-empty terminal needs a Dach here, since its name is read for the per-roof
            ' text.
            strReturn = strReturn & "" & dataItem.Dach.Bezeichnung & "" & dataItem.AnzahlStrings.ToString() & "" & dataItem.ModuleProString.ToString() & ""

        Next

        Return strReturn

    End Function


    ''' <summary>
    ''' Gibt die DC-Spannung des Verschaltung zurück.
    ''' </summary>
    ''' <param name="p_MPPT">
    ''' Der Regler, dessen Spannung angesehen werden soll
    ''' </param>
    Public Overloads Function getUmppStrang(Optional ByVal p_MPPT As Integer = -1) As Double

        Dim dblReturn As Double = 0

        ' -1 stands for the whole wiring with the main module. If Modul is Nothing, the MPPT
        ' branch runs even with -1.
        If p_MPPT = -1 AndAlso Not Modul Is Nothing Then

            ' The MPP voltage of one string is module Umpp times modules per string, so 30 V × 20
            ' gives 600 V.
            dblReturn = CDbl(Modul.Umpp * Anschlussklemmen.getModuleProString())

        Else

            dblReturn = CDbl(getModul(p_MPPT).Umpp * Anschlussklemmen.getModuleProString(p_MPPT))

        End If

        Return dblReturn

    End Function

End Class
