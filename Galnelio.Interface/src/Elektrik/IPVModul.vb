' Electrical model of a PV module. It holds two sets of data-sheet values, current and Initial,
' each with its own temperature coefficients, plus methods that return currents, voltages and
' efficiency for a given temperature and irradiance. Every quantity is Decimal. The module is also
' an IArtikel, and its Clone returns this same interface.
Imports Galnelio.Typ

Namespace Elektrik
    Public Interface IPVModul
        Inherits Galnelio.Interface.Object.ICloneable(Of IPVModul)
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property Zelltechnologie As Galnelio.Typ.Zellen
        Property Zellenmaterial As Galnelio.Typ.Zellenmaterial
        Property TypDCAnschluss As Galnelio.Typ.Anschluss

        Property ETA_STC_absolut As Decimal

        Property TK_Uoc_VproK As Decimal
        Property TK_Umpp_VproK As Decimal
        Property TK_Isc_AproK As Decimal
        Property TK_Impp_AproK As Decimal
        Property TK_Pmpp_WproK As Decimal

        Property Uoc_V As Decimal
        Property Isc_A As Decimal
        Property Umpp_V As Decimal
        Property Impp_A As Decimal

        Property Uoc_Initial_V As Decimal
        Property Isc_Initial_A As Decimal
        Property Umpp_Initial_V As Decimal
        Property Impp_Initial_A As Decimal

        Property TK_Initial_Uoc_VproK As Decimal
        Property TK_Initial_Umpp_VproK As Decimal
        Property TK_Initial_Isc_AproK As Decimal
        Property TK_Initial_Impp_AproK As Decimal
        Property TK_Initial_Pmpp_WproK As Decimal

        Property Pmpp_W As Decimal
        Property UmaxSystem_V As Decimal
        Property ZellenInReihe As Integer
        Property Egap As Decimal

        Property Breite_mm As Decimal
        Property Laenge_mm As Decimal
        ReadOnly Property Flaeche_qm As Decimal

        Function calcETA_absolut(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal) As Decimal
        ''' <summary>
        ''' The optional flag defaults to False, so a call that passes only temperature and
        ''' irradiance uses the non-initial variant. The same holds for getIsc_A, getUmpp_V and
        ''' getUoc_V.
        ''' </summary>
        Function getIMpp_A(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal
        Function getIsc_A(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal
        Function getIph_A(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal) As Decimal
        Function getdiodenfaktor_n() As Decimal
        Function gettemperaturkoef_C0() As Decimal
        Function getserienwiderstand_Rs() As Decimal
        ''' <summary>
        ''' This is the only temperature parameter with a _K suffix, while the other methods take
        ''' _C. A caller feeding one value to both kinds must convert it first.
        ''' </summary>
        Function getI0_A(ByVal p_temperatur_K As Decimal) As Decimal
        Function getUmpp_V(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal
        Function getUoc_V(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal
        ''' <summary>
        ''' In this getUmpp_V overload the flag is required and the caller supplies
        ''' p_TKFuerBerechnung. A call with three arguments binds to the optional-flag overload
        ''' above, never to this one.
        ''' </summary>
        Function getUmpp_V(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, ByVal p_VerwendeInitialwerte As Boolean, ByVal p_TKFuerBerechnung As Decimal) As Decimal

    End Interface
End Namespace
