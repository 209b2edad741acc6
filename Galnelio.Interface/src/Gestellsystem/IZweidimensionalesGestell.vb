Namespace Gestellsystem
    ''' <summary>
    ''' Extends the one-dimensional rack system with a second fixing direction, which has its own
    ''' cantilever, rail width and maximum fixing spacing.
    ''' </summary>
    Public Interface IZweidimensionalesGestell
        Inherits IEindimensionalesGestellsystem


        ''' <summary>
        '''Der maximale Befestigungsmittelabstand, unter Berücksichtigung des DK_Abstand
        ''' </summary>
        ''' <param name="p_MaxDKAbstand_m"></param>
        Default Overloads ReadOnly Property MaximalerBefestigungsMittelabstandZweiteDimension_m(ByVal p_Hochkant As Boolean, ByVal p_MaxDKAbstand_m As Decimal, ByVal p_DK_Vertikal As Boolean) As Decimal


        ''' <summary>
        '''Der maximale Befestigungsmittelabstand, falls es keinen Dachkantenabstand innerhalb dieses GestellFeldes gibt
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Overloads ReadOnly Property MaximalerBefestigungsMittelabstandZweiteDimension_m(ByVal p_Hochkant As Boolean) As Decimal


        ''' <summary>
        ''' gibt den zweiten Kragarm des Gestells an
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property KragarmZweidimensional_m() As Decimal

        ''' <summary>
        ''' Rail width in metres for the second dimension; SchienenbreiteEindimensional_m holds the
        ''' first.
        ''' </summary>
        ReadOnly Property SchienenbreiteZweindimensional_m() As Decimal


    End Interface

End Namespace
