''' <summary>
''' Steckverbindersystem eines DC-Anschlusses (Modul, Wechselrichter, Verbinder).
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (ANSCHLUSS_...).
''' </summary>
<Serializable()>
Public Class Anschluss
    Inherits Base

    ''' <summary>
    ''' Leaves TextKey Nothing; XML deserialization creates instances this way and then sets the key
    ''' in Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The key is taken unchecked: New Anschluss("ANSCHLUSS_MC4") equals MC4, while an unlisted or
    ''' differently cased key matches none of the shared values.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Every read builds a new instance, so Anschluss.UNBEKANNT Is Anschluss.UNBEKANNT is False;
    ''' compare with = instead.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property MC3 As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_MC3")
        End Get
    End Property

    Public Shared ReadOnly Property MC4 As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_MC4")
        End Get
    End Property

    Public Shared ReadOnly Property TYCO As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_TYCO")
        End Get
    End Property

    Public Shared ReadOnly Property SUNCLIX As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_SUNCLIX")
        End Get
    End Property

    Public Shared ReadOnly Property H4 As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_H4")
        End Get
    End Property

    Public Shared ReadOnly Property KLEMME As Anschluss
        Get
            Return New Anschluss("ANSCHLUSS_KLEMME")
        End Get
    End Property

    ''' <summary>
    ''' The copy carries the same TextKey, so it is = to the original but a separate object.
    ''' </summary>
    Public Function Copy() As Anschluss
        Return New Anschluss(Me.TextKey)
    End Function

    ''' <summary>
    ''' Nothing = Nothing is True, and Nothing against a value is False.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Anschluss, ByVal p_ObjB As Anschluss) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Anschluss, ByVal p_ObjB As Anschluss) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
