''' <summary>
''' Art einer Sortierung von Artikeln (Schluessel des SortierungsDictionary).
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (SORTIERART_...).
''' </summary>
<Serializable()>
Public Class Sortierart
    Inherits Base

    ''' <summary>
    ''' For XML deserialization, which then sets the key in Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Key taken unchecked and compared case-sensitively.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each access yields a new instance; because Base hashes and compares by key, separate reads
    ''' of STANDARD still hit the same dictionary entry.
    ''' </summary>
    Public Shared ReadOnly Property STANDARD As Sortierart
        Get
            Return New Sortierart("SORTIERART_STANDARD")
        End Get
    End Property

    Public Shared ReadOnly Property KATALOG As Sortierart
        Get
            Return New Sortierart("SORTIERART_KATALOG")
        End Get
    End Property

    Public Shared ReadOnly Property STUECKLISTE As Sortierart
        Get
            Return New Sortierart("SORTIERART_STUECKLISTE")
        End Get
    End Property

    ''' <summary>
    ''' Equal to the original by =, but a separate object.
    ''' </summary>
    Public Function Copy() As Sortierart
        Return New Sortierart(Me.TextKey)
    End Function

    ''' <summary>
    ''' Nothing = Nothing is True.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Sortierart, ByVal p_ObjB As Sortierart) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Sortierart, ByVal p_ObjB As Sortierart) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
