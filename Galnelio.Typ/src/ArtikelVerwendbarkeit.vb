''' <summary>
''' Wofuer ein Artikel verwendet werden darf.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (ARTIKELVERWENDBARKEIT_...).
''' </summary>
<Serializable()>
Public Class ArtikelVerwendbarkeit
    Inherits Base

    ''' <summary>
    ''' Leaves TextKey Nothing until XML deserialization sets it via Base.ReadXml, which also trims
    ''' surrounding whitespace from the element text.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Any string is accepted; only an exact, case-sensitive match of the key makes the value equal
    ''' to one of the shared ones below.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each access returns a new object, so checks must use = rather than Is:
    ''' ArtikelVerwendbarkeit.GESPERRT = ArtikelVerwendbarkeit.GESPERRT is True, the Is test False.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As ArtikelVerwendbarkeit
        Get
            Return New ArtikelVerwendbarkeit("ARTIKELVERWENDBARKEIT_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property ALLGEMEIN As ArtikelVerwendbarkeit
        Get
            Return New ArtikelVerwendbarkeit("ARTIKELVERWENDBARKEIT_ALLGEMEIN")
        End Get
    End Property

    Public Shared ReadOnly Property NUR_AUSLEGUNG As ArtikelVerwendbarkeit
        Get
            Return New ArtikelVerwendbarkeit("ARTIKELVERWENDBARKEIT_NUR_AUSLEGUNG")
        End Get
    End Property

    Public Shared ReadOnly Property NUR_STUECKLISTE As ArtikelVerwendbarkeit
        Get
            Return New ArtikelVerwendbarkeit("ARTIKELVERWENDBARKEIT_NUR_STUECKLISTE")
        End Get
    End Property

    Public Shared ReadOnly Property GESPERRT As ArtikelVerwendbarkeit
        Get
            Return New ArtikelVerwendbarkeit("ARTIKELVERWENDBARKEIT_GESPERRT")
        End Get
    End Property

    ''' <summary>
    ''' Gives a caller its own instance with the same key, equal by = to the original.
    ''' </summary>
    Public Function Copy() As ArtikelVerwendbarkeit
        Return New ArtikelVerwendbarkeit(Me.TextKey)
    End Function

    ''' <summary>
    ''' Compares keys through Base.Equals; two Nothing operands count as equal.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As ArtikelVerwendbarkeit, ByVal p_ObjB As ArtikelVerwendbarkeit) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As ArtikelVerwendbarkeit, ByVal p_ObjB As ArtikelVerwendbarkeit) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
