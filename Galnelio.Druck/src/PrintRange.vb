''' <summary>
''' Abstract base for one printable range: subclasses supply page-by-page printing, reset,
''' orientation and millimetre margins, while the base holds the shared PrintEngine and a stored
''' page total. init counts pages by resetting the range and calling print until it returns False,
''' advancing the engine's in-range page counter per printed page, so setPrintEngine must come
''' first.
''' </summary>
Public MustInherit Class PrintRange

    Protected m_PrintEngine As PrintEngine
    Private m_TotalPages As Integer
    Public MustOverride Function hasMorePages() As Boolean
    Public MustOverride Function Landscape() As Boolean
    Public MustOverride Sub Border(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)

    Public MustOverride Function print() As Boolean
    Public MustOverride Sub reset()

    Public ReadOnly Property PrintEngine() As PrintEngine
        Get
            PrintEngine = m_PrintEngine
        End Get
    End Property


    Public Overridable Sub setPrintEngine(ByVal p_PrintEngine As PrintEngine)
        m_PrintEngine = p_PrintEngine
    End Sub

    Public ReadOnly Property TotalPages As Integer
        Get
            Return m_TotalPages
        End Get
    End Property
    Public Sub setTotalPages(ByVal p_TotalPages As Integer)
        m_TotalPages = p_TotalPages
    End Sub

    Protected Sub New()

    End Sub
    ''' <summary>
    ''' Returns the count without storing it; callers keep it through setTotalPages. Three True
    ''' results followed by False give 3.
    ''' </summary>
    Public Function init() As Integer
        Dim total As Integer
        Dim b As Boolean
        reset()
        total = 0
        Do
            b = print()
            If b Then
                total += 1
                m_PrintEngine.incrementCurrentPageInRange()
            End If
        Loop Until Not (b)

        Return total
    End Function

    ''' <summary>
    ''' Defaults: left-bottom information is printed, nothing is added, and the text is empty.
    ''' </summary>
    Public Overridable Function shouldPrintInformationOnTheLeftBottom() As Boolean
        Return True
    End Function
    Public Overridable Function addInformationOnTheLeftBottom() As Boolean
        Return False
    End Function
    Public Overridable Function getInformationOnTheLeftBottom() As String
        Return String.Empty
    End Function
End Class
