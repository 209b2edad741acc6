''' <summary>
''' Gruppe eines Artikels im Katalog.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (ARTIKELGRUPPE_...).
''' </summary>
<Serializable()>
Public Class ArtikelGruppe
    Inherits Base

    ''' <summary>
    ''' Needed for XML deserialization, which fills TextKey afterwards through Base.ReadXml; until
    ''' then the group has TextKey Nothing and equals only other ArtikelGruppe instances whose key
    ''' is also Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' No check against the listed groups: any string becomes a group, and the comparison is
    ''' case-sensitive, so "artikelgruppe_kabel" does not equal KABEL.
    ''' </summary>
    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' A fresh instance per access lets a caller change the TextKey of the result without affecting
    ''' later reads of PVMODUL.
    ''' </summary>
    Public Shared ReadOnly Property PVMODUL As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_PVMODUL")
        End Get
    End Property

    Public Shared ReadOnly Property WECHSELRICHTER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_WECHSELRICHTER")
        End Get
    End Property

    Public Shared ReadOnly Property SCHIENE As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_SCHIENE")
        End Get
    End Property

    Public Shared ReadOnly Property MODULKLEMME As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_MODULKLEMME")
        End Get
    End Property

    Public Shared ReadOnly Property SCHRAUBE As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_SCHRAUBE")
        End Get
    End Property

    Public Shared ReadOnly Property DACHBEFESTIGUNG As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_DACHBEFESTIGUNG")
        End Get
    End Property

    Public Shared ReadOnly Property MODULVERTEILER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_MODULVERTEILER")
        End Get
    End Property

    Public Shared ReadOnly Property VERBINDER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_VERBINDER")
        End Get
    End Property

    ''' <summary>
    ''' Works as a Dictionary key because Base derives GetHashCode from the TextKey: two separate
    ''' reads of KABEL land on the same entry.
    ''' </summary>
    Public Shared ReadOnly Property KABEL As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_KABEL")
        End Get
    End Property

    Public Shared ReadOnly Property FREISCHALTER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_FREISCHALTER")
        End Get
    End Property

    Public Shared ReadOnly Property DCOPTIMIERER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_DCOPTIMIERER")
        End Get
    End Property

    Public Shared ReadOnly Property PVSPEICHER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_PVSPEICHER")
        End Get
    End Property

    Public Shared ReadOnly Property ZUBEHOER As ArtikelGruppe
        Get
            Return New ArtikelGruppe("ARTIKELGRUPPE_ZUBEHOER")
        End Get
    End Property

    ''' <summary>
    ''' Changing the TextKey of the copy afterwards leaves the original untouched, since both are
    ''' separate objects.
    ''' </summary>
    Public Function Copy() As ArtikelGruppe
        Return New ArtikelGruppe(Me.TextKey)
    End Function

    ''' <summary>
    ''' Besides equal keys, both operands must have exactly the runtime type ArtikelGruppe, so an
    ''' instance of a derived class is not equal even with the same key.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As ArtikelGruppe, ByVal p_ObjB As ArtikelGruppe) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    ''' <summary>
    ''' Exact negation of =, so Nothing &lt;&gt; Nothing is False.
    ''' </summary>
    Public Shared Operator <>(ByVal p_ObjA As ArtikelGruppe, ByVal p_ObjB As ArtikelGruppe) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
