Namespace Gestellsystem
    ''' <summary>
    ''' Adds the first fixing direction to the rack system. IZweidimensionalesGestell builds the
    ''' second direction on top of this.
    ''' </summary>
    Public Interface IEindimensionalesGestellsystem
        Inherits IGestellsystem

        ReadOnly Property KragarmEindimensional_m() As Decimal

        ''' <summary>
        '''      MaximalerBefestigungsMittelabstandErsteDimension_m
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Overloads ReadOnly Property MaximalerBefestigungsMittelabstandErsteDimension_m(ByVal p_Hochkant As Boolean, ByVal p_MaxDKAbstand_m As Decimal, ByVal p_DK_Vertikal As Boolean) As Decimal


        ''' <summary>
        ''' Overload without an edge distance. The three-argument form also takes the largest edge
        ''' distance and whether it runs vertically.
        ''' </summary>
        Default Overloads ReadOnly Property MaximalerBefestigungsMittelabstandErsteDimension_m(ByVal p_Hochkant As Boolean) As Decimal

        ''' <summary>
        '''      Der Mininmal Mögliche abstand der Endklemme von unten nach oben
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property EndklemmAbstand_m() As Decimal

        ''' <summary>
        '''      Toleranzwert beim Messen des Montagemittelabstandes Für das Pulley-system ist es dementsprechend höher
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Toleranz_m() As Decimal

        ReadOnly Property MaximaleSchienenlaenge_m() As Decimal

        ''' <summary>
        ''' This is a count per square metre, so for a given area: 0.8 per m² on 25 m² gives 20.
        ''' </summary>
        ReadOnly Property HakenProQm() As Decimal

        ReadOnly Property SchienenbreiteEindimensional_m() As Decimal
    End Interface


End Namespace
