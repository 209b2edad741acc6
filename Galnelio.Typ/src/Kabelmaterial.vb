''' <summary>
''' Leitermaterial eines Kabels mit seiner Leitfaehigkeit Kappa.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (KABELMATERIAL_...).
''' </summary>
<Serializable()>
Public Class Kabelmaterial
    Inherits Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    Public Shared ReadOnly Property KUPFER As Kabelmaterial
        Get
            Return New Kabelmaterial("KABELMATERIAL_KUPFER")
        End Get
    End Property

    Public Shared ReadOnly Property ALUMINIUM As Kabelmaterial
        Get
            Return New Kabelmaterial("KABELMATERIAL_ALUMINIUM")
        End Get
    End Property

    ''' <summary>
    ''' Elektrische Leitfaehigkeit in m/(Ohm*mm²) bei 20 °C; 0 fuer einen unbekannten TextKey.
    ''' </summary>
    Public ReadOnly Property Kappa_m_pro_ohm_qmm As Decimal
        Get
            Select Case Me.TextKey
                Case KUPFER.TextKey
                    Return 56D
                Case ALUMINIUM.TextKey
                    Return 35D
                Case Else
                    Return 0D
            End Select
        End Get
    End Property

    Public Function Copy() As Kabelmaterial
        Return New Kabelmaterial(Me.TextKey)
    End Function

    Public Shared Operator =(ByVal p_ObjA As Kabelmaterial, ByVal p_ObjB As Kabelmaterial) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Kabelmaterial, ByVal p_ObjB As Kabelmaterial) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
