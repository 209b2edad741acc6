' Holds a count and an optional list of integers, and moves them to and from XML through
' IXmlSerializable. WriteXml emits the count and, when the list exists, the list; ReadXml walks
' the child elements of the current element and fills the same two fields. Equals and Copy compare
' and duplicate both values, and treat a missing list as different from an empty one. Both
' constructors run Init, the second one through Me.New.
Imports System.Linq
Imports System.Xml.Serialization
Namespace Stufe
Partial Public Class Base
    Implements IXmlSerializable

    Private m_Anzahl As Int32

    ''' <summary>
    ''' Nothing means the list is absent; WriteXml then leaves out the AnzahlList element.
    ''' </summary>
    Private m_AnzahlList As List(Of Int32)

    ''' <summary>
    ''' Gets an XML schema.
    ''' </summary>
    ''' <returns>An XML schema.</returns>
    Public Overridable Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function


    ''' <summary>
    ''' Reads the XML.
    ''' </summary>
    ''' <param name="reader">The reader.</param>
    Public Overridable Sub ReadXml(reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        Try
            ' An empty element carries no children, so it is consumed and the fields keep their
            ' current values.
            If reader.IsEmptyElement Then
                reader.ReadElementString()
                Return
            End If
            Dim elementName As String = reader.LocalName
            reader.ReadStartElement(elementName)
            ' The loop stops only at the end tag whose name matches the start tag read above, so
            ' nested elements of other names do not end it early.
            Do Until reader.LocalName = elementName And reader.NodeType = System.Xml.XmlNodeType.EndElement
                If reader.NodeType = System.Xml.XmlNodeType.Element Then
                    Dim PropertyName As String = reader.LocalName
                    Select Case PropertyName
                        Case "Anzahl"
                            Me.m_Anzahl = Helper.XML.XMLStringToInt32(reader.ReadElementString(), 0)
                        Case "AnzahlList"
                            ' Each AnzahlList element replaces the list with a fresh one rather
                            ' than appending to the old one.
                            Me.m_AnzahlList = New List(Of Int32)
                            Me.m_AnzahlList.AddRange(Helper.XML.ReadIntegerArray(reader))
                        Case Else
                            ' Unknown child elements are read and discarded so the loop can move
                            ' on.
                            reader.ReadElementString()
                    End Select
                Else
                    ' Text, whitespace and other non-element nodes are stepped over; if the stream
                    ' ends, the method returns without reading an end tag.
                    If Not reader.Read() Then
                        Return
                    End If
                End If
            Loop
            ' read the closing element
            reader.ReadEndElement()
        Catch ex As Exception
            ' Errors are written to the console and passed on to the caller; fields read before
            ' the failure keep their new values.
            Console.WriteLine(ex.Message & vbCrLf & ex.StackTrace)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes the XML.
    ''' </summary>
    ''' <param name="writer">The writer.</param>
    Public Overridable Sub WriteXml(writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        ' The element name is always "Base", even on derived types; ReadXml accepts any name
        ' because it reads whatever element it starts on.
        writer.WriteStartElement(GetType(Base).Name)
        writer.WriteElementString("Anzahl", System.Xml.XmlConvert.ToString((Me.Anzahl)))

        If m_AnzahlList IsNot Nothing Then
            Helper.XML.WriteIntegerArray(writer, "AnzahlList", m_AnzahlList.ToArray)
        End If

        writer.WriteEndElement()
    End Sub

    Public Sub New()
        MyBase.New()
        Init()
    End Sub

    Public Sub New(ByVal p_Anzahl As Int32, p_AnzahlListe As List(Of Int32))
        Me.New()
        Me.Anzahl = p_Anzahl
        ' The list reference is stored as given, so the caller and this object share it.
        AnzahlList = p_AnzahlListe
    End Sub

    ''' <summary>
    ''' Lists are compared element by element in order, so {1,2} and {2,1} are unequal, and a
    ''' Nothing list never equals an empty list.
    ''' </summary>
    Public Shared Function Equals(ByVal objA As Base, ByVal objB As Base) As Boolean
        'unequals to nothing
        If (objA Is Nothing) AndAlso (objB IsNot Nothing) Then
            Return False
        End If
        If (objA IsNot Nothing) AndAlso (objB Is Nothing) Then
            Return False
        End If
        If (objA Is Nothing) AndAlso (objB Is Nothing) Then
            Return True
        End If

        If (objA.Anzahl <> objB.Anzahl) Then
            Return False
        End If

        If ((objA.AnzahlList Is Nothing) AndAlso (objB.AnzahlList IsNot Nothing)) OrElse ((objA.AnzahlList IsNot Nothing) AndAlso (objB.AnzahlList Is Nothing)) Then
            Return False
        End If

        'pass the test
        If (objA.AnzahlList IsNot Nothing) AndAlso (objB.AnzahlList IsNot Nothing) Then
            If Not objA.AnzahlList.SequenceEqual(objB.AnzahlList) Then
                Return False
            End If
        End If

        Return True
    End Function


    Public Overridable Function Copy() As Base
        Try
            ' The list is copied so that changing the clone's list leaves the original unchanged,
            ' while a Nothing list stays Nothing.
            Dim Clone As New Base(Me.Anzahl, If(Me.AnzahlList Is Nothing, Nothing, New List(Of Int32)(Me.AnzahlList)))
            Return Clone

        Catch ex As Exception
            Console.WriteLine(ex.Message & vbCrLf & ex.StackTrace)
            ' On failure the error is written to the console, and callers get Nothing instead of
            ' an exception.
            Return Nothing
        End Try
    End Function
#Region "Properties"
    Public Property Anzahl() As Int32
        Get
            Return m_Anzahl
        End Get
        Set(ByVal Value As Int32)
            m_Anzahl = Value
        End Set
    End Property

    Public Property AnzahlList() As List(Of Int32)
        Get
            ' This returns the internal list itself, so changes made through it affect this
            ' object.
            Return m_AnzahlList
        End Get
        Set(ByVal Value As List(Of Int32))
            m_AnzahlList = Value
        End Set
    End Property
#End Region

End Class
End Namespace
