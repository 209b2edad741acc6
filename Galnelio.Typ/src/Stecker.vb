''' <summary>
''' Bauform eines Verbinders: Stecker oder Buchse, als Abzweig (Y-Stecker) oder einfach.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (STECKER_...).
''' </summary>
<Serializable()>
Public Class Stecker
    Inherits Base

    ''' <summary>
    ''' Parameterless constructor for XML deserialization; the key follows from Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Any key is accepted; only an exact, case-sensitive match equals a shared value.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    Public Shared ReadOnly Property UNBEKANNT As Stecker
        Get
            Return New Stecker("STECKER_UNBEKANNT")
        End Get
    End Property

    ''' <summary>
    ''' Visual Basic ignores case in names, so this property has the same name as its class; in type
    ''' positions such as New Stecker(...) the name still means the class.
    ''' </summary>
    Public Shared ReadOnly Property STECKER As Stecker
        Get
            Return New Stecker("STECKER_STECKER")
        End Get
    End Property

    ''' <summary>
    ''' New instance per read, so compare with = rather than Is.
    ''' </summary>
    Public Shared ReadOnly Property BUCHSE As Stecker
        Get
            Return New Stecker("STECKER_BUCHSE")
        End Get
    End Property

    Public Shared ReadOnly Property ABZWEIGSTECKER As Stecker
        Get
            Return New Stecker("STECKER_ABZWEIGSTECKER")
        End Get
    End Property

    Public Shared ReadOnly Property ABZWEIGBUCHSE As Stecker
        Get
            Return New Stecker("STECKER_ABZWEIGBUCHSE")
        End Get
    End Property

    ''' <summary>
    ''' Returns an independent instance with the same key.
    ''' </summary>
    Public Function Copy() As Stecker
        Return New Stecker(Me.TextKey)
    End Function

    ''' <summary>
    ''' Runtime type and key must match; Nothing = Nothing is True.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Stecker, ByVal p_ObjB As Stecker) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Stecker, ByVal p_ObjB As Stecker) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
