''' <summary>
''' Ja/Nein-Angabe mit den Faellen optional und unbekannt.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (ENTSCHEIDUNG_...).
''' </summary>
<Serializable()>
Public Class Entscheidung
    Inherits Base

    ''' <summary>
    ''' For XML deserialization; TextKey stays Nothing until Base.ReadXml sets it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Unchecked key, compared case-sensitively against the shared values.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    Public Shared ReadOnly Property UNBEKANNT As Entscheidung
        Get
            Return New Entscheidung("ENTSCHEIDUNG_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property JA As Entscheidung
        Get
            Return New Entscheidung("ENTSCHEIDUNG_JA")
        End Get
    End Property

    Public Shared ReadOnly Property NEIN As Entscheidung
        Get
            Return New Entscheidung("ENTSCHEIDUNG_NEIN")
        End Get
    End Property

    ''' <summary>
    ''' The brackets are required because Optional is a Visual Basic keyword; callers write
    ''' Entscheidung.[OPTIONAL].
    ''' </summary>
    Public Shared ReadOnly Property [OPTIONAL] As Entscheidung
        Get
            Return New Entscheidung("ENTSCHEIDUNG_OPTIONAL")
        End Get
    End Property

    ''' <summary>
    ''' Separate instance, equal by = to the original.
    ''' </summary>
    Public Function Copy() As Entscheidung
        Return New Entscheidung(Me.TextKey)
    End Function

    ''' <summary>
    ''' Two Nothing operands are equal; a value never equals Nothing.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Entscheidung, ByVal p_ObjB As Entscheidung) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Entscheidung, ByVal p_ObjB As Entscheidung) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
