' Prints a sample sheet of brushes as a sequence of pages: one solid brush, every distinct hatch
' style, then four linear gradient directions, each drawn as a labelled square cell. The cells
' flow left to right and wrap into rows. print draws one page per call through druckeBrushes,
' which returns whether anything is left. The section, hatch style and gradient reached are kept
' in fields, so each call continues where the previous page stopped. reset must run before the
' first print, otherwise nothing is drawn.
Imports System.Linq

Public Class PrintRangeBrushes
    Inherits PrintRange

    ''' <summary>
    ''' True while pages remain; set by reset, replaced by each druckeBrushes result and reported by
    ''' hasMorePages.
    ''' </summary>
    Private m_Drucken As Boolean
    ''' <summary>
    ''' Current section: 1 solid, 2 hatch styles, 3 gradients, and any other value ends printing. It
    ''' survives between pages.
    ''' </summary>
    Private m_aktuellerBrush As Integer
    ''' <summary>
    ''' Hatch style that did not fit on the previous page; only read while m_neueSeite is True.
    ''' </summary>
    Private m_lastHS As System.Drawing.Drawing2D.HatchStyle
    ''' <summary>
    ''' In the hatch section it marks that a page broke and drawing resumes at m_lastHS. In the
    ''' gradient section it is set and cleared within the same call.
    ''' </summary>
    Private m_neueSeite As Boolean
    Private m_color1 As System.Drawing.Color
    Private m_color2 As System.Drawing.Color
    ''' <summary>
    ''' Next gradient mode, 1 to 4; 5 means all four are drawn.
    ''' </summary>
    Private m_aktualGradient As Integer
    Private m_font As System.Drawing.Font

    ''' <summary>
    ''' Schrift der Beschriftungen und die beiden Farben der Muster (Vorder-/Hintergrund, Verlauf von/bis)
    ''' </summary>
    Public Sub New()
        m_font = New System.Drawing.Font("Arial", 6)
        m_color1 = System.Drawing.Color.Black
        m_color2 = System.Drawing.Color.White
    End Sub

    Public ReadOnly Property PrintEngine() As PrintEngine
        Get
            Return m_PrintEngine
        End Get
    End Property


    Public Overrides Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
        PrintEngine.DefaultBorder_mm(r_borderLeft_mm, r_borderTop_mm, r_borderRight_mm, r_borderBottom_mm)
    End Sub


    Public Overrides Function hasMorePages() As Boolean
        Return m_Drucken
    End Function

    Public Overrides Function Landscape() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns True when a page was drawn; m_Drucken then tells whether another page follows.
    ''' </summary>
    Public Overrides Function print() As Boolean
        If m_Drucken = True Then
            m_Drucken = druckeBrushes(PrintEngine.PrintingArea)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Restarts at the solid brush and the first gradient. Needed before each print run because
    ''' m_Drucken starts False.
    ''' </summary>
    Public Overrides Sub reset()
        m_Drucken = True
        m_aktuellerBrush = 1
        m_lastHS = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal
        m_neueSeite = False
        m_aktualGradient = 1
    End Sub

    ''' <summary>
    ''' Always starts at the top-left of the printing area and works through the sections until a
    ''' row no longer fits (returns True) or every section is done (returns False).
    ''' </summary>
    Private Function druckeBrushes(ByVal p_printingArea As System.Drawing.RectangleF) As Boolean
        Dim bPrinting As Boolean
        Dim x As Decimal
        Dim y As Decimal
        Dim dx As Decimal
        Dim dy As Decimal
        Dim brush As System.Drawing.Brush

        Dim size As Decimal

        Dim r As System.Drawing.RectangleF
        Dim hs As System.Drawing.Drawing2D.HatchStyle

        x = p_printingArea.Left
        y = p_printingArea.Top

        ' Cells are 20 by 20 with a 10 gap, so the pitch is 30. A label starts at y+dy+1 and is 9
        ' high, ending at y+30, exactly filling the gap. A row therefore fits only when y + 30 <=
        ' Bottom.
        dx = 20
        dy = dx
        size = 10

        bPrinting = True

        Do

            Select Case m_aktuellerBrush
                Case 1
                    brush = New System.Drawing.SolidBrush(m_color1)

                    ' SOLID BRUSH
                    PrintEngine.doPrintRectangle(brush, x, y, dx, dy)

                    PrintEngine.doPrintText("SolidBrush", m_font, New System.Drawing.RectangleF(x, y + dy + 1, dx, 9), Galnelio.Druck.PrintEngine.Alignment.LeftTop)
                    brush.Dispose()

                    m_aktuellerBrush = m_aktuellerBrush + 1

                    x += dx + size

                    ' Checked after drawing. The section has already advanced, so a page break
                    ' here starts the next page with the hatch styles.
                    If x >= p_printingArea.Right Then
                        y += dy + size
                        x = p_printingArea.Left

                        If y + dy + size > p_printingArea.Bottom Then
                            Return bPrinting
                        End If
                    End If

                Case 2
                    ' GetValues yields one entry per name, and HatchStyle has aliases that share a
                    ' value, so Distinct keeps a pattern from being drawn twice.
                    For Each hs In System.Enum.GetValues(GetType(System.Drawing.Drawing2D.HatchStyle)).Cast(Of System.Drawing.Drawing2D.HatchStyle)().Distinct()
                        ' After a page break, styles already printed are skipped until the saved
                        ' one comes up again.
                        If m_neueSeite = True Then
                            If hs <> m_lastHS Then
                                Continue For
                            End If

                            ' das aktuelle Element noch einmal zeichnen
                            m_neueSeite = False
                        End If

                        ' The wrap check comes before drawing, so the style that did not fit is
                        ' saved and becomes the first one drawn on the next page.
                        If x >= p_printingArea.Right Then
                            y += dy + size
                            x = p_printingArea.Left

                            If y + dy + size > p_printingArea.Bottom Then
                                m_lastHS = hs
                                m_neueSeite = True
                                bPrinting = True
                                Return bPrinting
                            End If
                        End If

                        brush = New System.Drawing.Drawing2D.HatchBrush(hs, m_color1, m_color2)

                        ' HATCH BRUSH
                        PrintEngine.doPrintRectangle(brush, x, y, dx, dy)

                        PrintEngine.doPrintText(hs.ToString(), m_font, New System.Drawing.RectangleF(x, y + dy + 1, dx, 9), Galnelio.Druck.PrintEngine.Alignment.LeftTop)
                        brush.Dispose()

                        x += dx + size

                    Next

                    m_aktuellerBrush = m_aktuellerBrush + 1

                Case 3
                    ' r follows the current cell so that each gradient spans exactly the square it
                    ' fills.
                    r = New System.Drawing.RectangleF(x, y, dx, dy)

                    ' Resumes with whichever gradient was pending when the previous page ended.
                    Do While m_aktualGradient < 5

                        If x >= p_printingArea.Right Then
                            y += dy + size
                            x = p_printingArea.Left
                            r.X = x
                            r.Y = y

                            ' Exit Do leaves only this While loop. m_neueSeite then makes the
                            ' check below return True without advancing the section, so the
                            ' pending gradient opens the next page.
                            If y + dy + size > p_printingArea.Bottom Then
                                y = p_printingArea.Top
                                bPrinting = True
                                m_neueSeite = True
                                Exit Do
                            End If
                        End If

                        Select Case m_aktualGradient
                            Case 1
                                brush = New System.Drawing.Drawing2D.LinearGradientBrush(r, m_color1, m_color2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                                PrintEngine.doPrintRectangle(brush, r)
                                PrintEngine.doPrintText("LinearGradient", m_font, New System.Drawing.RectangleF(x, y + dy + 1, dx, 9), Galnelio.Druck.PrintEngine.Alignment.LeftTop)
                                brush.Dispose()
                                x += dx + size
                                r.X = x
                                m_aktualGradient += 1
                            Case 2
                                brush = New System.Drawing.Drawing2D.LinearGradientBrush(r, m_color1, m_color2, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
                                PrintEngine.doPrintRectangle(brush, r)
                                PrintEngine.doPrintText("LinearGradient Horizontal", m_font, New System.Drawing.RectangleF(x, y + dy + 1, dx, 9), Galnelio.Druck.PrintEngine.Alignment.LeftTop)
                                brush.Dispose()
                                x += dx + size
                                r.X = x
                                m_aktualGradient += 1
                            Case 3
                                brush = New System.Drawing.Drawing2D.LinearGradientBrush(r, m_color1, m_color2, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
                                PrintEngine.doPrintRectangle(brush, r)
                                PrintEngine.doPrintText("LinearGradient BackwardDiagonal", m_font, New System.Drawing.RectangleF(x, y + dy + 1, dx, 9), Galnelio.Druck.PrintEngine.Alignment.LeftTop)
                                brush.Dispose()
                                x += dx + size
                                r.X = x
                                m_aktualGradient += 1
                            ' x is not advanced because no further cell follows in this section.
                            Case 4
                                brush = New System.Drawing.Drawing2D.LinearGradientBrush(r, m_color1, m_color2, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                                PrintEngine.doPrintRectangle(brush, r)
                                PrintEngine.doPrintText("LinearGradient ForwardDiagonal", m_font, New System.Drawing.RectangleF(x, y + dy + 1, dx, 9), Galnelio.Druck.PrintEngine.Alignment.LeftTop)
                                brush.Dispose()
                                m_aktualGradient += 1
                        End Select

                    Loop

                    If m_neueSeite = True Then
                        m_neueSeite = False
                        Return bPrinting
                    End If

                    m_aktuellerBrush = m_aktuellerBrush + 1

                ' Reached with value 4 after the gradients. Returning False makes print set
                ' m_Drucken to False, which ends the run.
                Case Else
                    bPrinting = False
                    Exit Do
            End Select

        Loop

        Return bPrinting

    End Function
End Class
