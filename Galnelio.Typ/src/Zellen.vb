''' <summary>
''' Zellentechnologie eines PV-Moduls; der TextKey ist der Schluessel des Textes in den Sprachdateien.
''' Typklasse: gleich sind zwei Werte mit gleichem TextKey (ZELLENTYP_...).
''' </summary>
<Serializable()>
Public Class Zellen
    Inherits Base

    ''' <summary>
    ''' Parameterless constructor needed by XmlSerializer, which rebuilds Zellen values from stored
    ''' XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_TextKey As String)
        MyBase.New(p_TextKey)
    End Sub

    ''' <summary>
    ''' Each of these properties constructs a new Zellen on every read, so two reads are distinct
    ''' objects; compare them with = or Equals, never Is.
    ''' </summary>
    Public Shared ReadOnly Property MONOKRISTALLIEN As Zellen
        Get
            Return New Zellen("ZELLENTYP_MONOKRISTALLIEN")
        End Get
    End Property

    Public Shared ReadOnly Property POLYKRISTALLIEN As Zellen
        Get
            Return New Zellen("ZELLENTYP_POLYKRISTALLIEN")
        End Get
    End Property

    Public Shared ReadOnly Property MIKROKRISTALLIEN As Zellen
        Get
            Return New Zellen("ZELLENTYP_MIKROKRISTALLIEN")
        End Get
    End Property

    Public Shared ReadOnly Property DUENNFILM As Zellen
        Get
            Return New Zellen("ZELLENTYP_DUENNFILM")
        End Get
    End Property

    Public Shared ReadOnly Property HYBRID As Zellen
        Get
            Return New Zellen("ZELLENTYP_HYBRID")
        End Get
    End Property

    Public Shared ReadOnly Property TANDEM As Zellen
        Get
            Return New Zellen("ZELLENTYP_TANDEM")
        End Get
    End Property

    Public Shared ReadOnly Property TRIJ As Zellen
        Get
            Return New Zellen("ZELLENTYP_TRIJ")
        End Get
    End Property

    ''' <summary>
    ''' Alle Zellentypen, in der Reihenfolge der Auswahlliste.
    ''' </summary>
    Public Shared Function getZellenTypen() As Zellen()
        ' Reads each property once, so both the seven-element array and its items are new on each
        ' call and the caller may change them freely. The order here is the selection-list order.
        Return New Zellen() {MONOKRISTALLIEN, POLYKRISTALLIEN, MIKROKRISTALLIEN, DUENNFILM, HYBRID, TANDEM, TRIJ}
    End Function

    ''' <summary>
    ''' Copy passes only the TextKey to a new instance.
    ''' </summary>
    Public Function Copy() As Zellen
        Return New Zellen(Me.TextKey)
    End Function

    ''' <summary>
    ''' Equality for both operators is delegated to the shared Base.Equals, so = and &lt;&gt; stay
    ''' exact opposites for any pair, Nothing included.
    ''' </summary>
    Public Shared Operator =(ByVal p_ObjA As Zellen, ByVal p_ObjB As Zellen) As Boolean
        Return Base.Equals(p_ObjA, p_ObjB)
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Zellen, ByVal p_ObjB As Zellen) As Boolean
        Return Not Base.Equals(p_ObjA, p_ObjB)
    End Operator

End Class
