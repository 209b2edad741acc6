Imports Galnelio.Berechnung
Imports Galnelio.Typ
Imports Galnelio.[Interface]
Imports System.Xml.Serialization
Namespace Stufe
Partial Public Class Freischalter
    Inherits Stufe.Base

    Private m_Freischalter As [Interface].Elektrik.IFreischalter

    ''' <summary>
    ''' IXmlSerializable expects Nothing here.
    ''' </summary>
    Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Importiert Daten in Elemente der Klasse xy
    ''' </summary>
    ''' <param name="reader">
    ''' Der XmlReader um die Daten aus erstellten XML-Datei zu importieren
    ''' </param>
    Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
        Try
            Dim localName As String
            Dim freischalterTyp As Type
            Dim assemblyName As String
            If reader.IsEmptyElement Then
                ' An empty element is consumed and nothing is loaded.
                reader.ReadElementString()
            Else
                localName = reader.LocalName
                reader.ReadStartElement(localName)
                Dim fullName As String
                Do
                    ' The loop ends only at the end tag with the same name as the opening element.
                    ' The Base and Assembly children may come in any order.
                    If reader.LocalName = localName And reader.NodeType = Xml.XmlNodeType.EndElement Then
                        Exit Do
                    ElseIf reader.NodeType = Xml.XmlNodeType.Element Then
                        fullName = reader.LocalName
                        If fullName = "Base" Then
                            MyBase.ReadXml(reader)
                        ElseIf fullName = "Assembly" Then
                            assemblyName = reader.GetAttribute("AssemblyQualifiedName")
                            freischalterTyp = System.Type.GetType(assemblyName)
                            ' The type must implement both IFreischalter and IXmlSerializable.
                            ' Otherwise the whole Assembly element is skipped and m_Freischalter
                            ' keeps its earlier value.
                            If (freischalterTyp IsNot Nothing) _
                                AndAlso GetType([Interface].Elektrik.IFreischalter).IsAssignableFrom(freischalterTyp) _
                                AndAlso GetType(Xml.Serialization.IXmlSerializable).IsAssignableFrom(freischalterTyp) Then
                                ' CreateInstance with no arguments needs a public parameterless
                                ' constructor on the saved switch type.
                                m_Freischalter = CType(freischalterTyp.InvokeMember(Nothing, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), [Interface].Elektrik.IFreischalter)
                                ' The reader still sits on the Assembly element, so the switch's
                                ' own ReadXml reads its data from there.
                                CType(m_Freischalter, Xml.Serialization.IXmlSerializable).ReadXml(reader)
                            Else
                                reader.Skip()
                            End If
                        Else
                            ' Unknown child elements are read over and their content is dropped.
                            reader.ReadElementString()
                        End If
                    ElseIf Not reader.Read() Then
                        Exit Sub
                    End If

                Loop Until False
                reader.ReadEndElement()
            End If
        Catch ex As Exception
            ' Any error ends the import. What was read up to then stays in place.
            Console.WriteLine("FEHLER: " & ex.Message & "; " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Exportiert Elemente der Klasse xy in eine XML-Datei
    ''' </summary>
    ''' <param name="writer">
    ''' Der XmlWriter um die Daten in XML-Datei zu exportieren
    ''' </param>
    Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
        MyBase.WriteXml(writer)
        ' With no switch, no Assembly element is written, and reading such XML leaves
        ' m_Freischalter as Nothing.
        If m_Freischalter IsNot Nothing Then
            writer.WriteStartElement("Assembly")
            ' The full assembly-qualified name is saved so that ReadXml can recreate the same
            ' concrete switch type through Type.GetType.
            writer.WriteAttributeString("AssemblyQualifiedName", m_Freischalter.GetType().AssemblyQualifiedName)
            CType(m_Freischalter, Xml.Serialization.IXmlSerializable).WriteXml(writer)
            writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks>
    ''' Erstellt eine neue Instanz einer Klasse Freischalter. 
    ''' </remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Statische Gleichheitsprüfung
    ''' </summary>
    ''' <param name="objA">
    ''' Objekt A 
    ''' </param>
    ''' <param name="objB">
    ''' Objekt B 
    ''' </param>
    ''' <returns>
    ''' Rückgabewert wenn beide gleich sind
    ''' </returns>
    Overloads Public Shared Function Equals(ByVal objA As Freischalter, _
                                             ByVal objB As Freischalter) As Boolean
        If objA Is Nothing Then
            If objB Is Nothing Then
                Return True
            Else
                Return False
            End If
        Else
            If objB Is Nothing Then
                Return False
            End If
        End If

        ' Check each of the member variables for equality, returning 
        '  False if one of the comparisons is not equal. 
        '
        If objA.Freischalter Is Nothing And objB.Freischalter Is Nothing Then Return objA.Anzahl = objB.Anzahl
        If objA.Freischalter Is Nothing Then Return False
        If objB.Freischalter Is Nothing Then Return False
        If Not objA.Freischalter.Equals(objB.Freischalter) Then Return False
        If Not objA.Anzahl = objB.Anzahl Then Return False
        ' If here, the two objects are equal 
        Return True
    End Function

    ''' <summary>
    ''' Statischer operandenüberladener Gleichheitsvergleich.
    ''' </summary>
    ''' <param name="objA">
    ''' Objekt A
    ''' </param>
    ''' <param name="objB">
    ''' Objekt B
    ''' </param>
    ''' <returns>
    ''' Rückgabewert wenn beide gleich sind
    ''' </returns>
    Overloads Public Shared Operator =(ByVal objA As Freischalter, _
                                       ByVal objB As Freischalter) As Boolean
        Return Equals(objA, objB)
    End Operator

    ''' <summary>
    ''' Statischer operandenüberladener Gleichheitsvergleich.
    ''' </summary>
    ''' <param name="objA">Objekt A</param>
    ''' <param name="objB">Objekt B</param>
    ''' <returns>
    ''' Rückgabewert wenn beide ungleich sind
    ''' </returns>
    Overloads Public Shared Operator <>(ByVal objA As Freischalter, _
                                        ByVal objB As Freischalter) As Boolean
        Return Not Equals(objA, objB)
    End Operator

    ''' <summary>
    ''' Kopieet das Element
    ''' </summary>
    ''' <returns>
    ''' Rückgabewert die einen Kopie des Elementes
    ''' </returns>
    Public Shadows Function Copy() As Freischalter
        Try
            If Me Is Nothing Then
                Return Nothing
            End If
            Return New Freischalter(Me.Freischalter, Me.Anzahl)
        Catch ex As Exception
            Console.WriteLine(ex.Message & "; " & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get/Set Freischalter
    ''' </summary>
    Public Property Freischalter() As [Interface].Elektrik.IFreischalter
        Get
            Return m_Freischalter
        End Get
        Set(ByVal value As [Interface].Elektrik.IFreischalter)
            m_Freischalter = value
        End Set
    End Property


End Class
End Namespace
