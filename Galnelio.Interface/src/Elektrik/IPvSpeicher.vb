Namespace Elektrik
    ''' <summary>
    ''' Ein PV-Speicher (Batterie), wie ihn die Akku-Auswahl der Kombinationen sieht. Energien in Wh,
    ''' Wirkungsgrade absolut (0,95 = 95 %).
    ''' </summary>
    Public Interface IPvSpeicher
        Inherits Galnelio.Interface.Artikel.IArtikel

        ReadOnly Property Bezeichnung As String

        ''' <summary>
        ''' Nennkapazitaet des Speichers.
        ''' </summary>
        Property Kapatzitaet_Wh As Double
        ''' <summary>
        ''' Energie, bis zu der der Speicher entladen wird; nutzbar ist Kapatzitaet_Wh - Entladung_bis_Wh.
        ''' </summary>
        Property Entladung_bis_Wh As Double
        Property WirkungsgradLadenAbsolut As Double
        Property WirkungsgradEntLadenAbsolut As Double
        ''' <summary>
        ''' Dauerleistung beim Laden und Entladen.
        ''' </summary>
        Property LeistungLadenDauer_W As Double
        Property LeistungEntLadenDauer_W As Double
        Property EntladeSchwelle_W As Double
        Property TeilZyklenBisZwangsladung As Integer
        Property TageBisZwangsladung As Integer
        Property VorladungMoeglich As Boolean
        Property Netzparallel As Boolean
        Property Berechnungssystem As Integer

    End Interface
End Namespace
