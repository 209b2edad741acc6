' Holds the cable-route lists of a wiring layout, together with a plug and socket list, and moves
' the route lists to and from XML through IXmlSerializable. WriteXml writes the route lists inside
' one wrapper element, and ReadXml looks for that same element name and hands the reader to
' StreckeListeArray.ReadXml. Equality, the = and <> operators, Copy and the route lookup all work
' only on the route lists; the plug and socket list is never serialized, compared or copied.
Option Explicit On
Option Strict On

Imports System.Xml
Imports System.Xml.Serialization
Imports Galnelio.Typ
Imports Galnelio.Helper
Imports Galnelio.Berechnung
Imports Galnelio.Artikel
Imports Galnelio


Namespace Verkabelung
    ''' <summary>
    ''' Both fields start as Nothing, and every member below treats a Nothing route list as a valid
    ''' state.
    ''' </summary>
    Public Class Data
        Implements IXmlSerializable

        Private m_KabelStreckeListenarr As StreckeListeArray = Nothing 'streckenliste mit den Stecker/bdose
        Private m_SteckerBuchseListe As SteckerBuchseListe = Nothing 'Buchsen und Stecker

        ''' <summary>
        ''' Returning Nothing is the usual answer for IXmlSerializable when no schema is supplied.
        ''' </summary>
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            Dim root As String
            Dim element As String

            Try
                ' An empty element such as <Data/> is consumed and nothing is assigned, so the
                ' route list keeps its previous value, which is Nothing on a new instance.
                If (reader.IsEmptyElement) Then
                    reader.ReadElementString()
                    Return
                End If

                root = reader.LocalName
                reader.ReadStartElement(root)

                ' The loop runs until the reader reaches this object's own closing tag, so nested
                ' elements with other names do not end it early.
                While Not (reader.LocalName = root And reader.NodeType = XmlNodeType.EndElement)

                    If (reader.NodeType = XmlNodeType.Element) Then
                        element = reader.LocalName

                        ' Only the element named by the resource string is parsed, and it replaces
                        ' any existing route list. Any other element is read past with
                        ' ReadElementString.
                        If (element = My.Resources.KabelListenElementName) Then
                            'Kabelliste wird eingelesen
                            m_KabelStreckeListenarr = New StreckeListeArray
                            m_KabelStreckeListenarr.ReadXml(reader)
                        Else
                            reader.ReadElementString()
                        End If

                    Else
                        ' Text, whitespace and other non-element nodes are stepped over. If the
                        ' stream ends first, the method returns without reading the end element.
                        If (Not reader.Read()) Then
                            Return
                        End If
                    End If

                End While

                reader.ReadEndElement()

            Catch e As Exception
                ' Errors are written to the console and passed on to the caller.
                Console.WriteLine(My.Resources.constReadErr & e.Message & My.Resources.constStackTrace & e.StackTrace)
                ' The error is written to the console first and then rethrown unchanged, so
                ' callers still receive the original exception.
                Throw
            End Try
        End Sub

        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            ' Kabelliste
            If (m_KabelStreckeListenarr IsNot Nothing) Then
                writer.WriteStartElement(My.Resources.KabelListenElementName)
                m_KabelStreckeListenarr.WriteXml(writer)
                writer.WriteEndElement()
            End If

        End Sub

#Region "Constructor"

        Public Sub New(ByVal p_KabelStreckeListenarr As StreckeListeArray)
            ' The field holds the result of Copy() rather than the reference the caller passed in.
            ' A Nothing argument leaves the field as Nothing.
            If Not p_KabelStreckeListenarr Is Nothing Then
                'übernahme
                Me.KabelStreckeListeArr = p_KabelStreckeListenarr.Copy()
            End If
        End Sub

        Public Sub New()

        End Sub

#End Region

#Region "Override Equals, GetHashCode, ==, !="
        ''' <summary>
        ''' Two Nothing objects are equal, and so are two objects whose route lists are both
        ''' Nothing. Otherwise the lists must have the same length and match element by element in
        ''' order, so lists with the same routes in a different order compare unequal.
        ''' </summary>
        Public Shared Overloads Function Equals(ByVal objA As Data, ByVal objB As Data) As Boolean
            'Objekte direkt vergleichbar
            If objA Is Nothing And objB IsNot Nothing Then
                Return False
            End If

            If objA IsNot Nothing And objB Is Nothing Then
                Return False
            End If

            If objA Is Nothing And objB Is Nothing Then
                Return True
            End If

            'prüfung ob alle membervariables gleich sind
            If objA.KabelStreckeListeArr Is Nothing And objB.KabelStreckeListeArr IsNot Nothing _
                Or objA.KabelStreckeListeArr IsNot Nothing And objB.KabelStreckeListeArr Is Nothing Then
                Return False
            End If

            If objA.KabelStreckeListeArr Is Nothing And objB.KabelStreckeListeArr Is Nothing Then
                Return True
            End If

            ' Prüfe ob gleich viele einträge in der Liste sind
            If objA.KabelStreckeListeArr.getLength <> objB.KabelStreckeListeArr.getLength Then
                GoTo ERROR_UNEQUAL
            End If

            ' Prüfe ob Kabelstrecken gleich sind
            For i As Integer = 0 To objA.KabelStreckeListeArr.getLength - 1
                If Not StreckeList.Equals(objA.KabelStreckeListeArr.getkabelstreckenlistenarr(i), objB.KabelStreckeListeArr.getkabelstreckenlistenarr(i)) Then
                    GoTo ERROR_UNEQUAL
                End If
            Next

            'Wenn bis hier alles glatt gelaufen ist dann ist das Objekt gleich
            Return True


ERROR_UNEQUAL:

            Return False
        End Function

        ''' <summary>
        ''' This operator and &lt;&gt; go through the shared Equals, so comparing against Nothing
        ''' does not throw.
        ''' </summary>
        Public Shared Operator =(ByVal objA As Data, ByVal objB As Data) As Boolean
            Return Equals(objA, objB)
        End Operator

        Public Shared Operator <>(ByVal objA As Data, ByVal objB As Data) As Boolean
            Return Not Equals(objA, objB)
        End Operator

#End Region

#Region "Properties"

        Public Property KabelStreckeListeArr() As StreckeListeArray
            Get
                Return m_KabelStreckeListenarr
            End Get
            Set(ByVal p_KabelStreckeListenarr As StreckeListeArray)
                m_KabelStreckeListenarr = p_KabelStreckeListenarr
            End Set
        End Property

        Public Property SteckerBuchseListe() As SteckerBuchseListe
            Get
                Return m_SteckerBuchseListe
            End Get
            Set(ByVal p_SteckerBuchseListe As SteckerBuchseListe)
                m_SteckerBuchseListe = p_SteckerBuchseListe
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Only the route list goes into the new object, so SteckerBuchseListe is Nothing on the
        ''' copy.
        ''' </summary>
        Public Overloads Function Copy() As Data
            Return New Data(Me.KabelStreckeListeArr)
        End Function

        ''' <summary>
        ''' Direction matters: a stored route with start 3 and end 7 matches the arguments (3, 7)
        ''' but not (7, 3). The comparison uses the getWert() values of the two indexes.
        ''' </summary>
        Public Function existiertkabelstreckenarr(ByVal p_StartId As PerepherieIndex, ByVal p_endId As PerepherieIndex) As Boolean

            If m_KabelStreckeListenarr Is Nothing Then
                Return False
            End If
            If m_KabelStreckeListenarr.getkabelstreckenlistenarr Is Nothing Then
                Return False
            End If
            Dim x() As StreckeList = m_KabelStreckeListenarr.getkabelstreckenlistenarr()
            For Each tmparr As StreckeList In x
                If (tmparr.StartIndex = p_StartId.getWert() AndAlso tmparr.EndIndex = p_endId.getWert()) Then
                    Return True
                End If
            Next
            Return False

        End Function
#End Region

    End Class
End Namespace
