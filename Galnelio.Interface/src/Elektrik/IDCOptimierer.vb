' Data-sheet contract for a DC optimiser article. It covers input limits, efficiency, output
' limits on their own and in the OPA_mit_SEWR_ group, per-string counts split into single-phase
' and three-phase, and physical size. Every electrical value is a plain Double or Integer, and the
' unit appears only in each property name, so callers must convert units themselves.
Imports Galnelio.Typ

Namespace Elektrik
    Public Interface IDCOptimierer
        Inherits Galnelio.Interface.Object.IObject
        Inherits Galnelio.Interface.Artikel.IArtikel

        Property Eingangleistung_DC_Watt As Double

        Property Eingangspannung_Max_Volt As Double
        Property Betriebsbereich_Mpp_Min_Volt As Double
        Property Betriebsbereich_Mpp_Max_Volt As Double

        Property Eingangstrom_Max_Volt As Double

        Property Verpolungsschutz As Boolean

        Property Wirkungsgrad_Max_Proz As Double
        Property Wirkungsgrad_EU_Proz As Double

        '--------------------------------------- Ausgang
        Property Ausgangsstrom_Max_Ampere As Double
        Property Ausgangbetriebspannung_Min_Volt As Double
        Property Ausgangbetriebspannung_Max_Volt As Double


        '--------------------------------------- Ausgang bei Stacking mit SEWR
        ''' <summary>
        ''' Für die WR stehen Methoden bereit, welche diese Werte berechnen
        ''' </summary>
        ''' <remarks></remarks>
        Property Stringspannung_1Phasig_Max_Volt As Double
        Property Stringspannung_3Phasig_Max_Volt As Double

        Property OPA_mit_SEWR_Ausgangsstrom_Max_Ampere As Double
        Property OPA_mit_SEWR_Ausgangbetriebspannung_Min_Volt As Double
        Property OPA_mit_SEWR_Ausgangbetriebspannung_Max_Volt As Double
        Property OPA_mit_SEWR_Stringspannung_1Phasig_Max_Volt As Double
        Property OPA_mit_SEWR_Stringspannung_3Phasig_Max_Volt As Double

        Property Sicherheit_Ausgangspannung_proDCO_Volt As Double


        ''' <summary>
        ''' Counts of optimisers per string, given as Min/Max pairs for single-phase and three-phase
        ''' connection. Nothing in this contract forces Min to be at most Max.
        ''' </summary>
        Property DCO_pro_Strang_Min_1Phasig As Integer
        Property DCO_pro_Strang_Max_1Phasig As Integer

        Property DCO_pro_Strang_Min_3Phasig As Integer
        Property DCO_pro_Strang_Max_3Phasig As Integer

        ''' <summary>
        ''' Für die WR stehen Methoden bereit, welche diese Werte berechnen
        ''' </summary>
        ''' <remarks></remarks>
        Property Strangleistung_Max_1Phasig As Integer
        Property Strangleistung_Max_3Phasig As Integer

        '----------------- weitere Parameter ----------------
        Property Ausrichtung_Anzahl_Unterschiedlich As Boolean

        ''' <summary>
        ''' Size is in millimetres and weight in grams, both as Double, while Elektrik.IPVModul
        ''' holds its size as Decimal.
        ''' </summary>
        Property Breite_mm As Double
        Property Laenge_mm As Double
        Property Hoehe_mm As Double
        Property Gewicht_g As Double

        ''' <summary>
        ''' This is a list, while IFreischalter and IModulverteiler hold a single Anschluss, so one
        ''' optimiser can offer several DC connector types.
        ''' </summary>
        Property DCAnschlusstypen As List(Of Anschluss)

        Property Schutzklasse As String

        Property SolarEdgeDCOptimizerTyp As SolarEdgeDCOptimizertyp
        Property MaxAnzahlPVModule As Integer

        Property MinPacWechselrichter As Double

    End Interface
End Namespace
