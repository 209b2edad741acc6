' Result of one string-wiring combination. It exposes a read-only list of IVerschaltung entries
' and a string count, ways to group, expand and remove entries, and evaluations of phase
' imbalance, storage presence, generator area, power ratio, yield and performance ratio.
Imports System.Xml.Serialization
Imports Galnelio.Interface.Object

Namespace Strangverschaltung
    Namespace Kombination
        Public Interface IData

            ReadOnly Property Verschaltungen() As List(Of Galnelio.Interface.Strangverschaltung.IVerschaltung)

            ReadOnly Property AnzahlStraenge As Integer

            ''' <summary>
            ''' Fasst gleiche Verschaltungen zu einer mit Haeufigkeit zusammen; ExpandiereVerschaltungsliste
            ''' macht daraus wieder eine Verschaltung je Wechselrichter.
            ''' </summary>
            Sub gruppieren()
            Sub ExpandiereVerschaltungsliste()
            ''' <summary>
            ''' Two index-based removal methods exist. An index read before gruppieren or
            ''' ExpandiereVerschaltungsliste may point to a different entry afterwards, since both
            ''' change how many entries the list holds.
            ''' </summary>
            Sub removeVerschaltung(ByVal p_ToDeleteVerschaltungIndex As Integer)
            Sub loescheVerschaltungByIndex(ByVal p_Index As Integer)

            Function PhasenschieflastEingehalten(ByVal p_GrenzeSchieflast_W As Double) As Boolean
            Function hatPvSpeicher() As Boolean

            ''' <summary>
            ''' p_Neuberechnen defaults to False on the area, ratio and yield getters.
            ''' getPerformanceRatio_Prozent takes no such parameter.
            ''' </summary>
            Function getGeneratorFlaeche_qm(Optional ByVal p_Neuberechnen As Boolean = False) As Double
            ''' <summary>
            ''' In both ratio getters p_VerschiebungsFaktor defaults to 1.0, and
            ''' p_IstStrangWechsleichterBeachten must always be passed.
            ''' </summary>
            Function getLeistungsverhaeltnis_prozent(ByVal p_IstStrangWechsleichterBeachten As Boolean, Optional ByVal p_Neuberechnen As Boolean = False, Optional ByVal p_VerschiebungsFaktor As Double = 1.0) As Double
            Function getLeistungsverhaeltnisDynamisch_prozent(ByVal p_IstStrangWechsleichterBeachten As Boolean, Optional ByVal p_Neuberechnen As Boolean = False, Optional ByVal p_VerschiebungsFaktor As Double = 1.0) As Double
            Function getGesamtErtrag_kWh(Optional ByVal p_Neuberechnen As Boolean = False) As Double
            Function getPerformanceRatio_Prozent() As Double

        End Interface

    End Namespace
End Namespace
