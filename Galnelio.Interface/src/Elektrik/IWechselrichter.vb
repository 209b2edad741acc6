Imports Galnelio.Typ

Namespace Elektrik
    ''' <summary>
    ''' Ein Wechselrichter, wie ihn die Auslegung sieht: Artikeldaten, DC-Eingang je MPP-Tracker,
    ''' AC-Ausgang, Wirkungsgrade und Anschluesse. Leistungen in W bzw. VA, Spannungen in V, Stroeme
    ''' in A, Wirkungsgrade absolut (0,98 = 98 %).
    ''' </summary>
    Public Interface IWechselrichter
        Inherits Galnelio.Interface.Object.ICloneable(Of IWechselrichter)
        Inherits Galnelio.Interface.Artikel.IArtikel

        ''' <summary>
        ''' Anschlussklemmen aller MPP-Tracker zusammen.
        ''' </summary>
        Function getAnzahlAnschlussklemmen() As Integer
        ''' <summary>
        ''' Anschlussklemmen des MPP-Trackers p_IndexMPPTracker (ab 0); 0 fuer einen Tracker, den es nicht gibt.
        ''' </summary>
        Function getAnzahlAnschlussklemmen(ByVal p_IndexMPPTracker As Integer) As Integer
        Function getIdcMax_A() As Decimal
        Function getIdcMax_A(ByVal p_IndexMPPTracker As Integer) As Decimal
        Function getPdcMax_W() As Decimal
        Function getPdcMax_W(ByVal p_IndexMPPTracker As Integer) As Decimal

        Property Type As String
        Property Category As String
        Property ProductFamilyName As String
        Property StandardCableLossDCAbsolute As Decimal
        Property StandardCableLossACAbsolute As Decimal
        Property StandardTensionCableLossAbsolute As Decimal

        '--------------------------------------- DC-Eingang
        Property PpvMin_W As Decimal
        Property PpvOpt_W As Decimal
        Property PpvMax_W As Decimal
        Property Uein1Max_V As Decimal
        Property Uein2Max_V As Decimal
        Property UBetriebMax_V As Decimal
        Property UdcMax_V As Decimal
        Property UmppMin_V As Decimal
        Property UmppMax_V As Decimal
        Property UStartMin As Decimal
        Property IdcNenn_A As Decimal
        Property PdcNenn_W As Decimal
        Property PdcMaxProMpp_W As Decimal
        ReadOnly Property AnzahlMppTracker As Integer
        Property ListMPPTracker As List(Of IMPPTracker)
        Property TypDCAnschluss As Anschluss
        Property minEingangsquerschnitt_qmm As Decimal
        Property maxEingangsquerschnitt_qmm As Decimal
        Property DCFreischalter As Boolean
        Property istStrangWechselrichter As Boolean
        Property multiplikatorFuerMaxSystemSpannungPVM As Decimal

        '--------------------------------------- AC-Ausgang
        Property UacNenn_V As Decimal
        Property UacMax_V As Decimal
        Property UacMin_V As Decimal
        Property PacMax_VA As Decimal
        Property PacNenn_VA As Decimal
        Property ACFrequenz_Hz As Decimal
        Property ACFrequenz2_Hz As Decimal
        Property AnzahlEinspeisePhasen As Integer
        Property AnzahlAnzuschliessenderPhasen As Integer
        Property minAusgangsquerschnitt_qmm As Decimal
        Property maxAusgangsquerschnitt_qmm As Decimal
        ''' <summary>
        ''' Wirkleistung je cos phi; Nothing, wenn der Wechselrichter keine Tabelle hat.
        ''' </summary>
        Property CosPhiZuWirkleistung As Dictionary(Of Double, Double)
        ''' <summary>
        ''' Der eingestellte Verschiebungsfaktor cos phi.
        ''' </summary>
        Property CosPhi As Double

        '--------------------------------------- Leistungen und Wirkungsgrad
        Property PeinspeisungAb_W As Decimal
        Property Pstandby_W As Decimal
        Property PeigenverbrauchBeiBetrieb_W As Decimal
        ''' <summary>
        ''' Bezugsleistung fuer das Leistungsverhaeltnis (Generator- zu Wechselrichterleistung).
        ''' </summary>
        Property BezugsleistungLV_W As Decimal
        Property EtaMax_Absolute As Decimal
        Property EtaEuro_Absolute As Decimal
        Property EtaP5_Absolute As Decimal
        Property EtaP10_Absolute As Decimal
        Property EtaP20_Absolute As Decimal
        Property EtaP30_Absolute As Decimal
        Property EtaP50_Absolute As Decimal
        Property EtaP100_Absolute As Decimal

        '--------------------------------------- weitere Daten
        Property WechselrichterTechnologie As WechselrichterTechnologie
        Property WechselrichterTechnologieMS As WechselrichterTechnologie
        Property SchutzartIP As Integer
        ''' <summary>
        ''' False fuer einen abgekuendigten Wechselrichter.
        ''' </summary>
        Property IstAktuell As Boolean

        ''' <summary>
        ''' Zwei Punkte (X = Leistungsverhaeltnis in %, Y = hoechste Strang-MPP-Spannung in V) der Geraden,
        ''' auf der die Auslegung die zulaessige MPP-Spannung interpoliert; alle 0 = keine Gerade.
        ''' </summary>
        ReadOnly Property LvUmppMaxX1 As Double
        ReadOnly Property LvUmppMaxY1 As Double
        ReadOnly Property LvUmppMaxX2 As Double
        ReadOnly Property LvUmppMaxY2 As Double
        ''' <summary>
        ''' Artikelnummern der PV-Speicher, die mit dem Wechselrichter kombiniert werden koennen.
        ''' </summary>
        ReadOnly Property KombinierbarePvSpeicher As List(Of String)

    End Interface
End Namespace
