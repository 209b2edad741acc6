''' <summary>
''' Art, wie ein Wechselrichter ausgelegt wird.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (AUSLEGUNGART_...).
''' </summary>
<Serializable()>
Public Class AuslegungArt
    Inherits Base

    ''' <summary>
    ''' Required by XML deserialization; the key arrives afterwards from the element text in
    ''' Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Keys are not validated, so a misspelt key produces a value that equals none of the four
    ''' shared ones.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' A new instance on every read: AuslegungArt.STANDARD Is AuslegungArt.STANDARD is False, while
    ''' = gives True.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As AuslegungArt
        Get
            Return New AuslegungArt("AUSLEGUNGART_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property STANDARD As AuslegungArt
        Get
            Return New AuslegungArt("AUSLEGUNGART_STANDARD")
        End Get
    End Property

    Public Shared ReadOnly Property SYMMETRISCH As AuslegungArt
        Get
            Return New AuslegungArt("AUSLEGUNGART_SYMMETRISCH")
        End Get
    End Property

    Public Shared ReadOnly Property ASYMMETRISCH As AuslegungArt
        Get
            Return New AuslegungArt("AUSLEGUNGART_ASYMMETRISCH")
        End Get
    End Property

    ''' <summary>
    ''' Separate object with the same key, so changes to its TextKey stay local.
    ''' </summary>
    Public Function Copy() As AuslegungArt
        Return New AuslegungArt(Me.TextKey)
    End Function

    ''' <summary>
    ''' Equal only with the same runtime type and the same case-sensitive key.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As AuslegungArt, ByVal p_ObjB As AuslegungArt) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As AuslegungArt, ByVal p_ObjB As AuslegungArt) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
