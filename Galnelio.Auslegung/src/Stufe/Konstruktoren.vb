Namespace Stufe

    Partial Public Class Base
        ''' <summary>
        ''' Grundzustand einer Stufe: keine Anzahl, leere Anzahlliste.
        ''' </summary>
        Protected Overridable Sub Init()
            ' Init runs from Base's parameterless constructor, and Base.ReadXml keeps these values
            ' when it reads an empty element.
            m_Anzahl = 0
            ' An empty list rather than Nothing makes Base.WriteXml write an AnzahlList element
            ' and lets Base.Equals compare lists by content.
            m_AnzahlList = New List(Of Int32)
        End Sub
    End Class

    Partial Public Class Reduzierer
        ''' <summary>Element des Reduzierer-Artikels und sein Attribut mit dem Typnamen (ReadXml/WriteXml).</summary>
        Private Const CLASS_NAME_ELEMENT As String = "Reduzierer"
        Private Const KST_DATA_TYPE As String = "Typ"
    End Class

    ' Die Stufen werden mit ihrem Artikel und der Anzahl angelegt (Copy der Stufen, Zubehoer.*).

    Partial Public Class Modulverteiler
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal p_Modulverteiler As Galnelio.[Interface].Elektrik.IModulverteiler, ByVal p_Anzahl As Integer)
            ' The base constructor runs first, so the article and count set below override any
            ' defaults it sets.
            MyBase.New()
            ' Only the reference is stored; the article object is shared with the caller.
            m_Modulverteiler = p_Modulverteiler
            Me.Anzahl = p_Anzahl
        End Sub
    End Class

    Partial Public Class DCOptimierer
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal p_DCOptimierer As Galnelio.Interface.Elektrik.IDCOptimierer, ByVal p_Anzahl As Integer)
            MyBase.New()
            m_DCOptimierer = p_DCOptimierer
            Me.Anzahl = p_Anzahl
        End Sub
    End Class

    Partial Public Class Freischalter
        Public Sub New(ByVal p_Freischalter As [Interface].Elektrik.IFreischalter, ByVal p_Anzahl As Integer)
            ' Me.New chains to this class's parameterless constructor, so its setup runs before
            ' the fields below are assigned.
            Me.New()
            m_Freischalter = p_Freischalter
            Me.Anzahl = p_Anzahl
        End Sub
    End Class

    Partial Public Class Reduzierer
        Public Sub New(ByVal p_Reduzierer As Galnelio.Interface.Elektrik.IFreischalter, ByVal p_Anzahl As Integer)
            Me.New()
            m_Reduzierer = p_Reduzierer
            Me.Anzahl = p_Anzahl
        End Sub
    End Class

    Partial Public Class Adapter
        Public Sub New(ByVal p_AdapterStecker As Galnelio.Interface.Elektrik.IVerbindung, ByVal p_AdapterBuchse As Galnelio.Interface.Elektrik.IVerbindung, ByVal p_Anzahl As Integer)
            Me.New()
            ' Both connectors are stored as passed, and Nothing is accepted for either.
            m_AdapterStecker = p_AdapterStecker
            m_AdapterBuchse = p_AdapterBuchse
            Me.Anzahl = p_Anzahl
        End Sub
    End Class

    Partial Public Class StrangkoppelleitungStufe
        Public Sub New(ByVal p_StrangkoppelleitungDataList As Stufe.Strangkoppelleitung.DataList)
            Me.New()
            ' The DataList is stored by reference, so later changes the caller makes to it also
            ' show up in this stage.
            m_StrangkoppelleitungDataList = p_StrangkoppelleitungDataList
        End Sub
    End Class

    Namespace Strangkoppelleitung
        Partial Public Class Data
            Public Sub New(ByVal p_Strangkoppelleitung As [Interface].Elektrik.IStrangkoppelleitung, ByVal p_AnzahlKnoten As Integer)
                ' Data.Copy calls this constructor with its own fields, so a copy shares the same
                ' IStrangkoppelleitung object instead of cloning it.
                Me.New()
                m_IStrangkoppelleitung = p_Strangkoppelleitung
                m_AnzahlKnoten = p_AnzahlKnoten
            End Sub
        End Class
    End Namespace

End Namespace
