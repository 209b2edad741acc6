''' <summary>
''' Eindeckung eines Daches, fuer die eine Dachbefestigung geeignet ist.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (DACHEINDECKUNG_...).
''' </summary>
<Serializable()>
Public Class Dacheindeckung
    Inherits Base

    ''' <summary>
    ''' Leaves TextKey Nothing; XML deserialization calls it and then fills the key from the element
    ''' text via Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Takes any string without checking it against the listed coverings, so New
    ''' Dacheindeckung("DACHEINDECKUNG_ZIEGEL") = ZIEGEL is True, while a lowercase spelling of the
    ''' same key is False.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each access creates a new instance, so reference checks with Is never match between two
    ''' reads; use = or Equals.
    ''' </summary>
    Public Shared ReadOnly Property ZIEGEL As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_ZIEGEL")
        End Get
    End Property

    Public Shared ReadOnly Property BETONDACHSTEIN As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_BETONDACHSTEIN")
        End Get
    End Property

    Public Shared ReadOnly Property SCHIEFER As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_SCHIEFER")
        End Get
    End Property

    Public Shared ReadOnly Property BIBERSCHWANZ As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_BIBERSCHWANZ")
        End Get
    End Property

    Public Shared ReadOnly Property TRAPEZBLECH As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_TRAPEZBLECH")
        End Get
    End Property

    ''' <summary>
    ''' As with every value here, the TextKey alone decides equality; STEHFALZ and TRAPEZBLECH
    ''' differ only in their key.
    ''' </summary>
    Public Shared ReadOnly Property STEHFALZ As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_STEHFALZ")
        End Get
    End Property

    Public Shared ReadOnly Property WELLPLATTE As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_WELLPLATTE")
        End Get
    End Property

    Public Shared ReadOnly Property BITUMEN As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_BITUMEN")
        End Get
    End Property

    Public Shared ReadOnly Property FOLIE As Dacheindeckung
        Get
            Return New Dacheindeckung("DACHEINDECKUNG_FOLIE")
        End Get
    End Property

    ''' <summary>
    ''' Returns an independent instance with the same key; setting TextKey on the copy does not
    ''' change the original.
    ''' </summary>
    Public Function Copy() As Dacheindeckung
        Return New Dacheindeckung(Me.TextKey)
    End Function

    ''' <summary>
    ''' Goes through Base.Equals: Nothing against Nothing is equal, Nothing against a value is not,
    ''' and otherwise runtime type and key must both match exactly.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Dacheindeckung, ByVal p_ObjB As Dacheindeckung) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Dacheindeckung, ByVal p_ObjB As Dacheindeckung) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
