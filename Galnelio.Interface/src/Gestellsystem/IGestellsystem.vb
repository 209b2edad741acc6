Imports Galnelio.Interface.BillOfMaterials
Imports System.Reflection

Namespace Gestellsystem


    ''' <summary>
    ''' This structure is passed ByVal to platziereModule, so the callee works on a copy and changes
    ''' to its fields do not reach the caller.
    ''' </summary>
    Public Structure addModuleParameter

        ''' <summary>
        ''' Module liegend oder Stehend 
        ''' </summary>
        ''' <remarks></remarks>
        Public ModulMontageHochkant As Boolean
        ''' <summary>
        ''' Komplett Voll
        ''' </summary>
        Public DachVoll As Boolean
        ''' <summary>
        ''' Speziifiziert die Anzahl der Module, welche zur Verfügung stehen
        ''' </summary>
        ''' <remarks></remarks>
        Public AnzModul As Integer
        ''' <summary>
        ''' An welcher Seite des Bereichs soll die Modulverlegung begonnen werden
        ''' </summary>
        ''' <remarks>Wenn Nothing, dann die Untere Linke Ecke</remarks>
        Public StartPosition As Galnelio.Dachzeichnung.Typ.StartPosition
        ''' <summary>
        ''' Der Platzierte Bereich des Moduls (in MilliMeter). Dieser Bereich schränkt das Platzieren der Module ein.
        ''' </summary>
        Public Bereich As System.Drawing.RectangleF

        ''' <summary>
        ''' Die Startkoordinate, an welcher Begonnen, wird mit der Kraftsvektorverlegung. Von dieser Koordinate, kommt man in die StartRichtungs Richtung.
        ''' </summary>
        ''' <remarks></remarks>
        Public StartKoordinate_mm As System.Drawing.Point

        ''' <summary>
        ''' These offsets are Single centimetres, while Bereich and StartKoordinate_mm are
        ''' millimetres, so convert before mixing them, e.g. 12.5 cm = 125 mm.
        ''' </summary>
        Public LinkeUntereGeneratoreckeVonObenLinksX_cm As Single
        Public LinkeUntereGeneratoreckeVonObenLinksY_cm As Single

        ''' <summary>
        ''' Like every field of a new structure, Spalten, Reihen and AnzModul start at 0 unless the
        ''' caller sets them.
        ''' </summary>
        Public Spalten As Integer
        Public Reihen As Integer

    End Structure

    ''' <summary>
    ''' Spacing, effective module size and tip-to-tip distance take p_Hochkant, so read every value
    ''' for the same orientation the modules are mounted in. HorizontalAbstand_m is the Default
    ''' property, so gestell(True) on a variable of this type reads it.
    ''' </summary>
    Public Interface IGestellsystem
        Inherits Galnelio.Interface.Object.IObject

        ''' <summary>
        '''      HorizontalAbstand_m
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default ReadOnly Property HorizontalAbstand_m(ByVal p_Hochkant As Boolean) As Decimal

        ''' <summary>
        '''      VertikalAbstand_m
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property VertikalAbstand_m(ByVal p_Hochkant As Boolean) As Decimal

        'kann in das Interface übertragen werden, sofern die Liste der Dachformen auch ein eigenes ding wird.
        '''Prüft ob Qermontage Möglich ist
        ReadOnly Property QuermontageMoeglich(ByVal p_Dachkonstruktion As Galnelio.Typ.Dachkonstruktion) As Boolean

        '''Prüft ob Hochkantmontage Möglich ist
        ReadOnly Property HochkantmontageMoeglich(ByVal p_Dachkonstruktion As Galnelio.Typ.Dachkonstruktion) As Boolean

        ''' <summary>
        ''' gibt eine listen aller Artikel auf welche für das Gestell benötigt werden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function getStueckliste(ByVal p_Dachzeichung As Object) As List(Of Galnelio.Interface.BillOfMaterials.IBillOfMaterialsItem)


        ''' <summary>
        '''      Die Größe der Schraubköpfe
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Befestigungsmittelabmessung_m() As System.Drawing.SizeF

        ''' <summary>
        '''      ModulAbmessungEffektiv_m
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property ModulAbmessungEffektiv_m(ByVal p_Hochkant As Boolean) As System.Drawing.SizeF

        ''' <summary>
        '''      Der effektiv für dieses Gestell benötigte Neigungswinkel
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Aufstaenderungswinkel_Grad() As Decimal

        ''' <summary>
        '''      MinimaleDimension
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property MinimaleFelddimension_m() As System.Drawing.SizeF

        ''' <summary>
        '''      Gibt die Maximale Höhe und Breite Zurück
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property MaximaleFelddimension_m() As System.Drawing.SizeF

        ''' <summary>
        '''      Der Mindestabstand der Befestigungsmittel (Was beim Dach nicht Verwendbar ist muss entsprechend abgezogen werden.)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property MindestBefestigungsmittelabstandHorizontal_m() As Decimal

        ''' <summary>
        '''      Der Mindestabstand der Befestigungsmittel (Was beim Dach nicht Verwendbar ist muss entsprechend abgezogen werden.)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property MindestBefestigungsmittelabstandVertikal_m() As Decimal

        ''' <summary>
        ''' Unlike the members around it, this name has no unit suffix.
        ''' </summary>
        ReadOnly Property AbstandModulspitzeZuModulspitze(ByVal p_Hochkant As Boolean) As Decimal

        ''' <summary>
        ''' p_RoofElemente is ByRef here, so the implementation may replace the caller's object.
        ''' addModul takes its roof elements ByVal and cannot do this.
        ''' </summary>
        Function platziereModule(ByVal p_AddModulparameter As addModuleParameter, ByRef p_RoofElemente As Object) As Boolean

        ''' <summary>
        '''      Addiert neue Module an der Gewünschten Seite (entspricht AddModule)
        ''' </summary>
        ''' <param name="p_richtung"></param>
        ''' <param name="p_anZahlAnzubauenderModule"></param>
        ''' <remarks></remarks>
        Function addModul(ByVal p_richtung As Galnelio.Typ.Richtung, ByVal p_anZahlAnzubauenderModule As Integer, ByVal roofElemente As Object) As Boolean

        ''' <summary>
        ''' Das Modulfeld
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IModulfeld() As Galnelio.Interface.Statik.IModulfeld

    End Interface


End Namespace
