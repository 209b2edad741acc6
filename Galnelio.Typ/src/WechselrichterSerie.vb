''' <summary>
''' Serie eines Wechselrichters.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (WECHSELRICHTERSERIE_...).
''' </summary>
<Serializable()>
Public Class WechselrichterSerie
    Inherits Base

    ''' <summary>
    ''' Parameterless constructor, which XmlSerializer needs to read a stored value back.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Every read of these properties builds a new instance, so two reads are never the same
    ''' reference; compare them with =, not Is.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As WechselrichterSerie
        Get
            Return New WechselrichterSerie("WECHSELRICHTERSERIE_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property STANDARD As WechselrichterSerie
        Get
            Return New WechselrichterSerie("WECHSELRICHTERSERIE_STANDARD")
        End Get
    End Property

    Public Function Copy() As WechselrichterSerie
        Return New WechselrichterSerie(Me.TextKey)
    End Function

    ''' <summary>
    ''' Both operators hand off to the shared Base.Equals, so = and &lt;&gt; always give opposite
    ''' results for the same pair.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As WechselrichterSerie, ByVal p_ObjB As WechselrichterSerie) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As WechselrichterSerie, ByVal p_ObjB As WechselrichterSerie) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
