' Holds a string layout: a count of strings, modules per string, an MPPT number, tilt,
' orientation, an internal wiring index and an optional IPVModul, and round-trips it through XML.
' WriteXml always emits six attributes plus, when a module is set, a child element carrying the
' module's assembly-qualified type name. ReadXml reads the attributes back, then walks the
' children and hands each element to XmlReaderSelect, which rebuilds the module by reflection and
' lets it read itself. Equality compares all scalar fields exactly and the modules only by
' Artikelnummer, and the = and <> operators go through the same shared Equals. Copy builds a new
' Data through the full constructor, so the copy and the original hold the same module object.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Galnelio.Interface.Strangverschaltung.Anschlussklemme
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Interface.Artikel

Namespace Anschlussklemme
    Public Class Data
        Implements IXmlSerializable
        Implements IData

        '--- private membervariables -------------------------
        Private m_AnzStrings As Integer
        Private m_AnzModuleProString As Integer
        ''' <summary>
        ''' -1 is the starting value of this field and of the tilt, orientation and wiring-index
        ''' fields, and ReadXml sets them back to -1 when the element carries only the two count
        ''' attributes.
        ''' </summary>
        Private m_MPPT As Integer = -1
        Private m_PVModul As IPVModul
        Private m_Ausrichtung As Double = -1
        Private m_Neigung As Double = -1 'in Grad
        Private m_InterneVerschaltungsIndex As Integer = -1

        ''' <summary>
        ''' No schema is provided; returning Nothing is what IXmlSerializable expects of
        ''' implementers.
        ''' </summary>
        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        ''' <summary>
        ''' Expects the reader on this object's own element; on a normal return it sits past that
        ''' element's end tag, or past the empty element. Any exception, including a failed number
        ''' conversion or the InvalidCastException from XmlReaderSelect, is written to the console
        ''' and not rethrown, so fields read before the failure keep their new values and the rest
        ''' keep their old ones.
        ''' </summary>
        Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml

            Dim sPrevNodeName As String
            Try

                If reader.HasAttributes Then
                    ' Exactly two attributes means only the two counts are stored, so the other
                    ' four fields are reset to -1 instead of keeping earlier values; any other
                    ' count reads all six attributes by the names WriteXml uses.
                    Select Case reader.AttributeCount
                        Case 2
                            m_AnzStrings = XmlConvert.ToInt32(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1288)))
                            m_AnzModuleProString = XmlConvert.ToInt32(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1312)))
                            m_Neigung = -1
                            m_Ausrichtung = -1
                            m_InterneVerschaltungsIndex = -1
                            m_MPPT = -1

                        Case Else
                            m_AnzStrings = XmlConvert.ToInt32(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1288)))
                            m_AnzModuleProString = XmlConvert.ToInt32(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1312)))
                            m_Neigung = XmlConvert.ToDouble(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1352)))
                            m_Ausrichtung = XmlConvert.ToDouble(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1370)))
                            m_InterneVerschaltungsIndex = XmlConvert.ToInt32(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1396)))
                            m_MPPT = XmlConvert.ToInt32(reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1450)))
                    End Select
                End If

                ' A self-closing element has no children to visit; ReadElementString consumes it
                ' so the reader ends past it, as in the non-empty path.
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Return
                End If

                ' The element name is remembered so the loop can stop at the matching end tag,
                ' whatever name the caller gave this element.
                sPrevNodeName = reader.LocalName
                reader.ReadStartElement(sPrevNodeName)

                ' Elements are offered to XmlReaderSelect; one it does not claim is stepped into
                ' by a single Read, so its own children are visited by this same loop. Text,
                ' whitespace and other nodes are skipped, and reaching the end of input leaves the
                ' method without consuming an end tag.
                While Not (reader.LocalName = sPrevNodeName And reader.NodeType = XmlNodeType.EndElement)
                    If reader.NodeType = XmlNodeType.Element Then
                        If Not Me.XmlReaderSelect(reader) Then
                            reader.Read()
                        End If
                    Else
                        If Not reader.Read() Then Return
                    End If
                End While
                ' Moves past this object's end tag, leaving the reader on whatever follows for the
                ' caller.
                reader.Read()

            Catch e As Exception
                Console.WriteLine(e.Message & r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(980) & e.StackTrace)
            End Try

        End Sub

        ''' <summary>
        ''' Returns True when it consumed the current element, telling ReadXml not to advance again;
        ''' only the module element written by WriteXml is claimed, any other name returns False
        ''' untouched.
        ''' </summary>
        Public Function XmlReaderSelect(ByVal reader As XmlReader) As Boolean

            Dim readobj As String = reader.LocalName
            If readobj <> r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1462) Then
                Return False
            End If

            ' The type attribute holds the assembly-qualified name WriteXml stored, which
            ' Type.GetType resolves; if it cannot be resolved the result is Nothing, the whole
            ' element is skipped and m_PVModul keeps its previous value.
            Dim typeString As String = reader.GetAttribute(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1162))
            Dim actualtype As Type = Type.GetType(typeString)

            If actualtype IsNot Nothing Then
                ' The resolved type must implement both IPVModul and IXmlSerializable before it is
                ' instantiated; otherwise the InvalidCastException, naming the type, propagates to
                ' the handler in ReadXml.
                If Not GetType(IPVModul).IsAssignableFrom(actualtype) OrElse Not GetType(IXmlSerializable).IsAssignableFrom(actualtype) Then
                    Throw New InvalidCastException(actualtype.FullName)
                End If
                ' CreateInstance with no arguments calls the type's public parameterless
                ' constructor; the new module then reads its own content starting at this element.
                m_PVModul = DirectCast(actualtype.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), IPVModul)
                Me.m_PVModul.ReadXml(reader)
            Else
                reader.Skip()
            End If

            Return True

        End Function

        ''' <summary>
        ''' Writes only attributes and an optional child, since the enclosing element is opened and
        ''' closed by the caller as IXmlSerializable requires. All six attributes are always
        ''' written, so ReadXml on this output takes its full branch, and unset values go out as -1.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml

            writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1288), XmlConvert.ToString(m_AnzStrings))
            writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1312), XmlConvert.ToString(m_AnzModuleProString))
            writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1352), XmlConvert.ToString(m_Neigung))
            writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1370), XmlConvert.ToString(m_Ausrichtung))
            writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1396), XmlConvert.ToString(m_InterneVerschaltungsIndex))
            writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1450), XmlConvert.ToString(m_MPPT))

            ' The module is nested as its own element tagged with its runtime type's
            ' assembly-qualified name, which XmlReaderSelect needs to recreate the same concrete
            ' class.
            If Me.m_PVModul IsNot Nothing Then
                writer.WriteStartElement(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1462))
                writer.WriteAttributeString(r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1162), m_PVModul.GetType().AssemblyQualifiedName)
                m_PVModul.WriteXml(writer)
                writer.WriteEndElement()
            End If

        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The parameter order differs from the field order: modules per string comes before the
        ''' string count, and the wiring index before tilt and orientation. A Nothing module leaves
        ''' the field at Nothing.
        ''' </summary>
        Public Sub New(ByVal p_AnzModuleProString As Integer, ByVal p_AnzStrings As Integer, ByVal p_MPPT As Integer, ByVal p_InterneVerschaltungsIndex As Integer, ByVal p_Neigung As Double, ByVal p_Ausrichtung As Double, ByVal p_PVModul As IPVModul)
            MyBase.New()
            m_AnzModuleProString = p_AnzModuleProString
            m_AnzStrings = p_AnzStrings
            m_MPPT = p_MPPT
            m_Neigung = p_Neigung
            m_Ausrichtung = p_Ausrichtung
            If p_PVModul IsNot Nothing Then
                m_PVModul = p_PVModul
            End If
            m_InterneVerschaltungsIndex = p_InterneVerschaltungsIndex
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            'Check for null and compare run-time types.
            Return Data.Equals(Me, obj)
        End Function

        ''' <summary>
        ''' Uses only the modules-per-string count, which the shared Equals also compares, so
        ''' objects that are equal always share a hash code.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.AnzahlModuleProString
        End Function

        ''' <summary>
        ''' Also backs the instance Equals and both operators. The same reference or two Nothings
        ''' give True, a single Nothing gives False, and differing runtime types are never equal, so
        ''' a subclass instance never equals a plain Data. Arguments that are not Data fall back to
        ''' their own Equals.
        ''' </summary>
        Public Overloads Shared Function Equals(ByVal x1 As Object, ByVal x2 As Object) As Boolean
            If x1 Is x2 Then Return True
            If x1 Is Nothing Then Return False
            If x2 Is Nothing Then Return False
            If x1.GetType().Equals(x2.GetType()) = False Then Return False
            If Not TypeOf x1 Is Data Then Return x1.Equals(x2)

            Dim objData1 As Data = DirectCast(x1, Data)
            Dim objData2 As Data = DirectCast(x2, Data)

            If objData1.AnzahlModuleProString <> objData2.AnzahlModuleProString Then Return False
            If objData1.AnzahlStrings <> objData2.AnzahlStrings Then Return False
            If objData1.MPPT <> objData2.MPPT Then Return False
            ' Tilt and orientation are compared exactly as doubles, so values that differ only by
            ' rounding, such as 30 and 30.000000001, count as different.
            If objData1.Neigung <> objData2.Neigung Then Return False
            If objData1.Ausrichtung <> objData2.Ausrichtung Then Return False
            If objData1.InterneVerschaltungsIndex <> objData2.InterneVerschaltungsIndex Then Return False
            ' Two missing modules count as equal; one missing and one present do not.
            If objData1.PVModul Is Nothing AndAlso objData2.PVModul IsNot Nothing Then Return False
            If objData1.PVModul IsNot Nothing AndAlso objData2.PVModul Is Nothing Then Return False
            If objData1.PVModul IsNot Nothing AndAlso objData2.PVModul IsNot Nothing Then
                ' Modules are equal when their Artikelnummer matches.
                If objData1.PVModul.Artikelnummer <> objData2.PVModul.Artikelnummer Then Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Because this goes through the shared Equals, comparing two Nothing references gives True
        ''' rather than throwing.
        ''' </summary>
        Public Shared Operator =(ByVal objA As Data, ByVal objB As Data) As Boolean
            Return Data.Equals(objA, objB)
        End Operator

        Public Shared Operator <>(ByVal objA As Data, ByVal objB As Data) As Boolean
            Return Data.Equals(objA, objB) = False
        End Operator

        ''' <summary>
        ''' The new object shares the module reference with this one, so changes made through either
        ''' PVModul are seen by both.
        ''' </summary>
        Public Function Copy() As Data
            If Me Is Nothing Then Return Nothing
            Return (New Data(Me.m_AnzModuleProString, Me.m_AnzStrings, Me.m_MPPT, Me.m_InterneVerschaltungsIndex, Me.m_Neigung, Me.m_Ausrichtung, Me.m_PVModul))
        End Function

        '--- properties ----------------------------------------
        Public Property AnzahlStrings As Integer Implements IData.AnzahlStrings
            Get
                Return m_AnzStrings
            End Get
            Set(value As Integer)
                m_AnzStrings = value
            End Set
        End Property

        Public Property AnzahlModuleProString As Integer Implements IData.AnzahlModuleProString
            Get
                Return Me.m_AnzModuleProString
            End Get
            Set(value As Integer)
                Me.m_AnzModuleProString = value
            End Set
        End Property

        Public Property MPPT As Integer Implements IData.MPPT
            Get
                Return Me.m_MPPT
            End Get
            Set(value As Integer)
                Me.m_MPPT = value
            End Set
        End Property

        Public Property PVModul As IPVModul Implements IData.PVModul
            Get
                Return Me.m_PVModul
            End Get
            Set(value As IPVModul)
                Me.m_PVModul = value
            End Set
        End Property

        Public Property Ausrichtung As Double Implements IData.Ausrichtung
            Get
                Return Me.m_Ausrichtung
            End Get
            Set(value As Double)
                Me.m_Ausrichtung = value
            End Set
        End Property

        Public Property Neigung As Double Implements IData.Neigung
            Get
                Return Me.m_Neigung
            End Get

            Set(value As Double)
                Me.m_Neigung = value
            End Set
        End Property

        Public Property InterneVerschaltungsIndex As Integer Implements IData.InterneVerschaltungsIndex
            Get
                Return Me.m_InterneVerschaltungsIndex
            End Get
            Set(Value As Integer)
                Me.m_InterneVerschaltungsIndex = Value
            End Set
        End Property

        '------ public functions and subs ---------------------------------------------------------------
        Public Function getAnzahlModule() As Integer Implements IData.getAnzahlModule
            ' Total module count, for example 3 strings of 12 modules give 36; neither factor is
            ' checked, so a 0 or -1 carries straight into the product.
            Return Me.AnzahlModuleProString * Me.AnzahlStrings

        End Function
        Public Overrides Function ToString() As String

            ' Both counts must be non-zero to build the count text, for example 3 strings of 12
            ' modules give 3, then a separator text, then 12; if either count is 0 a fixed
            ' fallback text is returned instead.
            If Me.AnzahlStrings <> 0 AndAlso Me.AnzahlModuleProString <> 0 Then
                Dim intAnzahlStrings As Integer = Me.AnzahlStrings

                Return intAnzahlStrings.ToString() & r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1494) & Me.AnzahlModuleProString.ToString()
            End If
            Return r3a7Jn5eyWbdTV7cy4.EF1Gv3qoSdtl92ZOCB.U8IPZoo1I(1480)
        End Function

    End Class
End Namespace
