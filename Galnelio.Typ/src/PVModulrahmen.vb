''' <summary>
''' Rahmentyp eines PV-Moduls.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (PVMODULRAHMEN_...).
''' </summary>
<Serializable()>
Public Class PVModulrahmen
    Inherits Base

    ''' <summary>
    ''' Parameterless construction for XML deserialization; the key follows from Base.ReadXml.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The key is not checked, so a misspelt key equals neither GERAHMT, RAHMENLOS nor UNBEKANNT.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each read returns a new instance, so use = rather than Is.
    ''' </summary>
    Public Shared ReadOnly Property UNBEKANNT As PVModulrahmen
        Get
            Return New PVModulrahmen("PVMODULRAHMEN_UNBEKANNT")
        End Get
    End Property

    Public Shared ReadOnly Property GERAHMT As PVModulrahmen
        Get
            Return New PVModulrahmen("PVMODULRAHMEN_GERAHMT")
        End Get
    End Property

    Public Shared ReadOnly Property RAHMENLOS As PVModulrahmen
        Get
            Return New PVModulrahmen("PVMODULRAHMEN_RAHMENLOS")
        End Get
    End Property

    ''' <summary>
    ''' An equal, independent instance with the same key.
    ''' </summary>
    Public Function Copy() As PVModulrahmen
        Return New PVModulrahmen(Me.TextKey)
    End Function

    ''' <summary>
    ''' Nothing = Nothing is True.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As PVModulrahmen, ByVal p_ObjB As PVModulrahmen) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As PVModulrahmen, ByVal p_ObjB As PVModulrahmen) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
