' Holds two IVerbindung connections, m_YSteckerStecker and m_YSteckerBuchse, on top of the Base
' step data, and stores them in XML. WriteXml writes the base content and then one child element
' per non-null connection, tagged with its assembly-qualified type name. ReadXml reads that name
' back, builds the type by reflection and lets the new object read its own element. Equality and
' Copy both work on the same connection references.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Stufe
	Public Class YStecker
		Inherits Base

#Region "privates Feld"

#Region "darin verschaltete Strukturen"

		Private m_YSteckerStecker As [Interface].Elektrik.IVerbindung
		Private m_YSteckerBuchse As [Interface].Elektrik.IVerbindung

#End Region

#End Region

#Region "Xml Serialisierungsmethoden"

		Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
			Return Nothing
		End Function

		''' <summary>
		''' Accepts only concrete types that implement both IVerbindung and IXmlSerializable. A name
		''' that Type.GetType cannot resolve gives Nothing here, so that element is skipped instead
		''' of failing in InvokeMember.
		''' </summary>
		Private Shared Function IstVerbindungsTyp(ByVal t As Type) As Boolean
			Return t IsNot Nothing AndAlso Not t.IsAbstract _
				AndAlso GetType([Interface].Elektrik.IVerbindung).IsAssignableFrom(t) _
				AndAlso GetType(IXmlSerializable).IsAssignableFrom(t)
		End Function

		Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
			Dim startelement As String
			Dim string_member As String
			Dim member As Type
			Dim element As String
			Try
				If reader.IsEmptyElement Then
					reader.ReadElementString()
				Else
					startelement = reader.LocalName
					reader.ReadStartElement(startelement)
					' Loops until the end tag whose local name matches the element opened above.
					' Child elements are dispatched by name.
					Do Until reader.LocalName = startelement And reader.NodeType = XmlNodeType.EndElement
						If reader.NodeType = XmlNodeType.Element Then
							element = reader.LocalName
							If element = "Base" Then
								MyBase.ReadXml(reader)
							ElseIf element = NameOf(m_YSteckerStecker) Then
								' NameOf(System.Object) yields "Object", the same attribute name
								' WriteXml uses for the type name.
								string_member = reader.GetAttribute(NameOf(System.Object))
								member = Type.GetType(string_member)
								If IstVerbindungsTyp(member) Then
									' CreateInstance with no arguments calls the parameterless
									' constructor. The new object must read its whole element, end
									' tag included, or this loop would see that element again.
									m_YSteckerStecker = CType(member.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IVerbindung)
									CType(m_YSteckerStecker, IXmlSerializable).ReadXml(reader)
								Else
									' An unsuitable type drops the whole subtree, and the field
									' keeps its current value.
									reader.Skip()
								End If
							ElseIf element = NameOf(m_YSteckerBuchse) Then
								string_member = reader.GetAttribute(NameOf(System.Object))
								member = Type.GetType(string_member)
								If IstVerbindungsTyp(member) Then
									m_YSteckerBuchse = CType(member.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IVerbindung)
									CType(m_YSteckerBuchse, IXmlSerializable).ReadXml(reader)
								Else
									reader.Skip()
								End If
							Else
								' Unknown elements are read as text-only content. One with child
								' elements throws, which ends up in the Catch below.
								reader.ReadElementString()
							End If
						Else
							' Moves past whitespace and other non-element nodes. At end of input
							' the method returns without reading the end tag.
							If Not reader.Read() Then Return
						End If
					Loop
					reader.ReadEndElement()
				End If
			Catch ex As Exception
				' Errors are only printed to the console. Fields already assigned before the
				' failure stay assigned.
				Console.WriteLine(ex.Message & " " & ex.StackTrace)
			End Try
		End Sub

		Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
			MyBase.WriteXml(writer)
			' A Nothing connection writes no element, so reading back leaves that field Nothing on
			' a fresh instance.
			If m_YSteckerStecker IsNot Nothing Then
				writer.WriteStartElement(NameOf(m_YSteckerStecker))
				writer.WriteAttributeString(NameOf(System.Object), m_YSteckerStecker.GetType().AssemblyQualifiedName)
				CType(m_YSteckerStecker, IXmlSerializable).WriteXml(writer)
				writer.WriteEndElement()
			End If
			If m_YSteckerBuchse IsNot Nothing Then
				writer.WriteStartElement(NameOf(m_YSteckerBuchse))
				writer.WriteAttributeString(NameOf(System.Object), m_YSteckerBuchse.GetType().AssemblyQualifiedName)
				CType(m_YSteckerBuchse, IXmlSerializable).WriteXml(writer)
				writer.WriteEndElement()
			End If
		End Sub

#End Region

#Region "Konstruktor"

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal p_YSteckerStecker As [Interface].Elektrik.IVerbindung, ByVal p_YSteckerBuchse As [Interface].Elektrik.IVerbindung, ByVal p_anzahl As Integer, ByVal p_anzahlListe As List(Of Integer))
			Me.New()
			Me.YSteckerStecker = p_YSteckerStecker
			m_YSteckerBuchse = p_YSteckerBuchse
			Me.Anzahl = p_anzahl
			Me.AnzahlList = p_anzahlListe
		End Sub

#End Region

#Region "Vergleichsoperator"

		''' <summary>
		''' Two Nothing values are equal. The connections are compared with Object.Equals, which
		''' means same reference or their own Equals override. AnzahlList and base fields other than
		''' Anzahl are not compared.
		''' </summary>
		Public Overloads Shared Function Equals(ByVal objA As YStecker, ByVal objB As YStecker) As Boolean
			If objA Is Nothing Then
				If objB Is Nothing Then Return True Else Return False
			ElseIf objB Is Nothing Then
				Return False
			End If
			If Object.Equals(objA.YSteckerStecker, objB.YSteckerStecker) Then Else Return False
			If Object.Equals(objA.YSteckerBuchse, objB.YSteckerBuchse) Then Else Return False
			If objA.Anzahl = objB.Anzahl Then Else Return False
			Return True
		End Function

		Public Shared Operator =(ByVal objA As YStecker, ByVal objB As YStecker) As Boolean
			Return Equals(objA, objB)
		End Operator
		Public Shared Operator <>(ByVal objA As YStecker, ByVal objB As YStecker) As Boolean
			Return Not Equals(objA, objB)
		End Operator

#End Region

#Region "Copy"

		Public Overloads Function Copy() As YStecker
			Try
				If Me Is Nothing Then Return Nothing
				' Shallow copy: the new instance gets the same connection objects and the same
				' list reference.
				Return New YStecker(Me.YSteckerStecker, Me.YSteckerBuchse, Me.Anzahl, Me.AnzahlList)
			Catch ex As Exception
				Console.WriteLine("StufeReihe.Copy: " & ex.Message & " " & ex.StackTrace)
				Return Nothing
			End Try
		End Function

#End Region

		Public Property YSteckerStecker() As [Interface].Elektrik.IVerbindung
			Get
				Return m_YSteckerStecker
			End Get
			Set(value As [Interface].Elektrik.IVerbindung)
				m_YSteckerStecker = value
			End Set
		End Property

		Public Property YSteckerBuchse() As [Interface].Elektrik.IVerbindung
			Get
				Return m_YSteckerBuchse
			End Get
			Set(value As [Interface].Elektrik.IVerbindung)
				m_YSteckerBuchse = value
			End Set
		End Property
	End Class
End Namespace
