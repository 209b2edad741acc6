Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

''' <summary>
''' Basis der Typklassen ("Enum-Klassen"): jeder Wert ist durch seinen TextKey bestimmt, den
''' Schluessel seines Textes in den Sprachdateien. Zwei Instanzen derselben Klasse mit gleichem
''' TextKey sind gleich (Equals, GetHashCode, = und &lt;&gt;), so dass sie als Dictionary-Schluessel
''' taugen. Die Shared-Werte der Klassen geben bei jedem Zugriff eine neue Instanz zurueck, so dass
''' kein Aufrufer einen gemeinsamen Wert veraendern kann.
''' In XML steht ein Wert als Text seines Elements, z.B. &lt;Anschluss&gt;ANSCHLUSS_MC4&lt;/Anschluss&gt;.
''' </summary>
<Serializable()>
Public Class Base
    Implements IXmlSerializable

    Private m_TextKey As String

    Public Sub New()
    End Sub

    Protected Sub New(ByVal p_TextKey As String)
        m_TextKey = p_TextKey
    End Sub

    ''' <summary>
    ''' Schluessel des Textes in den Sprachdateien; bestimmt den Wert.
    ''' </summary>
    Public Property TextKey As String
        Get
            Return m_TextKey
        End Get
        Set(ByVal value As String)
            m_TextKey = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return m_TextKey
    End Function

    ''' <summary>
    ''' Gleich sind Instanzen derselben Klasse mit gleichem TextKey.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse obj.GetType() IsNot Me.GetType() Then
            Return False
        End If
        Return String.Equals(m_TextKey, DirectCast(obj, Base).m_TextKey)
    End Function

    Public Overrides Function GetHashCode() As Integer
        If m_TextKey Is Nothing Then
            Return 0
        End If
        Return m_TextKey.GetHashCode()
    End Function

    ''' <summary>
    ''' Wertvergleich zweier Typwerte; zweimal Nothing ist gleich.
    ''' </summary>
    Public Overloads Shared Function Equals(ByVal p_ObjA As Object, ByVal p_ObjB As Object) As Boolean
        If p_ObjA Is Nothing Then
            Return p_ObjB Is Nothing
        End If
        Return p_ObjA.Equals(p_ObjB)
    End Function

    Public Shared Operator =(ByVal p_ObjA As Base, ByVal p_ObjB As Base) As Boolean
        Return Base.Equals(CObj(p_ObjA), CObj(p_ObjB))
    End Operator

    Public Shared Operator <>(ByVal p_ObjA As Base, ByVal p_ObjB As Base) As Boolean
        Return Not Base.Equals(CObj(p_ObjA), CObj(p_ObjB))
    End Operator

#Region "IXmlSerializable"

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Liest den TextKey aus dem Text des Elements, auf dem der Reader steht, und liest das Element
    ''' bis zu seinem Ende. Ein leeres Element ergibt TextKey Nothing.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        Dim l_Text As String = reader.ReadElementContentAsString()
        If String.IsNullOrEmpty(l_Text) Then
            m_TextKey = Nothing
        Else
            m_TextKey = l_Text.Trim()
        End If
    End Sub

    ''' <summary>
    ''' Schreibt den TextKey als Text in das vom Aufrufer geoeffnete Element.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        If m_TextKey IsNot Nothing Then
            writer.WriteString(m_TextKey)
        End If
    End Sub

#End Region

End Class
