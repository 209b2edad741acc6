''' <summary>
''' Einheit eines Wertes (WertMitEinheit, Verpackungseinheit).
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (EINHEIT_...).
''' </summary>
<Serializable()>
Public Class Unit
    Inherits Base

    ''' <summary>
    ''' For XML deserialization: the unit starts with TextKey Nothing and gets its key from the
    ''' element text via Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Accepts any string as key without checking it against the listed units; equality is decided
    ''' by an exact, case-sensitive key match only.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each read returns a new instance, so Unit.UNBEKANNT Is Unit.UNBEKANNT is False; compare
    ''' units with = or Equals.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As Unit
        Get
            Return New Unit("EINHEIT_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property STUECK As Unit
        Get
            Return New Unit("EINHEIT_STUECK")
        End Get
    End Property

    Public Shared ReadOnly Property METER As Unit
        Get
            Return New Unit("EINHEIT_METER")
        End Get
    End Property

    ''' <summary>
    ''' Has its own key, so it is never = to METER even though both names begin with METER.
    ''' </summary>
    Public Shared ReadOnly Property METER_DREI_NKST As Unit
        Get
            Return New Unit("EINHEIT_METER_DREI_NKST")
        End Get
    End Property

    Public Shared ReadOnly Property MILLIMETER As Unit
        Get
            Return New Unit("EINHEIT_MILLIMETER")
        End Get
    End Property

    Public Shared ReadOnly Property QUADRATMETER As Unit
        Get
            Return New Unit("EINHEIT_QUADRATMETER")
        End Get
    End Property

    Public Shared ReadOnly Property KILOGRAMM As Unit
        Get
            Return New Unit("EINHEIT_KILOGRAMM")
        End Get
    End Property

    ''' <summary>
    ''' The class holds no conversion factors: GRAMM and KILOGRAMM are simply two different keys,
    ''' and a comparison between them is False.
    ''' </summary>
    Public Shared ReadOnly Property GRAMM As Unit
        Get
            Return New Unit("EINHEIT_GRAMM")
        End Get
    End Property

    Public Shared ReadOnly Property VOLT As Unit
        Get
            Return New Unit("EINHEIT_VOLT")
        End Get
    End Property

    Public Shared ReadOnly Property AMPERE As Unit
        Get
            Return New Unit("EINHEIT_AMPERE")
        End Get
    End Property

    Public Shared ReadOnly Property WATT As Unit
        Get
            Return New Unit("EINHEIT_WATT")
        End Get
    End Property

    Public Shared ReadOnly Property VOLTAMPERE As Unit
        Get
            Return New Unit("EINHEIT_VOLTAMPERE")
        End Get
    End Property

    Public Shared ReadOnly Property OHM As Unit
        Get
            Return New Unit("EINHEIT_OHM")
        End Get
    End Property

    Public Shared ReadOnly Property PROZENT As Unit
        Get
            Return New Unit("EINHEIT_PROZENT")
        End Get
    End Property

    Public Shared ReadOnly Property GRAD_CELSIUS As Unit
        Get
            Return New Unit("EINHEIT_GRAD_CELSIUS")
        End Get
    End Property

    ''' <summary>
    ''' KELVIN and GRAD_CELSIUS are likewise separate keys that compare unequal.
    ''' </summary>
    Public Shared ReadOnly Property KELVIN As Unit
        Get
            Return New Unit("EINHEIT_KELVIN")
        End Get
    End Property

    ''' <summary>
    ''' Gives the caller its own instance; changing the TextKey of the copy does not affect the
    ''' original or any shared value.
    ''' </summary>
    Public Function Copy() As Unit
        Return New Unit(Me.TextKey)
    End Function

    ''' <summary>
    ''' Goes through Base.Equals: Nothing = Nothing is True, Nothing against a unit is False, and
    ''' otherwise runtime type and key must match exactly.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Unit, ByVal p_ObjB As Unit) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    ''' <summary>
    ''' Exact negation of =, so two Nothing operands give False.
    ''' </summary>
    Public Shared Operator <>(ByVal p_ObjA As Unit, ByVal p_ObjB As Unit) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
