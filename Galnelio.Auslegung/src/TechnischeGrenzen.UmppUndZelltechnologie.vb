' Computes a PV module's MPP voltage at a given irradiance and temperature by choosing the voltage
' and temperature coefficient that fit the design variant, then passing everything to the
' Berechnung.Elektrik module model. The nominal MPP voltage and coefficients come from the class
' field m_PVModul, while cell count, open-circuit voltage, currents and material come from the
' module passed in. getZellTechnologie maps that module's cell material onto the calculation
' library's technology enum.
Imports Galnelio.Auslegung.Enum
Imports Galnelio.Berechnung.Elektrik.Simulation
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Typ
Partial Public Class TechnischeGrenzen
#Region "Methoden"
    Private Function getUMPP(ByVal p_AuslegungsVariante As AuslegungsVariante, _
                             ByVal p_InitialwerteVerwenden As Boolean, _
                             ByVal p_Einstrahlung_W_pro_qm As Double, _
                             ByVal p_Temperatur As Double, _
                             ByVal p_PVModul As IPVModul) As Double
        Dim Umpp_V As Double
        Dim TK_V_proK As Double
        Dim anzZellen As Integer
        Umpp_V = CType(Me.m_PVModul.Umpp_V, Double)
        TK_V_proK = CType(Me.m_PVModul.TK_Umpp_VproK, Double)
        ' For Tripower, initial values replace the nominal MPP voltage and coefficient only when
        ' requested and nonzero, since zero is treated as not set.
        If p_AuslegungsVariante = AuslegungsVariante.Tripower Then
            If p_InitialwerteVerwenden Then
                If Me.m_PVModul.TK_Initial_Umpp_VproK <> 0 Then
                    TK_V_proK = CType(Me.m_PVModul.TK_Initial_Umpp_VproK, Double)
                End If
                If Me.m_PVModul.Umpp_Initial_V <> 0 Then
                    Umpp_V = CType(Me.m_PVModul.Umpp_Initial_V, Double)
                End If
            End If
        ElseIf p_AuslegungsVariante = AuslegungsVariante.SputnikMTSerie OrElse _
               p_AuslegungsVariante = AuslegungsVariante.SputnikStandard OrElse _
               p_AuslegungsVariante = AuslegungsVariante.SputnikMTSerieSymmetrisch Then
            ' Sputnik variants switch to the open-circuit coefficient if it is nonzero, and its
            ' initial value overrides that when requested; the nominal MPP voltage is kept.
            If Me.m_PVModul.TK_Uoc_VproK <> 0 Then
                TK_V_proK = CType(Me.m_PVModul.TK_Uoc_VproK, Double)
            End If
            If p_InitialwerteVerwenden Then
                If Me.m_PVModul.TK_Initial_Uoc_VproK <> 0 Then
                    TK_V_proK = CType(Me.m_PVModul.TK_Initial_Uoc_VproK, Double)
                End If
            End If
        End If

        anzZellen = p_PVModul.ZellenInReihe
        ' Without a positive series cell count, it is estimated at 0.6 V per cell, rounded up: Uoc
        ' 38 V gives 38/0.6 = 63.3, so 64 cells.
        If anzZellen <= 0 Then
            anzZellen = CInt(Math.Ceiling(CType(p_PVModul.Uoc_V, Double) / 0.6))
        End If

        ' Inputs are converted to Decimal for the library call and the result back to Double; the
        ' trailing literals are fixed arguments, identical on every call.
        Return CType(Global.Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(CType(p_Temperatur, Decimal), CType(p_Einstrahlung_W_pro_qm, Decimal), _
                                 Me.getZellTechnologie(p_PVModul.Zellenmaterial), anzZellen, _
                                 p_PVModul.Uoc_V, CType(Umpp_V, Decimal), p_PVModul.Isc_A, p_PVModul.Impp_A, _
                                 p_PVModul.TK_Impp_AproK, CType(TK_V_proK, Decimal), _
                                 10000D, 0.00000000000000000018D, 0.0000000000000000001602D, _
                                 298.15D, 273.15D, 25D, 1000D, 0.00000000000000000000001381D), Double)
    End Function
    Private Function getZellTechnologie(ByVal p_Zelltechnologie As Typ.Zellenmaterial) As Celltechnology
        If p_Zelltechnologie = Zellenmaterial.SILIZIUM Then Return Celltechnology.Silicium
        If p_Zelltechnologie = Zellenmaterial.CIS Then Return Celltechnology.CIS
        ' AUK maps to undefined, and any other material falls through to other.
        If p_Zelltechnologie = Zellenmaterial.AUK Then Return Celltechnology.undefined
        Return Celltechnology.other
    End Function
#End Region
End Class
