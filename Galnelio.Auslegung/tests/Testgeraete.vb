Imports Galnelio.Typ
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Artikel
Imports Galnelio.Interface.Object
Imports System.Xml
Imports System.Xml.Serialization

' Test devices: an inverter, its MPP trackers and a PV module with the values of typical datasheets.
' Only what the design reads is filled; temperatures follow the linear datasheet coefficients.

Public Class TestWechselrichter
    Inherits TestArtikel
    Implements IWechselrichter
    Implements ICloneable(Of IWechselrichter)
    ''' <summary>
    ''' Sums the terminal counts of all trackers; with no trackers the sum over the empty list is 0.
    ''' Example: trackers with 2 and 2 terminals give 4.
    ''' </summary>
    Public Function getAnzahlAnschlussklemmen() As Integer Implements IWechselrichter.getAnzahlAnschlussklemmen
        Return ListMPPTracker.Sum(Function(t) t.AnzahlAnschlussklemmen)
    End Function
    Public Function getAnzahlAnschlussklemmen(ByVal p_IndexMPPTracker As Integer) As Integer Implements IWechselrichter.getAnzahlAnschlussklemmen
        ' Indexes at or past the end give 0 instead of throwing; a negative index reaches the list
        ' indexer, which throws ArgumentOutOfRangeException.
        Return If(p_IndexMPPTracker < ListMPPTracker.Count, ListMPPTracker(p_IndexMPPTracker).AnzahlAnschlussklemmen, 0)
    End Function
    Public Function getIdcMax_A() As Decimal Implements IWechselrichter.getIdcMax_A
        ' The inverter-wide current limit is the sum over its trackers, e.g. 20 A and 8 A give 28
        ' A.
        Return ListMPPTracker.Sum(Function(t) t.IdcMax_A)
    End Function
    Public Function getIdcMax_A(ByVal p_IndexMPPTracker As Integer) As Decimal Implements IWechselrichter.getIdcMax_A
        ' Same range rule as the terminal count: a tracker index past the end has a limit of 0 A.
        Return If(p_IndexMPPTracker < ListMPPTracker.Count, ListMPPTracker(p_IndexMPPTracker).IdcMax_A, 0D)
    End Function
    Public Function getPdcMax_W() As Decimal Implements IWechselrichter.getPdcMax_W
        ' Sum of the trackers' DC power limits, 0 with no trackers.
        Return ListMPPTracker.Sum(Function(t) t.PdcMax_W)
    End Function
    Public Function getPdcMax_W(ByVal p_IndexMPPTracker As Integer) As Decimal Implements IWechselrichter.getPdcMax_W
        ' An index past the end gives 0 W.
        Return If(p_IndexMPPTracker < ListMPPTracker.Count, ListMPPTracker(p_IndexMPPTracker).PdcMax_W, 0D)
    End Function
    ''' <summary>
    ''' The following datasheet values are plain auto-properties with no checks; unless the factory
    ''' or a test sets them, they stay 0, False or Nothing.
    ''' </summary>
    Public Property Type As String Implements IWechselrichter.Type
    Public Property Category As String Implements IWechselrichter.Category
    Public Property ProductFamilyName As String Implements IWechselrichter.ProductFamilyName
    Public Property StandardCableLossDCAbsolute As Decimal Implements IWechselrichter.StandardCableLossDCAbsolute
    Public Property StandardCableLossACAbsolute As Decimal Implements IWechselrichter.StandardCableLossACAbsolute
    Public Property StandardTensionCableLossAbsolute As Decimal Implements IWechselrichter.StandardTensionCableLossAbsolute
    Public Property PpvMin_W As Decimal Implements IWechselrichter.PpvMin_W
    Public Property PpvOpt_W As Decimal Implements IWechselrichter.PpvOpt_W
    Public Property PpvMax_W As Decimal Implements IWechselrichter.PpvMax_W
    Public Property Uein1Max_V As Decimal Implements IWechselrichter.Uein1Max_V
    Public Property Uein2Max_V As Decimal Implements IWechselrichter.Uein2Max_V
    Public Property UBetriebMax_V As Decimal Implements IWechselrichter.UBetriebMax_V
    Public Property UdcMax_V As Decimal Implements IWechselrichter.UdcMax_V
    Public Property UmppMin_V As Decimal Implements IWechselrichter.UmppMin_V
    Public Property UmppMax_V As Decimal Implements IWechselrichter.UmppMax_V
    Public Property UStartMin As Decimal Implements IWechselrichter.UStartMin
    Public Property IdcNenn_A As Decimal Implements IWechselrichter.IdcNenn_A
    Public Property PdcNenn_W As Decimal Implements IWechselrichter.PdcNenn_W
    Public Property PdcMaxProMpp_W As Decimal Implements IWechselrichter.PdcMaxProMpp_W
    ''' <summary>
    ''' Derived from ListMPPTracker on each read, so the tracker count can never disagree with the
    ''' list.
    ''' </summary>
    Public ReadOnly Property AnzahlMppTracker As Integer Implements IWechselrichter.AnzahlMppTracker
        Get
            Return ListMPPTracker.Count
        End Get
    End Property
    ''' <summary>
    ''' Each instance starts with its own empty list, so an inverter created with New has zero
    ''' trackers, zero terminals and zero limits until trackers are added.
    ''' </summary>
    Public Property ListMPPTracker As List(Of IMPPTracker) = New List(Of IMPPTracker) Implements IWechselrichter.ListMPPTracker
    Public Property TypDCAnschluss As Anschluss Implements IWechselrichter.TypDCAnschluss
    Public Property minEingangsquerschnitt_qmm As Decimal Implements IWechselrichter.minEingangsquerschnitt_qmm
    Public Property maxEingangsquerschnitt_qmm As Decimal Implements IWechselrichter.maxEingangsquerschnitt_qmm
    Public Property DCFreischalter As Boolean Implements IWechselrichter.DCFreischalter
    Public Property istStrangWechselrichter As Boolean Implements IWechselrichter.istStrangWechselrichter
    Public Property multiplikatorFuerMaxSystemSpannungPVM As Decimal Implements IWechselrichter.multiplikatorFuerMaxSystemSpannungPVM
    Public Property UacNenn_V As Decimal Implements IWechselrichter.UacNenn_V
    Public Property UacMax_V As Decimal Implements IWechselrichter.UacMax_V
    Public Property UacMin_V As Decimal Implements IWechselrichter.UacMin_V
    Public Property PacMax_VA As Decimal Implements IWechselrichter.PacMax_VA
    Public Property PacNenn_VA As Decimal Implements IWechselrichter.PacNenn_VA
    Public Property ACFrequenz_Hz As Decimal Implements IWechselrichter.ACFrequenz_Hz
    Public Property ACFrequenz2_Hz As Decimal Implements IWechselrichter.ACFrequenz2_Hz
    ''' <summary>
    ''' The connection-plan tests overwrite this after construction to model one-, two- and
    ''' three-phase feed-in.
    ''' </summary>
    Public Property AnzahlEinspeisePhasen As Integer Implements IWechselrichter.AnzahlEinspeisePhasen
    Public Property AnzahlAnzuschliessenderPhasen As Integer Implements IWechselrichter.AnzahlAnzuschliessenderPhasen
    Public Property minAusgangsquerschnitt_qmm As Decimal Implements IWechselrichter.minAusgangsquerschnitt_qmm
    Public Property maxAusgangsquerschnitt_qmm As Decimal Implements IWechselrichter.maxAusgangsquerschnitt_qmm
    ''' <summary>
    ''' Has no default table; it stays Nothing unless set.
    ''' </summary>
    Public Property CosPhiZuWirkleistung As Dictionary(Of Double, Double) Implements IWechselrichter.CosPhiZuWirkleistung
    ''' <summary>
    ''' Defaults to 1 rather than the Double default of 0.
    ''' </summary>
    Public Property CosPhi As Double = 1 Implements IWechselrichter.CosPhi
    Public Property PeinspeisungAb_W As Decimal Implements IWechselrichter.PeinspeisungAb_W
    Public Property Pstandby_W As Decimal Implements IWechselrichter.Pstandby_W
    Public Property PeigenverbrauchBeiBetrieb_W As Decimal Implements IWechselrichter.PeigenverbrauchBeiBetrieb_W
    Public Property BezugsleistungLV_W As Decimal Implements IWechselrichter.BezugsleistungLV_W
    Public Property EtaMax_Absolute As Decimal Implements IWechselrichter.EtaMax_Absolute
    Public Property EtaEuro_Absolute As Decimal Implements IWechselrichter.EtaEuro_Absolute
    Public Property EtaP5_Absolute As Decimal Implements IWechselrichter.EtaP5_Absolute
    Public Property EtaP10_Absolute As Decimal Implements IWechselrichter.EtaP10_Absolute
    Public Property EtaP20_Absolute As Decimal Implements IWechselrichter.EtaP20_Absolute
    Public Property EtaP30_Absolute As Decimal Implements IWechselrichter.EtaP30_Absolute
    Public Property EtaP50_Absolute As Decimal Implements IWechselrichter.EtaP50_Absolute
    Public Property EtaP100_Absolute As Decimal Implements IWechselrichter.EtaP100_Absolute
    Public Property WechselrichterTechnologie As WechselrichterTechnologie Implements IWechselrichter.WechselrichterTechnologie
    Public Property WechselrichterTechnologieMS As WechselrichterTechnologie Implements IWechselrichter.WechselrichterTechnologieMS
    Public Property SchutzartIP As Integer Implements IWechselrichter.SchutzartIP
    Public Property IstAktuell As Boolean Implements IWechselrichter.IstAktuell
    ''' <summary>
    ''' In Visual Basic, Nothing returned as a Double is 0.0, so this and the next three curve
    ''' points always read as 0.
    ''' </summary>
    Public ReadOnly Property LvUmppMaxX1 As Double Implements IWechselrichter.LvUmppMaxX1
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property LvUmppMaxY1 As Double Implements IWechselrichter.LvUmppMaxY1
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property LvUmppMaxX2 As Double Implements IWechselrichter.LvUmppMaxX2
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property LvUmppMaxY2 As Double Implements IWechselrichter.LvUmppMaxY2
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns a null reference rather than an empty list.
    ''' </summary>
    Public ReadOnly Property KombinierbarePvSpeicher As List(Of String) Implements IWechselrichter.KombinierbarePvSpeicher
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Backing value for Typ; unlike the other test articles, the inverter's Typ is Nothing until
    ''' this is set, and not the article number.
    ''' </summary>
    Public Property TypText As String
    Public Overrides ReadOnly Property Typ As String
        Get
            Return TypText
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies fields shallowly, so the clone shares the original's ListMPPTracker
    ''' and its tracker objects: changing a tracker's IdcMax_A through the clone changes it for the
    ''' original too.
    ''' </summary>
    Public Function Clone() As IWechselrichter Implements ICloneable(Of IWechselrichter).Clone
        Return DirectCast(Me.MemberwiseClone(), IWechselrichter)
    End Function
End Class

''' <summary>
''' Holds one tracker's limits with no logic of its own; it does not derive from TestArtikel, so it
''' has no article number and no XML methods.
''' </summary>
Public Class TestMPPTracker
    Implements IMPPTracker
    ''' <summary>
    ''' Summed by TestWechselrichter.getAnzahlAnschlussklemmen; a tracker left at 0 adds no
    ''' terminals.
    ''' </summary>
    Public Property AnzahlAnschlussklemmen As Integer Implements IMPPTracker.AnzahlAnschlussklemmen
    ''' <summary>
    ''' The per-tracker current limit that the indexed getIdcMax_A returns and the parameterless one
    ''' adds up.
    ''' </summary>
    Public Property IdcMax_A As Decimal Implements IMPPTracker.IdcMax_A
    Public Property IscMax_A As Decimal Implements IMPPTracker.IscMax_A
    Public Property PdcMax_W As Decimal Implements IMPPTracker.PdcMax_W
    Public Property UmppMinSymetrisch_V As Decimal Implements IMPPTracker.UmppMinSymetrisch_V
    Public Property UmppMinAssymetrisch_V As Decimal Implements IMPPTracker.UmppMinAssymetrisch_V
    Public Property ImppMaxSymetrisch_A As Decimal Implements IMPPTracker.ImppMaxSymetrisch_A
    Public Property ImppMaxAssymetrisch_A As Decimal Implements IMPPTracker.ImppMaxAssymetrisch_A
    Public Property MinAnzahlStrings As Integer Implements IMPPTracker.MinAnzahlStrings
    ''' <summary>
    ''' Stays Nothing unless set; no default curve is given.
    ''' </summary>
    Public Property SpannungsAbhaenigerWirkungsgrad As List(Of System.Drawing.PointF) Implements IMPPTracker.SpannungsAbhaenigerWirkungsgrad
End Class

Public Class TestPVModul
    Inherits TestArtikel
    Implements IPVModul
    Implements ICloneable(Of IPVModul)
    Public Property Zelltechnologie As Galnelio.Typ.Zellen Implements IPVModul.Zelltechnologie
    Public Property Zellenmaterial As Galnelio.Typ.Zellenmaterial Implements IPVModul.Zellenmaterial
    Public Property TypDCAnschluss As Galnelio.Typ.Anschluss Implements IPVModul.TypDCAnschluss
    ''' <summary>
    ''' Returned unchanged by calcETA_absolut, so this single value stands for every operating
    ''' point.
    ''' </summary>
    Public Property ETA_STC_absolut As Decimal Implements IPVModul.ETA_STC_absolut
    Public Property TK_Uoc_VproK As Decimal Implements IPVModul.TK_Uoc_VproK
    Public Property TK_Umpp_VproK As Decimal Implements IPVModul.TK_Umpp_VproK
    Public Property TK_Isc_AproK As Decimal Implements IPVModul.TK_Isc_AproK
    Public Property TK_Impp_AproK As Decimal Implements IPVModul.TK_Impp_AproK
    Public Property TK_Pmpp_WproK As Decimal Implements IPVModul.TK_Pmpp_WproK
    Public Property Uoc_V As Decimal Implements IPVModul.Uoc_V
    Public Property Isc_A As Decimal Implements IPVModul.Isc_A
    Public Property Umpp_V As Decimal Implements IPVModul.Umpp_V
    Public Property Impp_A As Decimal Implements IPVModul.Impp_A
    Public Property Uoc_Initial_V As Decimal Implements IPVModul.Uoc_Initial_V
    Public Property Isc_Initial_A As Decimal Implements IPVModul.Isc_Initial_A
    Public Property Umpp_Initial_V As Decimal Implements IPVModul.Umpp_Initial_V
    Public Property Impp_Initial_A As Decimal Implements IPVModul.Impp_Initial_A
    Public Property TK_Initial_Uoc_VproK As Decimal Implements IPVModul.TK_Initial_Uoc_VproK
    Public Property TK_Initial_Umpp_VproK As Decimal Implements IPVModul.TK_Initial_Umpp_VproK
    Public Property TK_Initial_Isc_AproK As Decimal Implements IPVModul.TK_Initial_Isc_AproK
    Public Property TK_Initial_Impp_AproK As Decimal Implements IPVModul.TK_Initial_Impp_AproK
    Public Property TK_Initial_Pmpp_WproK As Decimal Implements IPVModul.TK_Initial_Pmpp_WproK
    Public Property Pmpp_W As Decimal Implements IPVModul.Pmpp_W
    Public Property UmaxSystem_V As Decimal Implements IPVModul.UmaxSystem_V
    Public Property ZellenInReihe As Integer Implements IPVModul.ZellenInReihe
    Public Property Egap As Decimal Implements IPVModul.Egap
    Public Property Breite_mm As Decimal Implements IPVModul.Breite_mm
    Public Property Laenge_mm As Decimal Implements IPVModul.Laenge_mm
    ''' <summary>
    ''' Converts the two edge lengths from mm to m2 by dividing by one million, e.g. 1000 x 1700 mm
    ''' gives 1.7 m2.
    ''' </summary>
    Public ReadOnly Property Flaeche_qm As Decimal Implements IPVModul.Flaeche_qm
        Get
            Return Breite_mm * Laenge_mm / 1000000D
        End Get
    End Property
    ''' <summary>
    ''' Ignores temperature and irradiance and always returns the STC efficiency.
    ''' </summary>
    Public Function calcETA_absolut(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal) As Decimal Implements IPVModul.calcETA_absolut
        Return ETA_STC_absolut
    End Function
    ''' <summary>
    ''' The MPP current moves linearly with temperature away from 25 degC and in proportion to
    ''' irradiance over 1000 W/m2. Example: 9 A, 0.005 A/K, 45 degC and 800 W/m2 give (9 + 0.1) x
    ''' 0.8 = 7.28 A. The initial-value flag is ignored.
    ''' </summary>
    Public Function getIMpp_A(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal Implements IPVModul.getIMpp_A
        Return (Impp_A + TK_Impp_AproK * (p_temperatur_C - 25D)) * p_einstrahlung_WProQm / 1000D
    End Function
    Public Function getIsc_A(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal Implements IPVModul.getIsc_A
        ' Same linear model for the short-circuit current; at 25 degC and 1000 W/m2 it returns
        ' Isc_A itself.
        Return (Isc_A + TK_Isc_AproK * (p_temperatur_C - 25D)) * p_einstrahlung_WProQm / 1000D
    End Function
    Public Function getIph_A(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal) As Decimal Implements IPVModul.getIph_A
        ' The photo current is taken equal to the short-circuit current at the same conditions.
        Return getIsc_A(p_temperatur_C, p_einstrahlung_WProQm)
    End Function
    Public Function getdiodenfaktor_n() As Decimal Implements IPVModul.getdiodenfaktor_n
        ' A fixed diode factor; the next three return zero for the temperature coefficient C0, the
        ' series resistance and the saturation current, whatever the inputs.
        Return 1.2D
    End Function
    Public Function gettemperaturkoef_C0() As Decimal Implements IPVModul.gettemperaturkoef_C0
        Return 0D
    End Function
    Public Function getserienwiderstand_Rs() As Decimal Implements IPVModul.getserienwiderstand_Rs
        Return 0D
    End Function
    Public Function getI0_A(ByVal p_temperatur_K As Decimal) As Decimal Implements IPVModul.getI0_A
        Return 0D
    End Function
    Public Function getUmpp_V(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal Implements IPVModul.getUmpp_V
        ' Irradiance does not enter the MPP voltage, only temperature. Example: 30 V and -0.1 V/K
        ' at -10 degC give 30 + (-0.1) x (-35) = 33.5 V, so cold raises the voltage when the
        ' coefficient is negative.
        Return Umpp_V + TK_Umpp_VproK * (p_temperatur_C - 25D)
    End Function
    Public Function getUoc_V(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, Optional ByVal p_VerwendeInitialwerte As Boolean = False) As Decimal Implements IPVModul.getUoc_V
        ' Open-circuit voltage under the same linear rule; at 25 degC it is exactly Uoc_V, and
        ' irradiance is ignored.
        Return Uoc_V + TK_Uoc_VproK * (p_temperatur_C - 25D)
    End Function
    Public Function getUmpp_V(ByVal p_temperatur_C As Decimal, ByVal p_einstrahlung_WProQm As Decimal, ByVal p_VerwendeInitialwerte As Boolean, ByVal p_TKFuerBerechnung As Decimal) As Decimal Implements IPVModul.getUmpp_V
        ' Uses the passed coefficient in place of TK_Umpp_VproK; the initial-value flag is ignored
        ' here as well.
        Return Umpp_V + p_TKFuerBerechnung * (p_temperatur_C - 25D)
    End Function

    Public Property TypText As String
    ''' <summary>
    ''' As for the inverter, Typ returns TypText, which is Nothing until set.
    ''' </summary>
    Public Overrides ReadOnly Property Typ As String
        Get
            Return TypText
        End Get
    End Property

    Public Function Clone() As IPVModul Implements ICloneable(Of IPVModul).Clone
        Return DirectCast(Me.MemberwiseClone(), IPVModul)
    End Function
End Class

''' <summary>A plug or socket article; it keeps its article number in the project file.</summary>
Public Class TestVerbinder
    Inherits TestArtikel
    Implements IVerbindung
    Public Property DCAnschluss As Galnelio.Typ.Anschluss Implements IVerbindung.DCAnschluss
    Public Property BuchseStecker As Galnelio.Typ.Stecker Implements IVerbindung.BuchseStecker
    Public Property minQuerschnitt_qmm As Single Implements IVerbindung.minQuerschnitt_qmm
    Public Property maxQuerschnitt_qmm As Single Implements IVerbindung.maxQuerschnitt_qmm
    ''' <summary>
    ''' Equal when the other object is a TestVerbinder, or derives from it, with the same article
    ''' number, so a fresh instance with that number counts as the same connector; Visual Basic
    ''' string comparison treats Nothing and "" as equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return TypeOf obj Is TestVerbinder AndAlso DirectCast(obj, TestVerbinder).Artikelnummer = Artikelnummer
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Nothing maps to "" before hashing, which keeps equal connectors, including the Nothing
        ' and "" pair, on the same hash.
        Return If(Artikelnummer, "").GetHashCode()
    End Function
End Class

''' <summary>A PV storage (battery) with datasheet-like values.</summary>
Public Class TestSpeicher
    Inherits TestArtikel
    Implements IPvSpeicher
    ''' <summary>
    ''' The description is the article number itself.
    ''' </summary>
    Public ReadOnly Property Bezeichnung As String Implements IPvSpeicher.Bezeichnung
        Get
            Return Artikelnummer
        End Get
    End Property
    Public Property Kapatzitaet_Wh As Double Implements IPvSpeicher.Kapatzitaet_Wh
    Public Property Entladung_bis_Wh As Double Implements IPvSpeicher.Entladung_bis_Wh
    ''' <summary>
    ''' Charge and discharge efficiencies default to 0.95 and both continuous powers to 3000 W, so a
    ''' battery set up with only a capacity still has nonzero values for these.
    ''' </summary>
    Public Property WirkungsgradLadenAbsolut As Double = 0.95 Implements IPvSpeicher.WirkungsgradLadenAbsolut
    Public Property WirkungsgradEntLadenAbsolut As Double = 0.95 Implements IPvSpeicher.WirkungsgradEntLadenAbsolut
    Public Property LeistungLadenDauer_W As Double = 3000 Implements IPvSpeicher.LeistungLadenDauer_W
    Public Property LeistungEntLadenDauer_W As Double = 3000 Implements IPvSpeicher.LeistungEntLadenDauer_W
    Public Property EntladeSchwelle_W As Double Implements IPvSpeicher.EntladeSchwelle_W
    Public Property TeilZyklenBisZwangsladung As Integer Implements IPvSpeicher.TeilZyklenBisZwangsladung
    Public Property TageBisZwangsladung As Integer Implements IPvSpeicher.TageBisZwangsladung
    Public Property VorladungMoeglich As Boolean Implements IPvSpeicher.VorladungMoeglich
    ''' <summary>
    ''' Defaults to True; the other flags and counts default to False and 0.
    ''' </summary>
    Public Property Netzparallel As Boolean = True Implements IPvSpeicher.Netzparallel
    Public Property Berechnungssystem As Integer Implements IPvSpeicher.Berechnungssystem
    ''' <summary>
    ''' Skip consumes the whole element, start and end tags and any content, so the reader stops at
    ''' whatever follows, and the battery's values, article number included, are not restored.
    ''' </summary>
    Public Overrides Sub ReadXml(ByVal reader As XmlReader)
        reader.Skip()
    End Sub
    ''' <summary>
    ''' Writes no content, so the caller's element for this battery stays empty in the file.
    ''' </summary>
    Public Overrides Sub WriteXml(ByVal writer As XmlWriter)
    End Sub
End Class

''' <summary>The article part all test devices share: article number, maker, type, and the article number in the project file.</summary>
''' <summary>A DC optimizer with datasheet-like values.</summary>
Public Class TestDCOptimierer
    Inherits TestArtikel
    Implements IDCOptimierer
    ''' <summary>
    ''' Plain values with no logic; in the shown tests only the article number inherited from
    ''' TestArtikel is set.
    ''' </summary>
    Public Property Eingangleistung_DC_Watt As Double Implements IDCOptimierer.Eingangleistung_DC_Watt
    Public Property Eingangspannung_Max_Volt As Double Implements IDCOptimierer.Eingangspannung_Max_Volt
    Public Property Betriebsbereich_Mpp_Min_Volt As Double Implements IDCOptimierer.Betriebsbereich_Mpp_Min_Volt
    Public Property Betriebsbereich_Mpp_Max_Volt As Double Implements IDCOptimierer.Betriebsbereich_Mpp_Max_Volt
    Public Property Eingangstrom_Max_Volt As Double Implements IDCOptimierer.Eingangstrom_Max_Volt
    Public Property Verpolungsschutz As Boolean Implements IDCOptimierer.Verpolungsschutz
    Public Property Wirkungsgrad_Max_Proz As Double Implements IDCOptimierer.Wirkungsgrad_Max_Proz
    Public Property Wirkungsgrad_EU_Proz As Double Implements IDCOptimierer.Wirkungsgrad_EU_Proz
    Public Property Ausgangsstrom_Max_Ampere As Double Implements IDCOptimierer.Ausgangsstrom_Max_Ampere
    Public Property Ausgangbetriebspannung_Min_Volt As Double Implements IDCOptimierer.Ausgangbetriebspannung_Min_Volt
    Public Property Ausgangbetriebspannung_Max_Volt As Double Implements IDCOptimierer.Ausgangbetriebspannung_Max_Volt
    Public Property Stringspannung_1Phasig_Max_Volt As Double Implements IDCOptimierer.Stringspannung_1Phasig_Max_Volt
    Public Property Stringspannung_3Phasig_Max_Volt As Double Implements IDCOptimierer.Stringspannung_3Phasig_Max_Volt
    Public Property OPA_mit_SEWR_Ausgangsstrom_Max_Ampere As Double Implements IDCOptimierer.OPA_mit_SEWR_Ausgangsstrom_Max_Ampere
    Public Property OPA_mit_SEWR_Ausgangbetriebspannung_Min_Volt As Double Implements IDCOptimierer.OPA_mit_SEWR_Ausgangbetriebspannung_Min_Volt
    Public Property OPA_mit_SEWR_Ausgangbetriebspannung_Max_Volt As Double Implements IDCOptimierer.OPA_mit_SEWR_Ausgangbetriebspannung_Max_Volt
    Public Property OPA_mit_SEWR_Stringspannung_1Phasig_Max_Volt As Double Implements IDCOptimierer.OPA_mit_SEWR_Stringspannung_1Phasig_Max_Volt
    Public Property OPA_mit_SEWR_Stringspannung_3Phasig_Max_Volt As Double Implements IDCOptimierer.OPA_mit_SEWR_Stringspannung_3Phasig_Max_Volt
    Public Property Sicherheit_Ausgangspannung_proDCO_Volt As Double Implements IDCOptimierer.Sicherheit_Ausgangspannung_proDCO_Volt
    Public Property DCO_pro_Strang_Min_1Phasig As Integer Implements IDCOptimierer.DCO_pro_Strang_Min_1Phasig
    Public Property DCO_pro_Strang_Max_1Phasig As Integer Implements IDCOptimierer.DCO_pro_Strang_Max_1Phasig
    Public Property DCO_pro_Strang_Min_3Phasig As Integer Implements IDCOptimierer.DCO_pro_Strang_Min_3Phasig
    Public Property DCO_pro_Strang_Max_3Phasig As Integer Implements IDCOptimierer.DCO_pro_Strang_Max_3Phasig
    Public Property Strangleistung_Max_1Phasig As Integer Implements IDCOptimierer.Strangleistung_Max_1Phasig
    Public Property Strangleistung_Max_3Phasig As Integer Implements IDCOptimierer.Strangleistung_Max_3Phasig
    Public Property Ausrichtung_Anzahl_Unterschiedlich As Boolean Implements IDCOptimierer.Ausrichtung_Anzahl_Unterschiedlich
    Public Property Breite_mm As Double Implements IDCOptimierer.Breite_mm
    Public Property Laenge_mm As Double Implements IDCOptimierer.Laenge_mm
    Public Property Hoehe_mm As Double Implements IDCOptimierer.Hoehe_mm
    Public Property Gewicht_g As Double Implements IDCOptimierer.Gewicht_g
    Public Property DCAnschlusstypen As List(Of Anschluss) Implements IDCOptimierer.DCAnschlusstypen
    Public Property Schutzklasse As String Implements IDCOptimierer.Schutzklasse
    Public Property SolarEdgeDCOptimizerTyp As SolarEdgeDCOptimizertyp Implements IDCOptimierer.SolarEdgeDCOptimizerTyp
    Public Property MaxAnzahlPVModule As Integer Implements IDCOptimierer.MaxAnzahlPVModule
    Public Property MinPacWechselrichter As Double Implements IDCOptimierer.MinPacWechselrichter
End Class

''' <summary>
''' Shared base of the test articles, supplying the article identity and a minimal XML form that
''' stores only the article number.
''' </summary>
Public MustInherit Class TestArtikel
    Implements IArtikel
    ''' <summary>
    ''' Used as the default Typ, as TestSpeicher's description and as the equality key of
    ''' TestVerbinder.
    ''' </summary>
    Public Property Artikelnummer As String Implements IArtikel.Artikelnummer
    Public Property Hersteller As String Implements IArtikel.Hersteller
    ''' <summary>
    ''' Overridable: the inverter and the module return their TypText instead.
    ''' </summary>
    Public Overridable ReadOnly Property Typ As String Implements IArtikel.Typ
        Get
            Return Artikelnummer
        End Get
    End Property
    Public Property Einheit As Unit Implements IArtikel.Einheit
    ''' <summary>
    ''' Returns the runtime type, e.g. TestPVModul for a module, never TestArtikel itself, since the
    ''' class is MustInherit.
    ''' </summary>
    Public Function gettyp() As Type Implements IArtikel.gettyp
        Return Me.GetType()
    End Function
    ''' <summary>
    ''' Always reports False, whatever the reader holds.
    ''' </summary>
    Public Function ReadXmlSelect(ByVal p_Reader As XmlReader) As Boolean Implements IObject.ReadXmlSelect
        Return False
    End Function
    ''' <summary>
    ''' A shallow MemberwiseClone of the runtime type, returned as Object.
    ''' </summary>
    Public Function Copy() As Object Implements IObject.Copy
        Return Me.MemberwiseClone()
    End Function
    ''' <summary>
    ''' Nothing, as IXmlSerializable.GetSchema is expected to return.
    ''' </summary>
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function
    ''' <summary>
    ''' Expects the wrapper element with Artikelnummer as its first child: ReadStartElement steps
    ''' into the wrapper, ReadElementString reads that child and throws XmlException if the next
    ''' element has another name, and ReadEndElement leaves the wrapper, throwing if other children
    ''' follow.
    ''' </summary>
    Public Overridable Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        reader.ReadStartElement()
        Artikelnummer = reader.ReadElementString("Artikelnummer")
        reader.ReadEndElement()
    End Sub
    ''' <summary>
    ''' Writes only the article number; maker, unit and all datasheet values are not stored, so
    ''' ReadXml can restore nothing else.
    ''' </summary>
    Public Overridable Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteElementString("Artikelnummer", Artikelnummer)
    End Sub
End Class
