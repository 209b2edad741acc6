''' <summary>
''' Schaltungstechnik eines Wechselrichters; nur TRAFOLOS hat keine galvanische Trennung.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (WECHSELRICHTERTECHNOLOGIE_...).
''' </summary>
<Serializable()>
Public Class WechselrichterTechnologie
    Inherits Base

    ''' <summary>
    ''' Parameterless constructor for XmlSerializer, which needs one to rebuild a stored value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each property read returns a fresh instance built from its fixed key. Callers may keep or
    ''' change it without touching what later reads return, but identity checks with Is never match
    ''' between two reads, so test with = instead.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As WechselrichterTechnologie
        Get
            Return New WechselrichterTechnologie("WECHSELRICHTERTECHNOLOGIE_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property TRAFOLOS As WechselrichterTechnologie
        Get
            Return New WechselrichterTechnologie("WECHSELRICHTERTECHNOLOGIE_TRAFOLOS")
        End Get
    End Property

    Public Shared ReadOnly Property NFTRAFO As WechselrichterTechnologie
        Get
            Return New WechselrichterTechnologie("WECHSELRICHTERTECHNOLOGIE_NFTRAFO")
        End Get
    End Property

    Public Shared ReadOnly Property HFTRAFO As WechselrichterTechnologie
        Get
            Return New WechselrichterTechnologie("WECHSELRICHTERTECHNOLOGIE_HFTRAFO")
        End Get
    End Property

    ''' <summary>
    ''' Copy creates a separate instance from the TextKey alone.
    ''' </summary>
    Public Function Copy() As WechselrichterTechnologie
        Return New WechselrichterTechnologie(Me.TextKey)
    End Function

    ''' <summary>
    ''' Both operators pass their operands, Nothing included, unchanged to the shared Base.Equals,
    ''' so = and &lt;&gt; never disagree.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As WechselrichterTechnologie, ByVal p_ObjB As WechselrichterTechnologie) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As WechselrichterTechnologie, ByVal p_ObjB As WechselrichterTechnologie) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
