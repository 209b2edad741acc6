Imports System.IO
Imports System.Xml

Imports Galnelio
Imports Galnelio.Berechnung.Verkabelung

Imports System.Reflection
Imports System.Xml.Serialization
Imports Galnelio.Interface.Elektrik

Imports Galnelio.Helper

Namespace Verkabelung
''' <summary>
'''   Liste die Alle Strecken beinhaltet die für einen Daten See berechnet wurdem sind
''' </summary>
Public Class StreckeList
    Implements IXmlSerializable


    ' Namen der XML-Elemente und -Attribute einer Streckenliste (ReadXml/WriteXml).
    Private Const c_ItemsString As String = "Items"
    ''' <summary>
    ''' Keeps an ordered array of IStrecke segments together with a start and an end index, and
    ''' converts that state to and from XML. Callers grow the array one slot at a time through
    ''' addStrecke, or read and replace slots by position. WriteXml stores each non-empty segment
    ''' with its assembly-qualified type name, and ReadXml uses that name to create the matching
    ''' concrete type by reflection before the segment reads its own data. Copy clones every segment
    ''' through IStrecke.Copy, while the shared Equals compares both indices and then the segments
    ''' at each position.
    ''' </summary>
    Private Const c_countString As String = "Count"
    Private Const c_typString As String = "Strecke"
    Private Const c_Name As String = "Typ"
    Private Const c_end As String = "EndIndex"
    Private Const c_start As String = "StartIndex"

    ''' <summary>
    ''' Public backing array, so the class itself and callers can replace it directly; it is Nothing
    ''' until the first add and again after Clear.
    ''' </summary>
    Public m_arrVerkableungStreckeListe()   As IStrecke

    Private m_startIndex As Integer
    Private m_endIndex   As Integer

#Region "Construktoren"
    Sub New()
        m_arrVerkableungStreckeListe    = Nothing
    End Sub

    Sub New(ByVal p_Startindex As Integer, ByVal p_endindex As Integer)
        m_arrVerkableungStreckeListe    = Nothing
        StartIndex  = p_Startindex
        EndIndex    = p_endindex
    End Sub

    Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

        Dim root        As String                           'Name des umgebenden XML-Elements
        Dim iCount      As Integer                          'Index
        Dim count       As Integer                          'Menge der Items
        Dim Items()     As IStrecke                         'Arbeitsvariable um die XML-Items zu lesen
        Dim Item        As IStrecke                         'Arbeitsvariable um die XML-Items zu lesen
        Dim ItemTyp     As System.Type                      'Arbeitsvariable um die XML-Items zu lesen
        Dim ItemName    As String                           'Arbeitsvariable um die XML-Items zu lesen
        Dim typString   As String                           'Arbeitsvariable um die XML-Items zu lesen
        Dim name        As String                           'Arbeitsvariable um die XML-Items zu lesen

        Try
            ' An empty wrapper element carries no segments, so the array keeps whatever value it
            ' already had.
            If reader.IsEmptyElement = True Then                  'XML-Element leer?
                reader.ReadElementString()
                Exit Sub
            End If

            root = reader.LocalName                               'Elementnamen lesen
            reader.ReadStartElement(root)                         'XML-Element überspringen

            ' The outer loop handles the children of the wrapper, which WriteXml produces as one
            ' Items element holding the Strecke children followed by EndIndex and StartIndex.
            Do While Not (reader.LocalName = root And reader.NodeType = XmlNodeType.EndElement)
                If reader.NodeType = XmlNodeType.Element Then
                    name = reader.LocalName                       'Elementname lesen

                    If name = c_ItemsString Then
                        ' A missing or non-numeric Count attribute makes this conversion throw;
                        ' the Catch below logs the error and rethrows it.
                        count = XmlConvert.ToInt32(reader.GetAttribute(c_countString)) 'Menge der Items aus Attributen lesen

                        ' With Count 0 this is ReDim Items(-1), an array of length 0 rather than
                        ' Nothing. If fewer readable segments follow than Count announces, the
                        ' tail slots stay Nothing: Count 3 with two readable segments yields a
                        ' length of 3 with slot 2 empty. More segments than Count run past the
                        ' array and throw.
                        ReDim Items(count - 1)                    'Items Array mit der Anzahl Items erstellen

                        If reader.IsEmptyElement = True Then
                            reader.ReadElementString()
                            m_arrVerkableungStreckeListe = Items
                            Exit Sub
                        End If

                        iCount = 0
                        ItemName = reader.LocalName               'Elementname lesen
                        reader.ReadStartElement(ItemName)         'XML-Element überspringen

                        Do While Not (reader.LocalName = ItemName And reader.NodeType = XmlNodeType.EndElement)
                            If reader.NodeType = XmlNodeType.Element Then
                                ' WriteXml places EndIndex and StartIndex inside Items after the
                                ' segments, so the first non-Strecke element ends this inner loop.
                                ' The outer loop then meets that element and reads the index
                                ' value.
                                If reader.LocalName <> c_typString Then Exit Do

                                typString = reader.GetAttribute(c_Name)
                                ' The single-argument Type.GetType returns Nothing for a name it
                                ' cannot resolve, which IstStreckenTyp rejects.
                                ItemTyp = System.Type.GetType(typString)
                                If Not IstStreckenTyp(ItemTyp) Then
                                    ItemTyp = System.Type.GetType("StandardStrecke")
                                End If

                                If IstStreckenTyp(ItemTyp) Then
                                    ' CreateInstance calls a public parameterless constructor, so
                                    ' every serialized segment type needs one. Each item must
                                    ' consume its own Strecke element in ReadXml, otherwise this
                                    ' loop would read that element's content again.
                                    Item = CType(ItemTyp.InvokeMember(Nothing, BindingFlags.CreateInstance, Nothing, Nothing, Nothing), IStrecke)
                                    Item.ReadXml(reader)
                                    Items(iCount) = Item
                                    iCount += 1
                                Else
                                    ' Unusable elements are skipped whole and iCount does not
                                    ' advance, so the later segments move up one slot.
                                    reader.Skip()
                                End If
                            ElseIf Not reader.Read() Then
                                Exit Do
                            End If
                        Loop

                        m_arrVerkableungStreckeListe = Items
                    ElseIf name = c_end Then
                        ' Both indices are matched by element name, so their order in the XML does
                        ' not matter.
                        m_endIndex = Galnelio.Helper.XML.XMLStringToInt32(reader.ReadElementString(), 0)
                    ElseIf name = c_start Then
                        m_startIndex = Galnelio.Helper.XML.XMLStringToInt32(reader.ReadElementString(), 0)
                    Else
                        reader.ReadElementString()
                    End If
                ElseIf Not reader.Read() Then
                    Exit Sub
                End If
            Loop

            reader.ReadEndElement()
        Catch ex As Exception
            Console.WriteLine("Problems while reading the xml file." & ex.Message & vbCrLf & ex.StackTrace)
            Throw
        End Try

    End Sub

    Private Shared Function IstStreckenTyp(ByVal p_typ As System.Type) As Boolean
        ' Interfaces count as abstract, so only a concrete class that implements IStrecke can be
        ' instantiated.
        Return p_typ IsNot Nothing AndAlso Not p_typ.IsAbstract AndAlso GetType(IStrecke).IsAssignableFrom(p_typ)
    End Function

    Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

        writer.WriteStartElement(c_ItemsString)
        ' Only non-empty slots are counted and written, so Count always matches the number of
        ' Strecke elements. An array of three slots with one Nothing writes Count="2" and reads
        ' back with a length of 2, with the later segments moved up.
        Dim anzahl As Integer = 0
        If m_arrVerkableungStreckeListe IsNot Nothing Then
            For Each Item As IStrecke In m_arrVerkableungStreckeListe
                If Item IsNot Nothing Then anzahl += 1
            Next
        End If
        writer.WriteAttributeString(c_countString, anzahl.ToString())
        If m_arrVerkableungStreckeListe IsNot Nothing Then
            For Each Item As IStrecke In m_arrVerkableungStreckeListe
                If Item Is Nothing Then Continue For
                writer.WriteStartElement(c_typString)
                ' The type name comes from the item's gettyp and is written in its
                ' assembly-qualified form, so ReadXml can resolve it with Type.GetType across
                ' assemblies.
                writer.WriteAttributeString(c_Name, Item.gettyp.AssemblyQualifiedName)
                Item.WriteXml(writer)
                writer.WriteEndElement()
            Next
        End If
        ' Written inside the still-open Items element, which matches what the inner loop of
        ' ReadXml expects.
        writer.WriteElementString(c_end, XmlConvert.ToString(m_endIndex))
        writer.WriteElementString(c_start, XmlConvert.ToString(m_startIndex))
        writer.WriteEndElement()
    End Sub

#End Region

    Function getLength() As Integer
        If m_arrVerkableungStreckeListe Is Nothing Then Return 0
        ' Counts slots, including empty ones.
        Return m_arrVerkableungStreckeListe.GetLength(0)
    End Function

#Region "Properties"
    Public Property StartIndex() As Integer
        Get
            Return Me.m_startIndex
        End Get
        Set(ByVal value As Integer)
            Me.m_startIndex = value
        End Set
    End Property
    Public Property EndIndex() As Integer
        Get
            Return Me.m_endIndex
        End Get
        Set(ByVal value As Integer)
            Me.m_endIndex = value
        End Set
    End Property
#End Region


    ''' <summary>
    '''  Funktion zum einfügen von Einer Strecke in die Strecken Liste
    ''' </summary>
    ''' <param name="p_neueStrecke">Strecke die eingefügt werden soll</param>
    ''' <returns></returns>
    Function addStrecke(ByVal p_neueStrecke As IStrecke) As Boolean

        Dim tempStreckeList()    As IStrecke

        ' The first add creates a one-slot array.
        If m_arrVerkableungStreckeListe Is Nothing Then
            ReDim tempStreckeList(0)
            tempStreckeList(0) = p_neueStrecke
            m_arrVerkableungStreckeListe = tempStreckeList
        Else
            ' ReDim Preserve copies the array into one that is one slot longer: a length of 2
            ' becomes 3 and the new segment goes to index 2. Adding n segments therefore copies
            ' the array n times. A Nothing argument is stored like any other value.
            ReDim Preserve m_arrVerkableungStreckeListe(m_arrVerkableungStreckeListe.GetLength(0))
            m_arrVerkableungStreckeListe(m_arrVerkableungStreckeListe.GetLength(0) - 1) = p_neueStrecke
        End If

        ' There is no failure path, so the result is always True.
        Return True
    End Function
    ''' <summary>
    ''' Funktion um die Array liste mit der Strecke liste zu zurück zu geben
    ''' </summary>
    ''' <returns> Array List mit Strecken  </returns>
    Function getKabelStreckenListen() As IStrecke()
        ' Returns the internal array itself, not a copy, so changes the caller makes to its slots
        ' change this list; the result is Nothing for an empty list.
        Return Me.m_arrVerkableungStreckeListe
    End Function
    ''' <summary>
    ''' Funktion um eine Strecke mit Literal Index zug zeben
    ''' </summary>
    ''' <returns> Array List mit den Verkabel Strecken </returns>
    Function getkabelstreckeMitPosindex(ByVal p_PositionsIndex As Integer) As IStrecke
        ' Valid positions are 0 through length minus 1. Outside that range, or when there is no
        ' array, the result is Nothing, just as it is for an empty slot.
        If Not m_arrVerkableungStreckeListe Is Nothing AndAlso Not p_PositionsIndex < 0 AndAlso Not p_PositionsIndex > m_arrVerkableungStreckeListe.GetLength(0) - 1 Then
            Return Me.m_arrVerkableungStreckeListe(p_PositionsIndex)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Funktion um eine Verkabelstrecke mit Literal Index zu zu weisen
    ''' </summary>
    Sub setkabelstreckeMitStartPosindex(ByVal p_PositionsIndex As Integer, ByVal p_kabelStrecken As IStrecke)
        ' Only replaces an existing slot; an out-of-range position is ignored silently and never
        ' grows the array.
        If Not m_arrVerkableungStreckeListe Is Nothing AndAlso Not p_PositionsIndex < 0 AndAlso Not p_PositionsIndex > m_arrVerkableungStreckeListe.GetLength(0) - 1 Then
            Me.m_arrVerkableungStreckeListe(p_PositionsIndex) = p_kabelStrecken
        End If
        Return


    End Sub
    ''' <summary>
    '''   Funktion zum einfügen einer Strecke in die Stecken Liste
    ''' </summary>
    ''' <param name="p_neueStrecke">Strecke mit parametern</param>
    ''' <returns> </returns>
    Function addVerkableungStrecke(ByVal p_neueStrecke As IStrecke) As Boolean
        Return addStrecke(p_neueStrecke)

    End Function

    ''' <summary>
    '''   Funktion um die Strecken aus dem Array zu löschen
    ''' </summary>
    Sub Clear()
        ' Whatever the array held before, the end state is Nothing, so getLength returns 0 and
        ' addStrecke starts a new array.
        ReDim Preserve m_arrVerkableungStreckeListe(0)
        m_arrVerkableungStreckeListe = Nothing
    End Sub

    ''' <summary>
    '''   Funktion um eine Kopie zu erstellen
    ''' </summary>
    ''' <returns></returns>
    Function Copy() As StreckeList
        ' The start and end indices are passed on through the constructor.
        Dim copyStreckenListe As New StreckeList(StartIndex, EndIndex)
        Dim tempStreckeList() As IStrecke
        With copyStreckenListe
            If m_arrVerkableungStreckeListe IsNot Nothing Then
                For Each Strecke As IStrecke In m_arrVerkableungStreckeListe
                    ' Ueberprüfen einer vorhanden Stercken-listen
                    If .m_arrVerkableungStreckeListe Is Nothing Then
                        'Arrays werden neu dimensioniert
                        ReDim tempStreckeList(0)
                        ' Each segment is cloned through its own Copy, so the two lists share no
                        ' segment objects. An empty slot would fail here, so Copy expects every
                        ' slot to be filled.
                        tempStreckeList(0) = CType(Strecke.Copy(), IStrecke)
                        .m_arrVerkableungStreckeListe = tempStreckeList
                    Else
                        ReDim Preserve .m_arrVerkableungStreckeListe(.m_arrVerkableungStreckeListe.GetLength(0))
                        .m_arrVerkableungStreckeListe(.m_arrVerkableungStreckeListe.GetLength(0) - 1) = CType(Strecke.Copy(), IStrecke)
                    End If
                Next
            End If
        End With

        Return copyStreckenListe
    End Function

    ''' <summary>
    ''' Shared overload taking two lists; it compares values, while the identity of the lists plays
    ''' no part.
    ''' </summary>
    Overloads Shared Function Equals(ByVal objA As StreckeList, ByVal objB As StreckeList) As Boolean

        If (objA Is Nothing And objB IsNot Nothing) Then
            Return False
        End If

        If (objA IsNot Nothing And objB Is Nothing) Then
            Return False
        End If

        ' Two Nothing lists are equal; one Nothing and one existing list are not.
        If (objA Is Nothing And objB Is Nothing) Then
            Return True
        End If

        If (objA.StartIndex <> objB.StartIndex Or objA.EndIndex <> objB.EndIndex) Then
            Return False
        End If

        ' A Nothing array and a length-0 array count as different, so a cleared list does not
        ' equal one read back with Count="0".
        If (objA.m_arrVerkableungStreckeListe Is Nothing And objB.m_arrVerkableungStreckeListe IsNot Nothing) Then
            Return False
        End If

        If (objA.m_arrVerkableungStreckeListe IsNot Nothing And objB.m_arrVerkableungStreckeListe Is Nothing) Then
            Return False
        End If

        If (objA.m_arrVerkableungStreckeListe Is Nothing And objB.m_arrVerkableungStreckeListe Is Nothing) Then
            Return True
        End If

        If (objA.m_arrVerkableungStreckeListe.GetLength(0) <> objB.m_arrVerkableungStreckeListe.GetLength(0)) Then
            Return False
        End If

        ' Die Strecken werden an gleicher Position mit ihren Werten verglichen.
        For i As Integer = 0 To objA.m_arrVerkableungStreckeListe.GetLength(0) - 1
            Dim streckeA As IStrecke = objA.m_arrVerkableungStreckeListe(i)
            Dim streckeB As IStrecke = objB.m_arrVerkableungStreckeListe(i)
            ' Two empty slots at the same position are equal; an empty slot against a filled one
            ' is not.
            If streckeA Is Nothing Or streckeB Is Nothing Then
                If streckeA IsNot streckeB Then Return False
            ElseIf streckeA.EinfacheLaenge_m <> streckeB.EinfacheLaenge_m Or streckeA.DachID <> streckeB.DachID _
                Or Not Object.Equals(streckeA.Anschluss, streckeB.Anschluss) Or Not Object.Equals(streckeA.Stecker, streckeB.Stecker) _
                Or Not Object.Equals(streckeA.StreckenTyp, streckeB.StreckenTyp) Or Not Object.Equals(streckeA.Kabel, streckeB.Kabel) Then
                ' Only EinfacheLaenge_m, DachID, Anschluss, Stecker, StreckenTyp and Kabel decide
                ' equality; other data of the segments is not compared.
                Return False
            End If
        Next
        Return True
    End Function

End Class
End Namespace
