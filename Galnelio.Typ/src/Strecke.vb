''' <summary>
''' Art einer Verkabelungsstrecke.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (STRECKE_...).
''' </summary>
<Serializable()>
Public Class Strecke
    Inherits Base

    ''' <summary>
    ''' Leaves TextKey Nothing until XML deserialization sets it through Base.ReadXml, which trims
    ''' the element text.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Unchecked key; "strecke_acleitung" in lower case does not equal ACLEITUNG.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Every access builds a new instance, so Strecke.UNBEKANNT Is Strecke.UNBEKANNT is False; use
    ''' =.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As Strecke
        Get
            Return New Strecke("STRECKE_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property MODULANSCHLUSS As Strecke
        Get
            Return New Strecke("STRECKE_MODULANSCHLUSS")
        End Get
    End Property

    Public Shared ReadOnly Property STRANGLEITUNG As Strecke
        Get
            Return New Strecke("STRECKE_STRANGLEITUNG")
        End Get
    End Property

    Public Shared ReadOnly Property DCHAUPTLEITUNG As Strecke
        Get
            Return New Strecke("STRECKE_DCHAUPTLEITUNG")
        End Get
    End Property

    Public Shared ReadOnly Property ACLEITUNG As Strecke
        Get
            Return New Strecke("STRECKE_ACLEITUNG")
        End Get
    End Property

    ''' <summary>
    ''' The copy has the same key and is equal by =, yet changing its TextKey leaves the original as
    ''' it was.
    ''' </summary>
    Public Function Copy() As Strecke
        Return New Strecke(Me.TextKey)
    End Function

    ''' <summary>
    ''' Delegates to Base.Equals; Nothing against a value is False.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Strecke, ByVal p_ObjB As Strecke) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Strecke, ByVal p_ObjB As Strecke) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
