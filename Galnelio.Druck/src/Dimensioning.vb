Imports System.Drawing.Drawing2D

''' <summary>
''' All sizes here are in the same units as the page coordinates the print engine uses. The head
''' sizes are treated as millimetres, so the engine has to draw in millimetres for them to come out
''' right.
''' </summary>
Public Module Dimensioning

    ''' <summary>
    ''' Each value names the direction in which the tip points, not the side of the line it sits on.
    ''' A head at the left end of a line therefore uses ArrowHeadToLeft.
    ''' </summary>
    Public Enum DimensionArrowHeadDirection
        ArrowHeadToLeft
        ArrowHeadToTop
        ArrowHeadToRigth
        ArrowHeadToBottom
    End Enum

    ''' <summary>
    ''' As a module field, this one brush is shared by every call of the short overload in the whole
    ''' application. Changing or disposing it affects all of them.
    ''' </summary>
    Private m_defaultBrushArrowHead As Brush = Brushes.Black
    ''' <summary>
    ''' This pen is also module-wide, so it is shared by every caller in the application.
    ''' </summary>
    Private m_defaultPenArrowHead As New Pen(Color.Black, 0.1)

#Region " --- Sub printDimensionArrowHead --- "

    ''' <summary>At a given position print an arrow in a given direction.</summary>
    ''' <param name="p_printEngine">The print engine to use for the output.</param>
    ''' <param name="p_ptArrowHead">Position of the arrowhead.</param>
    ''' <param name="p_DimensionArrowHeadDirection">Printing direction of arrowhead.</param>
    Public Sub printDimensionArrowHead(ByVal p_printEngine As PrintEngine, ByVal p_ptArrowHead As PointF, ByVal p_DimensionArrowHeadDirection As DimensionArrowHeadDirection)

        ' These sizes must stay equal to the optional defaults of printDimensionArrow so that
        ' single heads and full arrows look alike.
        printDimensionArrowHead(p_printEngine, p_ptArrowHead, p_DimensionArrowHeadDirection, m_defaultBrushArrowHead, 0.6, 2.5)

    End Sub

    ''' <summary>At a given position print an arrow in a given direction.</summary>
    ''' <param name="p_printEngine">The print engine to use for the output.</param>
    ''' <param name="p_ptArrowHead">Position of the arrowhead.</param>
    ''' <param name="p_DimensionArrowHeadDirection">Printing direction of arrowhead.</param>
    ''' <param name="p_brushArrowHead">Brush for arrowhead.</param>
    ''' <param name="p_widthArrowHead_mm">Width of arrowhead.</param>
    ''' <param name="p_lengthArrowHead_mm">Length of arrowhead.</param>
    Public Sub printDimensionArrowHead(ByVal p_printEngine As PrintEngine _
                                     , ByVal p_ptArrowHead As PointF _
                                     , ByVal p_DimensionArrowHeadDirection As DimensionArrowHeadDirection _
                                     , ByVal p_brushArrowHead As Brush _
                                     , ByVal p_widthArrowHead_mm As Single _
                                     , ByVal p_lengthArrowHead_mm As Single _
                                     )

        ' The check comes before the path and region are built, so a missing engine fails before
        ' any drawing object is created.
        If p_printEngine Is Nothing Then Throw New ArgumentNullException("p_printEngine")

        ' The filled head goes through a region built from the closed triangle. The brush fills
        ' its interior, and no outline is added.
        Using gpathArrowHead As GraphicsPath = getGraphicsPathDimensionArrowHead(p_ptArrowHead, p_DimensionArrowHeadDirection, p_widthArrowHead_mm, p_lengthArrowHead_mm)
            Using rgnArrowHead As New Region(gpathArrowHead)
                p_printEngine.doPrintRegion(p_brushArrowHead _
                                          , rgnArrowHead _
                                            )
            End Using
        End Using

    End Sub

    ''' <summary>At a given position print an arrow in a given direction.</summary>
    ''' <param name="p_printEngine">The print engine to use for the output.</param>
    ''' <param name="p_ptArrowHead">Position of the arrowhead.</param>
    ''' <param name="p_DimensionArrowHeadDirection">Printing direction of arrowhead.</param>
    ''' <param name="p_penArrowHead">Pen for arrowhead.</param>
    ''' <param name="p_widthArrowHead_mm">Width of arrowhead.</param>
    ''' <param name="p_lengthArrowHead_mm">Length of arrowhead.</param>
    Public Sub printDimensionArrowHead(ByVal p_printEngine As PrintEngine _
                                     , ByVal p_ptArrowHead As PointF _
                                     , ByVal p_DimensionArrowHeadDirection As DimensionArrowHeadDirection _
                                     , ByVal p_penArrowHead As Pen _
                                     , ByVal p_widthArrowHead_mm As Single _
                                     , ByVal p_lengthArrowHead_mm As Single _
                                     )

        ' The check comes before the path is built, so a missing engine fails before any drawing
        ' object is created.
        If p_printEngine Is Nothing Then Throw New ArgumentNullException("p_printEngine")

        ' The outlined head draws the same triangle with the pen, so the pen width widens the head
        ' on every side beyond the computed points.
        Using gpathArrowHead As GraphicsPath = getGraphicsPathDimensionArrowHead(p_ptArrowHead, p_DimensionArrowHeadDirection, p_widthArrowHead_mm, p_lengthArrowHead_mm)
            p_printEngine.doPrintPolygon(p_penArrowHead _
                                      , gpathArrowHead _
                                        )
        End Using

    End Sub

    ''' <summary>At a given position print an arrow in the given directions.</summary>
    ''' <param name="p_printEngine">The print engine to use for the output.</param>
    ''' <param name="p_penLine">Pen for the line connecting start and end of the arrow.</param>
    ''' <param name="p_ptStart">Start of the line.</param>
    ''' <param name="p_DimensionArrowHeadDirectionStart">Arrowhead at start printing direction.</param>
    ''' <param name="p_ptEnd">End of the line.</param>
    ''' <param name="p_DimensionArrowHeadDirectionEnd">Arrowhead at end printing direction.</param>
    ''' <param name="p_brushArrowHead">Brush for arrowhead.</param>
    ''' <param name="p_widthArrowHead_mm">Width of arrowhead.</param>
    ''' <param name="p_lengthArrowHead_mm">Length of arrowhead.</param>
    Public Sub printDimensionArrow(ByVal p_printEngine As PrintEngine _
                                 , ByVal p_penLine As Pen _
                                 , ByVal p_ptStart As PointF _
                                 , ByVal p_DimensionArrowHeadDirectionStart As DimensionArrowHeadDirection _
                                 , ByVal p_ptEnd As PointF _
                                 , ByVal p_DimensionArrowHeadDirectionEnd As DimensionArrowHeadDirection _
                                 , ByVal p_brushArrowHead As Brush _
                                 , Optional ByVal p_widthArrowHead_mm As Single = 0.6F _
                                 , Optional ByVal p_lengthArrowHead_mm As Single = 2.5F _
                                 )

        '- Linie des Masspfeils einzeichnen
        p_printEngine.doPrintLine(p_penLine, p_ptStart, p_ptEnd)

        '- Pfeilspitze am Anfang zeichnen
        printDimensionArrowHead(p_printEngine, p_ptStart, p_DimensionArrowHeadDirectionStart, p_brushArrowHead, p_widthArrowHead_mm, p_lengthArrowHead_mm)

        '- Pfeilspitze am Ende zeichnen
        printDimensionArrowHead(p_printEngine, p_ptEnd, p_DimensionArrowHeadDirectionEnd, p_brushArrowHead, p_widthArrowHead_mm, p_lengthArrowHead_mm)

    End Sub

    ''' <summary>At a given position print an arrow in the given directions.</summary>
    ''' <param name="p_printEngine">The print engine to use for the output.</param>
    ''' <param name="p_penLine">Pen for the line connecting start and end of the arrow.</param>
    ''' <param name="p_ptStart">Start of the line.</param>
    ''' <param name="p_DimensionArrowHeadDirectionStart">Arrowhead at start printing direction.</param>
    ''' <param name="p_ptEnd">End of the line.</param>
    ''' <param name="p_DimensionArrowHeadDirectionEnd">Arrowhead at end printing direction.</param>
    ''' <param name="p_penArrowHead">Pen for arrowhead.</param>
    ''' <param name="p_widthArrowHead_mm">Width of arrowhead.</param>
    ''' <param name="p_lengthArrowHead_mm">Length of arrowhead.</param>
    Public Sub printDimensionArrow(ByVal p_printEngine As PrintEngine _
                                 , ByVal p_penLine As Pen _
                                 , ByVal p_ptStart As PointF _
                                 , ByVal p_DimensionArrowHeadDirectionStart As DimensionArrowHeadDirection _
                                 , ByVal p_ptEnd As PointF _
                                 , ByVal p_DimensionArrowHeadDirectionEnd As DimensionArrowHeadDirection _
                                 , ByVal p_penArrowHead As Pen _
                                 , Optional ByVal p_widthArrowHead_mm As Single = 0.6F _
                                 , Optional ByVal p_lengthArrowHead_mm As Single = 2.5F _
                                 )

        '- Linie des Masspfeils einzeichnen
        p_printEngine.doPrintLine(p_penLine, p_ptStart, p_ptEnd)

        '- Pfeilspitze am Anfang zeichnen
        printDimensionArrowHead(p_printEngine, p_ptStart, p_DimensionArrowHeadDirectionStart, p_penArrowHead, p_widthArrowHead_mm, p_lengthArrowHead_mm)

        '- Pfeilspitze am Ende zeichnen
        printDimensionArrowHead(p_printEngine, p_ptEnd, p_DimensionArrowHeadDirectionEnd, p_penArrowHead, p_widthArrowHead_mm, p_lengthArrowHead_mm)

    End Sub

#End Region

#Region " --- Private function getGraphicsPathDimensionArrowHead --- "

    ''' <summary>Get GraphicsPath for an arrowhead.</summary>
    ''' <param name="p_ptArrowHead">Coordinates of the arrowhead.</param>
    ''' <param name="p_DimensionArrowHeadDirection">Direction of the arrowhead.</param>
    ''' <param name="p_widthArrowHead_mm">Width of arrowhead.</param>
    ''' <param name="p_lengthArrowHead_mm">Length of arrowhead.</param>
    ''' <returns>Arrowhead path.</returns>
    Private Function getGraphicsPathDimensionArrowHead(ByVal p_ptArrowHead As PointF, ByVal p_DimensionArrowHeadDirection As DimensionArrowHeadDirection _
                                                     , ByVal p_widthArrowHead_mm As Single _
                                                     , ByVal p_lengthArrowHead_mm As Single _
                                                     ) _
                                                     As GraphicsPath

        ' A new path is built on every call and handed to the caller, which decides how it is
        ' drawn.
        Dim gpathDimensionArrowHead As New GraphicsPath

        ' Every case puts the tip exactly on the given point and the base behind it, so the line
        ' end and the arrow tip meet without an offset.
        Select Case p_DimensionArrowHeadDirection
            Case DimensionArrowHeadDirection.ArrowHeadToLeft
                ' The width is applied on both sides of the axis, so the base is twice as wide as
                ' the width argument. With the defaults (width 0.6, length 2.5), a left-pointing
                ' head at (10, 20) gives the points (12.5, 19.4), (10, 20) and (12.5, 20.6). That
                ' is a base 1.2 wide, 2.5 behind the tip.
                gpathDimensionArrowHead.AddPolygon(New PointF() {New PointF(p_ptArrowHead.X + p_lengthArrowHead_mm, p_ptArrowHead.Y - p_widthArrowHead_mm), _
                                                                 New PointF(p_ptArrowHead.X, p_ptArrowHead.Y), _
                                                                 New PointF(p_ptArrowHead.X + p_lengthArrowHead_mm, p_ptArrowHead.Y + p_widthArrowHead_mm) _
                                                                 } _
                                                  )
            Case DimensionArrowHeadDirection.ArrowHeadToTop
                ' The base lies at a larger Y than the tip. This only points upward because Y
                ' grows downward, as in GDI+ page coordinates.
                gpathDimensionArrowHead.AddPolygon(New PointF() {New PointF(p_ptArrowHead.X - p_widthArrowHead_mm, p_ptArrowHead.Y + p_lengthArrowHead_mm), _
                                                                 New PointF(p_ptArrowHead.X, p_ptArrowHead.Y), _
                                                                 New PointF(p_ptArrowHead.X + p_widthArrowHead_mm, p_ptArrowHead.Y + p_lengthArrowHead_mm) _
                                                                 } _
                                                  )
            Case DimensionArrowHeadDirection.ArrowHeadToRigth
                gpathDimensionArrowHead.AddPolygon(New PointF() {New PointF(p_ptArrowHead.X - p_lengthArrowHead_mm, p_ptArrowHead.Y - p_widthArrowHead_mm), _
                                                                 New PointF(p_ptArrowHead.X, p_ptArrowHead.Y), _
                                                                 New PointF(p_ptArrowHead.X - p_lengthArrowHead_mm, p_ptArrowHead.Y + p_widthArrowHead_mm) _
                                                                 } _
                                                  )
            Case DimensionArrowHeadDirection.ArrowHeadToBottom
                ' This mirrors the upward case, with the base at a smaller Y and so above the tip
                ' on the page.
                gpathDimensionArrowHead.AddPolygon(New PointF() {New PointF(p_ptArrowHead.X - p_widthArrowHead_mm, p_ptArrowHead.Y - p_lengthArrowHead_mm), _
                                                                 New PointF(p_ptArrowHead.X, p_ptArrowHead.Y), _
                                                                 New PointF(p_ptArrowHead.X + p_widthArrowHead_mm, p_ptArrowHead.Y - p_lengthArrowHead_mm) _
                                                                 } _
                                                  )
            ' A value outside the enum falls through to here and the method returns an empty path,
            ' so nothing visible is printed.
            Case Else
                Console.WriteLine(0)

        End Select

        Return gpathDimensionArrowHead

    End Function

#End Region

End Module
