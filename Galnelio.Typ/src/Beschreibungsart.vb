''' <summary>
''' Art eines Beschreibungstextes eines Artikels (Schluessel der BeschreibungsList).
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (BESCHREIBUNGSART_...).
''' </summary>
<Serializable()>
Public Class Beschreibungsart
    Inherits Base

    ''' <summary>
    ''' Used by XML deserialization before Base.ReadXml sets the key.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Unchecked key; the comparison is case-sensitive.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each read is a new instance, yet it hashes and compares by key, so BEZEICHNUNG read twice
    ''' finds the same dictionary entry.
    ''' </summary>
    Public Shared ReadOnly Property BEZEICHNUNG As Beschreibungsart
        Get
            Return New Beschreibungsart("BESCHREIBUNGSART_BEZEICHNUNG")
        End Get
    End Property

    Public Shared ReadOnly Property BESCHREIBUNG As Beschreibungsart
        Get
            Return New Beschreibungsart("BESCHREIBUNGSART_BESCHREIBUNG")
        End Get
    End Property

    ''' <summary>
    ''' Equal by = to the original, but a separate object.
    ''' </summary>
    Public Function Copy() As Beschreibungsart
        Return New Beschreibungsart(Me.TextKey)
    End Function

    ''' <summary>
    ''' Nothing = Nothing is True.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Beschreibungsart, ByVal p_ObjB As Beschreibungsart) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Beschreibungsart, ByVal p_ObjB As Beschreibungsart) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
