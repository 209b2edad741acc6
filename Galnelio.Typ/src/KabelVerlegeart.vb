''' <summary>
''' Verlegeart eines Kabels (bestimmt seine Strombelastbarkeit).
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (KABELVERLEGEART_...).
''' </summary>
<Serializable()>
Public Class KabelVerlegeart
    Inherits Base

    ''' <summary>
    ''' Leaves TextKey Nothing until XML deserialization fills it through Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Accepts any key; only an exact, case-sensitive match equals one of the four shared
    ''' installation methods.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each read constructs a new instance, so KabelVerlegeart.INLUFT Is KabelVerlegeart.INLUFT is
    ''' False; compare with =.
    ''' </summary>
    Public Shared ReadOnly Property INWAERMEGEDAEMMTERWAND As KabelVerlegeart
        Get
            Return New KabelVerlegeart("KABELVERLEGEART_INWAERMEGEDAEMMTERWAND")
        End Get
    End Property

    Public Shared ReadOnly Property AUFPUTZIMROHRODERKANAL As KabelVerlegeart
        Get
            Return New KabelVerlegeart("KABELVERLEGEART_AUFPUTZIMROHRODERKANAL")
        End Get
    End Property

    Public Shared ReadOnly Property AUFPUTZ As KabelVerlegeart
        Get
            Return New KabelVerlegeart("KABELVERLEGEART_AUFPUTZ")
        End Get
    End Property

    Public Shared ReadOnly Property INLUFT As KabelVerlegeart
        Get
            Return New KabelVerlegeart("KABELVERLEGEART_INLUFT")
        End Get
    End Property

    ''' <summary>
    ''' The copy shares only the key string, so it equals the original by =.
    ''' </summary>
    Public Function Copy() As KabelVerlegeart
        Return New KabelVerlegeart(Me.TextKey)
    End Function

    ''' <summary>
    ''' Both operands must have exactly this runtime type and the same key; Nothing = Nothing is
    ''' True.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As KabelVerlegeart, ByVal p_ObjB As KabelVerlegeart) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As KabelVerlegeart, ByVal p_ObjB As KabelVerlegeart) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
