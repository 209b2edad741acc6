Imports Galnelio.Typ

''' <summary>
''' Vorgaben aus den Normen für Kabel und Spannungsfall.
''' </summary>
Public Module NormVorgaben

    ''' <summary>
    ''' Zulässiger Spannungsfall der Hauptleitung in Prozent nach der übertragenen Leistung
    ''' (bis 100 kVA 0,5 %, bis 250 kVA 1 %, bis 400 kVA 1,25 %, darüber 1,5 %).
    ''' </summary>
    Public Function getMaximaleSpannungsabfall_prozent(p_Leistung_VA As Decimal) As Decimal
        If p_Leistung_VA <= 100000D Then Return 0.5D
        If p_Leistung_VA <= 250000D Then Return 1D
        If p_Leistung_VA <= 400000D Then Return 1.25D
        Return 1.5D
    End Function

    ' Strombelastbarkeit von Kupferleitungen mit PVC-Isolierung, drei belastete Adern, 30 °C,
    ' je Normquerschnitt (Konstanten.c_KabelQuerschnittStufen) und Verlegeart.
    Private ReadOnly c_InWaermegedaemmterWand As Decimal() = {13.5D, 18D, 24D, 31D, 42D, 56D, 73D, 89D, 108D, 136D, 164D, 188D}
    Private ReadOnly c_ImRohrAufDerWand As Decimal() = {15.5D, 21D, 28D, 36D, 50D, 68D, 89D, 110D, 134D, 171D, 207D, 239D}
    Private ReadOnly c_AufDerWand As Decimal() = {17.5D, 24D, 32D, 41D, 57D, 76D, 96D, 119D, 144D, 184D, 223D, 259D}
    Private ReadOnly c_InLuft As Decimal() = {18.5D, 25D, 34D, 43D, 60D, 80D, 101D, 126D, 153D, 196D, 238D, 276D}

    ' Aluminium trägt bei gleichem Querschnitt etwa 78 % des Stroms von Kupfer.
    Private Const c_FaktorAluminium As Decimal = 0.78D

    ''' <summary>
    ''' Strombelastbarkeit in A für Material, Verlegeart und Querschnitt. Zwischen zwei
    ''' Normquerschnitten gilt der kleinere; unter dem kleinsten Querschnitt 0.
    ''' </summary>
    Public Function getStrombelastbarkeit_A(p_Kabelmaterial As Kabelmaterial, p_Verlegeart As KabelVerlegeart, p_Querschnitt_qmm As Decimal) As Decimal
        Dim tabelle As Decimal()
        If KabelVerlegeart.Equals(p_Verlegeart, KabelVerlegeart.INWAERMEGEDAEMMTERWAND) Then
            tabelle = c_InWaermegedaemmterWand
        ElseIf KabelVerlegeart.Equals(p_Verlegeart, KabelVerlegeart.AUFPUTZ) Then
            tabelle = c_AufDerWand
        ElseIf KabelVerlegeart.Equals(p_Verlegeart, KabelVerlegeart.INLUFT) Then
            tabelle = c_InLuft
        Else
            tabelle = c_ImRohrAufDerWand
        End If

        Dim strom As Decimal = 0D
        For i As Integer = 0 To Konstanten.c_KabelQuerschnittStufen.Length - 1
            If Konstanten.c_KabelQuerschnittStufen(i) <= p_Querschnitt_qmm Then strom = tabelle(i)
        Next
        If Kabelmaterial.Equals(p_Kabelmaterial, Kabelmaterial.ALUMINIUM) Then strom *= c_FaktorAluminium
        Return strom
    End Function

End Module
