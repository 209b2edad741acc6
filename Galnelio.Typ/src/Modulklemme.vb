''' <summary>
''' Art einer Modulklemme.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (MODULKLEMME_...).
''' </summary>
<Serializable()>
Public Class Modulklemme
    Inherits Base

    ''' <summary>
    ''' Leaves TextKey Nothing for XML deserialization to fill.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Any string is taken; comparison is case-sensitive.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' New object on every access; compare with =, not Is.
    ''' </summary>
    Public Shared ReadOnly Property MITTELKLEMME As Modulklemme
        Get
            Return New Modulklemme("MODULKLEMME_MITTELKLEMME")
        End Get
    End Property

    Public Shared ReadOnly Property ENDKLEMME As Modulklemme
        Get
            Return New Modulklemme("MODULKLEMME_ENDKLEMME")
        End Get
    End Property

    ''' <summary>
    ''' Returns an equal but separate instance with the same key.
    ''' </summary>
    Public Function Copy() As Modulklemme
        Return New Modulklemme(Me.TextKey)
    End Function

    ''' <summary>
    ''' Nothing = Nothing yields True.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Modulklemme, ByVal p_ObjB As Modulklemme) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Modulklemme, ByVal p_ObjB As Modulklemme) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
