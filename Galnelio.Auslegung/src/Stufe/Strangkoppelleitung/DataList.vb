' Keeps a list of Strangkoppelleitung.Data items and moves it to and from XML as one collection
' element that carries a count attribute and holds one child element per item. ReadXml walks the
' reader up to the end tag of its own element and rebuilds the list by handing each item element
' to Data.ReadXml, while WriteXml writes the same shape or nothing at all when the list is
' Nothing. The shared Equals and the = and <> operators compare the lists position by position
' through Data.Equals, and Copy gives a new list that holds the same items.
Imports System.Xml
Imports System.Xml.Serialization
Namespace Stufe.Strangkoppelleitung
Public Class DataList
    Implements System.Xml.Serialization.IXmlSerializable
    ''' <summary>
    ''' Stays Nothing until a constructor, the property or ReadXml sets it, and WriteXml writes
    ''' nothing while it is Nothing.
    ''' </summary>
    Private m_StrangkoppelleitungData As List(Of Strangkoppelleitung.Data)
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function
    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        ' An empty element is consumed and the list is left as it was.
        If reader.IsEmptyElement Then
            reader.ReadElementString()
            Exit Sub
        End If
        Dim elementName As String = reader.LocalName
        reader.ReadStartElement(elementName)
        ' Runs until the end tag whose name matches the element this call started on, and nodes
        ' that are not elements are stepped over with Read.
        Do While Not (reader.LocalName = elementName And reader.NodeType = XmlNodeType.EndElement)
            If (reader.NodeType = XmlNodeType.Element) Then
                Dim elementNameS As String = reader.LocalName
                Dim y As Integer = 0
                ' Only the collection element is parsed, and any other child element is consumed
                ' whole at the Else branch.
                If (elementNameS = My.Resources.Strings.Strangkoppelleitungen) Then
                    y = System.Xml.XmlConvert.ToInt32(reader.GetAttribute(My.Resources.Strings.Anzahl))
                    ' A new list replaces any earlier one, so an empty collection element gives an
                    ' empty list and not Nothing.
                    m_StrangkoppelleitungData = New List(Of Strangkoppelleitung.Data)()
                    If reader.IsEmptyElement Then
                        reader.ReadElementString()
                        Continue Do
                    End If
                    Dim i As Integer = 0
                    Dim elementNameP As String = reader.LocalName
                    reader.ReadStartElement(elementNameP)
                    ' Each matching child is handed to Data.ReadXml, and this loop relies on that
                    ' call moving the reader past the child element.
                    Do While Not (reader.LocalName = elementNameP And reader.NodeType = XmlNodeType.EndElement)
                        If (reader.NodeType = XmlNodeType.Element) Then
                            If (reader.LocalName = My.Resources.Strings.Strangkoppelleitung) Then
                                Dim leitung As Strangkoppelleitung.Data = New Strangkoppelleitung.Data()
                                leitung.ReadXml(reader)
                                m_StrangkoppelleitungData.Add(leitung)
                                i += 1
                            End If
                        Else
                            If Not reader.Read() Then
                                Exit Do
                            End If
                        End If
                    Loop
                    ' Consumes the collection's end tag before the outer loop looks for further
                    ' siblings.
                    reader.ReadEndElement()
                Else
                    reader.ReadElementString()
                End If
            Else
                If Not reader.Read() Then
                    Exit Sub
                End If
            End If
        Loop
        ' Consumes the outer end tag so the caller's reader sits after this element.
        reader.ReadEndElement()
    End Sub
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        ' With a Nothing list the outer element stays empty, and reading it back returns at the
        ' IsEmptyElement check, so the list is Nothing again.
        If (m_StrangkoppelleitungData Is Nothing = False) Then
            writer.WriteStartElement(My.Resources.Strings.Strangkoppelleitungen)
            ' The count is the list size as text, so three items write "3".
            writer.WriteAttributeString(My.Resources.Strings.Anzahl, m_StrangkoppelleitungData.Count.ToString())
            For Each leitung As Strangkoppelleitung.Data In m_StrangkoppelleitungData
                writer.WriteStartElement(My.Resources.Strings.Strangkoppelleitung)
                leitung.WriteXml(writer)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
        End If
    End Sub
    Public Sub New()
    End Sub
    Public Sub New(ByVal p_StrangkoppelleitungData As List(Of Strangkoppelleitung.Data))
        Me.New()
        m_StrangkoppelleitungData = p_StrangkoppelleitungData
    End Sub
    ''' <summary>
    ''' Shadows Object.Equals with a shared form. Two Nothing arguments count as equal and one
    ''' Nothing as unequal, then the same rule applies to the two lists, then the counts must match,
    ''' and then the items are checked in order, so [a, b] against [a] fails at the count.
    ''' </summary>
    Public Shared Shadows Function Equals(ByVal objA As DataList, ByVal objB As DataList) As Boolean
        If (objA Is Nothing) Then
            If (objB Is Nothing = False) Then
                Return False
            End If
        End If
        If (objA Is Nothing = False) Then
            If (objB Is Nothing) Then
                Return False
            End If
        End If
        If (objA Is Nothing) Then
            If (objB Is Nothing) Then
                Return True
            End If
        End If
        If (objA.StrangkoppelleitungData Is Nothing) Then
            If (objB.StrangkoppelleitungData Is Nothing = False) Then
                Return False
            End If
        End If
        If (objA.StrangkoppelleitungData Is Nothing = False) Then
            If (objB.StrangkoppelleitungData Is Nothing) Then
                Return False
            End If
        End If
        If (objA.StrangkoppelleitungData Is Nothing) Then
            If (objB.StrangkoppelleitungData Is Nothing) Then
                Return True
            End If
        End If
        If (objA.StrangkoppelleitungData.Count <> objB.StrangkoppelleitungData.Count) Then
            Return False
        End If
        For i As Integer = 0 To objA.StrangkoppelleitungData.Count - 1 Step 1
            ' A Nothing item in only one list fails at once, and two Nothing items at the same
            ' position are passed on to Data.Equals.
            If (objA.StrangkoppelleitungData.Item(i) Is Nothing) Then
                If (objB.StrangkoppelleitungData.Item(i) Is Nothing = False) Then
                    Return False
                End If
            End If
            If (objA.StrangkoppelleitungData.Item(i) Is Nothing = False) Then
                If (objB.StrangkoppelleitungData.Item(i) Is Nothing) Then
                    Return False
                End If
            End If
            If (Strangkoppelleitung.Data.Equals(objA.StrangkoppelleitungData.Item(i), objB.StrangkoppelleitungData.Item(i)) = False) Then
                Return False
            End If
        Next
        Return True
    End Function
    Public Function Copy() As DataList
        Try
            If Me Is Nothing Then
                Return Nothing
            End If
            ' The copied list holds the same Data references, so changing an item through the copy
            ' also changes the original.
            Return New DataList(If(m_StrangkoppelleitungData Is Nothing, Nothing, New List(Of Strangkoppelleitung.Data)(m_StrangkoppelleitungData)))
        Catch ex As Exception
            ' Any exception is written to the console with its stack trace and turns into a
            ' Nothing result.
            Console.WriteLine(ex.Message + My.Resources.Strings.Strings_1118 + ex.StackTrace)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Both operators go through the shared Equals, so comparing with Nothing returns a result
    ''' without dereferencing.
    ''' </summary>
    Public Shared Operator =(ByVal objA As DataList, ByVal objB As DataList) As Boolean
        Return Equals(objA, objB)
    End Operator
    Public Shared Operator <>(ByVal objA As DataList, ByVal objB As DataList) As Boolean
        Return Not Equals(objA, objB)
    End Operator
    Public Property StrangkoppelleitungData() As List(Of Strangkoppelleitung.Data)
        Get
            Return m_StrangkoppelleitungData
        End Get
        Set(ByVal value As List(Of Strangkoppelleitung.Data))
            ' Stores the caller's list reference without copying it, so later changes to that list
            ' show up here.
            m_StrangkoppelleitungData = value
        End Set
    End Property

End Class
End Namespace
