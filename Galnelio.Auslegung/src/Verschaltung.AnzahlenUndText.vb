' Computes counts, generator area, string voltage and text summaries for a string wiring from its
' terminal collection m_arrAnschlussklemmen, whose ArrAnschlussklemmen entries each carry an MPPT
' number, a string count and a modules-per-string count. The numeric methods return 0 and the
' summary methods return an empty string when the collection or its array is missing. Per-MPPT
' queries walk the array and filter entries by MPPT, while whole-wiring totals delegate to
' getAnzahlModule. The inverter summary relies on getUmppStrang and getAnzahlStraengeGesamt, and
' the multi-roof summary builds a key that separates terminal groups by roof.
Imports System.Xml.Serialization

Partial Public Class Verschaltung
    Implements IXmlSerializable, Galnelio.[Interface].Strangverschaltung.IVerschaltung

    ''' <summary>
    ''' Returns AnzahlModuleProString of the first non-null terminal whose MPPT equals p_mppt, so
    ''' later terminals on the same MPPT are not consulted. It returns 0 when nothing matches.
    ''' </summary>
    Public Overloads Function getModuleProStringAmMPPT(ByVal p_mppt As Integer) As Double Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getModuleProStringAmMPPT

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    For Each dataItem As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
                        If Not dataItem Is Nothing Then
                            If Not dataItem.MPPT = p_mppt Then
                                Continue For
                            End If

                            Return dataItem.AnzahlModuleProString

                        End If
                    Next

                End If

            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Adds AnzahlStrings over every non-null terminal on the given MPPT. For example, two
    ''' terminals on MPPT 1 with 2 and 3 strings give 5, and an MPPT with no terminals gives 0.
    ''' </summary>
    Public Overloads Function getStringsAmMPPT(ByVal p_mppt As Integer) As Integer Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getStringsAmMPPT

        Dim strang As Integer = 0

        If Me.m_arrAnschlussklemmen Is Nothing Then
            Return strang
        End If

        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return strang
        End If

        If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return strang
        End If

        For Each dataItem As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

            If dataItem Is Nothing Then
                Continue For
            End If

            If dataItem.MPPT = p_mppt Then
                strang += dataItem.AnzahlStrings
            End If

        Next

        Return strang

    End Function

    ''' <summary>
    ''' Passes True to getAnzahlModule, whereas the area and text methods pass False, so this total
    ''' can differ from the count used there.
    ''' </summary>
    Public Overloads Function getModuleAnzahl() As Double Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getModuleAnzahl

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    Return Me.m_arrAnschlussklemmen.getAnzahlModule(True)

                End If

            End If

        End If

        Return 0

    End Function

    Public Overloads Function getGeneratorFlaeche_qm() As Double Implements Galnelio.[Interface].Strangverschaltung.IVerschaltung.getGeneratorFlaeche_qm

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    ' Module count times length times width gives mm², and dividing by 1,000,000
                    ' gives m². For example, 10 modules of 1700 x 1000 mm give 17,000,000 /
                    ' 1,000,000 = 17 m². PVModul must be set when terminals exist.
                    Return CDbl(((Me.m_arrAnschlussklemmen.getAnzahlModule(False) * Me.PVModul.Laenge_mm) * Me.PVModul.Breite_mm) / 1000000)

                End If

            End If

        End If

        Return 0

    End Function

    Public Overloads Function ToString() As String

        Dim strReturn As String

        strReturn = String.Empty

        If Me.m_arrAnschlussklemmen Is Nothing OrElse Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return strReturn
        End If

        ' The module total comes first, followed by the string count and modules-per-string of
        ' each terminal in array order. Null entries add nothing.
        strReturn = strReturn & Me.m_arrAnschlussklemmen.getAnzahlModule(False).ToString("") & ";"

        For Each dataItem As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

            If dataItem Is Nothing Then
                strReturn &= ""
                Continue For
            End If

            strReturn = strReturn & dataItem.AnzahlStrings.ToString() & "" & dataItem.AnzahlModuleProString.ToString() & ""

        Next

        Return strReturn

    End Function

    Public Overloads Function ToString(ByVal p_zeigeWRTyp As Boolean, ByVal p_VerschiebungsFaktor As Double) As String

        Dim intAnzahlStraenge As Integer
        Dim strReturn As String

        strReturn = String.Empty

        ' getUmppStrang is called without an MPPT, so the voltage is based on the longest string
        ' of the whole wiring.
        strReturn = strReturn & "" & Trim(Replace(Me.Wechselrichter.Artikelnummer, "", "")) & "" & Me.getUmppStrang().ToString("#,##0 V") & "" & Me.getUmppStrang().ToString("#,##0 V") & "" & Me.getAnzahlStraengeGesamt().ToString()

        ' The inverter type is appended only on request and only when an inverter is assigned.
        If p_zeigeWRTyp = True Then

            If Not Me.Wechselrichter Is Nothing Then
                strReturn = strReturn & "" & Me.Wechselrichter.Typ
            End If

        End If

        intAnzahlStraenge = Me.getAnzahlStraengeGesamt()

        ' With no strings, the text ends here, before any DC isolator or module distributor stage
        ' is listed.
        If intAnzahlStraenge <= 0 Then
            strReturn &= ""
            Return strReturn
        End If

        strReturn = strReturn & "" & intAnzahlStraenge.ToString("") & ""

        ' Each equipment stage adds its type and quantity only when that stage is set, in the
        ' order isolator, distributor stage 1, distributor stage 2.
        If Not m_DCFreischalterStufe Is Nothing Then
            strReturn = strReturn & m_DCFreischalterStufe.Freischalter.Typ & "" & CStr(m_DCFreischalterStufe.Anzahl) & ""
        End If

        If Not m_ModulverteilerStufe1 Is Nothing Then
            strReturn = strReturn & m_ModulverteilerStufe1.Modulverteiler.Typ & "" & CStr(m_ModulverteilerStufe1.Anzahl) & ""
        End If

        If m_ModulverteilerStufe2 Is Nothing Then
            Return strReturn
        End If

        strReturn = strReturn & m_ModulverteilerStufe2.Modulverteiler.Typ & "" & CStr(m_ModulverteilerStufe2.Anzahl) & ""

        Return strReturn

    End Function

    Public Overloads Function ToStringMehereDaecher() As String

        Dim strReturn As String

        strReturn = String.Empty

        ' Builds the same kind of key as the parameterless ToString, but it also includes the roof
        ' of each terminal.
        If Me.m_arrAnschlussklemmen Is Nothing OrElse Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return strReturn
        End If

        strReturn = strReturn & Me.m_arrAnschlussklemmen.getAnzahlModule(False).ToString("") & ";"

        For Each dataItem As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

            If dataItem Is Nothing Then
                strReturn &= ""
                Continue For
            End If

            ' Each terminal adds its roof (internal wiring index), strings and modules per string, separated by ";" so that
            ' different counts (1 x 18 and 11 x 8) give different keys.
            strReturn = strReturn & ";" & dataItem.InterneVerschaltungsIndex.ToString() & ";" & dataItem.AnzahlStrings.ToString() & ";" & dataItem.AnzahlModuleProString.ToString() & ";"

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

        ' The default -1 means the whole wiring. Module Umpp times the largest modules-per-string
        ' gives the highest string voltage. For example, 30 V with strings of 18 and 8 modules
        ' gives 540 V.
        If p_MPPT = -1 AndAlso Not Me.PVModul Is Nothing Then

            dblReturn = CDbl(Me.PVModul.Umpp_V * Me.m_arrAnschlussklemmen.getMaxAnzahlModuleProString())

        Else

            ' A specific MPPT uses the module assigned to that MPPT and its own
            ' modules-per-string. When PVModul is Nothing, even the default -1 takes this branch.
            dblReturn = CDbl(getPVModulAnMPPT(p_MPPT).Umpp_V * Me.m_arrAnschlussklemmen.getAnzahlModuleProString(p_MPPT))

        End If

        Return dblReturn

    End Function

End Class
