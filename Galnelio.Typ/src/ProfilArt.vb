''' <summary>
''' Art eines Schienenprofils.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (PROFILART_...).
''' </summary>
<Serializable()>
Public Class ProfilArt
    Inherits Base

    ''' <summary>
    ''' Used by XML deserialization; TextKey stays Nothing until Base.ReadXml sets it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Accepts any string; a key that differs only in case still counts as a different profile
    ''' type.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Fresh instance per access: ProfilArt.GRUNDPROFIL Is ProfilArt.GRUNDPROFIL is False, while =
    ''' is True.
    ''' </summary>
    Public Shared ReadOnly Property GRUNDPROFIL As ProfilArt
        Get
            Return New ProfilArt("PROFILART_GRUNDPROFIL")
        End Get
    End Property

    Public Shared ReadOnly Property EINLEGEPROFIL As ProfilArt
        Get
            Return New ProfilArt("PROFILART_EINLEGEPROFIL")
        End Get
    End Property

    Public Shared ReadOnly Property MITTELPROFIL As ProfilArt
        Get
            Return New ProfilArt("PROFILART_MITTELPROFIL")
        End Get
    End Property

    Public Shared ReadOnly Property BASISPROFIL As ProfilArt
        Get
            Return New ProfilArt("PROFILART_BASISPROFIL")
        End Get
    End Property

    Public Shared ReadOnly Property MODULTRAEGERPROFIL As ProfilArt
        Get
            Return New ProfilArt("PROFILART_MODULTRAEGERPROFIL")
        End Get
    End Property

    ''' <summary>
    ''' The copy is equal by = but is a separate object whose TextKey can change independently.
    ''' </summary>
    Public Function Copy() As ProfilArt
        Return New ProfilArt(Me.TextKey)
    End Function

    ''' <summary>
    ''' Compares runtime type and key through Base.Equals; two Nothing operands are equal.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As ProfilArt, ByVal p_ObjB As ProfilArt) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As ProfilArt, ByVal p_ObjB As ProfilArt) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
