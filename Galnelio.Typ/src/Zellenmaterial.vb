''' <summary>
''' Zellenmaterial eines PV-Moduls; der TextKey ist der Schluessel des Textes in den Sprachdateien.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (ZELLENMATERIAL_...).
''' </summary>
<Serializable()>
Public Class Zellenmaterial
    Inherits Base

    ''' <summary>
    ''' Parameterless constructor, which XmlSerializer requires to read a stored material back.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Eight constants follow, each a getter that creates a new instance from a fixed key on every
    ''' read. Unlike Zellen, this class has no function that lists them, so any list of materials
    ''' has to be built from these properties one by one. Since every read is a new object, compare
    ''' them with =, not Is.
    ''' </summary>
    Public Shared ReadOnly Property SILIZIUM As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_SILIZIUM")
        End Get
    End Property

    Public Shared ReadOnly Property ASILIZIUM As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_ASILIZIUM")
        End Get
    End Property

    Public Shared ReadOnly Property AMK As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_AMK")
        End Get
    End Property

    Public Shared ReadOnly Property AUK As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_AUK")
        End Get
    End Property

    Public Shared ReadOnly Property CDTE As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_CDTE")
        End Get
    End Property

    Public Shared ReadOnly Property CDTECDS As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_CDTECDS")
        End Get
    End Property

    Public Shared ReadOnly Property CIGS As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_CIGS")
        End Get
    End Property

    Public Shared ReadOnly Property CIS As Zellenmaterial
        Get
            Return New Zellenmaterial("ZELLENMATERIAL_CIS")
        End Get
    End Property

    ''' <summary>
    ''' Copy gives a separate object built from the TextKey alone.
    ''' </summary>
    Public Function Copy() As Zellenmaterial
        Return New Zellenmaterial(Me.TextKey)
    End Function

    ''' <summary>
    ''' Both operators pass their operands, Nothing included, unchanged to the shared Base.Equals,
    ''' so = and &lt;&gt; never disagree for the same pair.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Zellenmaterial, ByVal p_ObjB As Zellenmaterial) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Zellenmaterial, ByVal p_ObjB As Zellenmaterial) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
