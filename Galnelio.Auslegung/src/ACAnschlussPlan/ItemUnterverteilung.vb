Imports Galnelio.Auslegung.ACAnschlussPlan.Item
Imports Galnelio.Typ
Imports System.Xml.Serialization
Imports System.Xml

Namespace ACAnschlussPlan

    Public Class ItemUnterverteilung        ' Kabelberechnung

        Inherits Item

#Region "IXmlSerializable Implementation"

        Public Overrides Function GetSchema() As System.Xml.Schema.XmlSchema
            Return Nothing
        End Function

        Public Overrides Sub ReadXml(ByVal reader As System.Xml.XmlReader)
            Try
                ' An empty element has no children; reading it moves the reader past it and leaves
                ' every field at its current value.
                If reader.IsEmptyElement Then
                    Dim localname As String = reader.ReadElementString
                    Return
                End If
                Dim localname1 As String = reader.LocalName
                reader.ReadStartElement(localname1)
                ' Reads until the end tag with the element's own name. A "MyBase" child is handed
                ' to the base reader, and any other child element is skipped.
                While Not (reader.LocalName = localname1 And reader.NodeType = XmlNodeType.EndElement)
                    If reader.NodeType = XmlNodeType.Element Then
                        Select Case reader.LocalName
                            Case c_Item
                                MyBase.ReadXml(reader)
                            Case Else
                                reader.ReadElementString()
                        End Select
                    Else
                        ' Steps over whitespace and other non-element nodes. If the input ends
                        ' first, the method returns without reading an end tag.
                        If Not reader.Read() Then Return
                    End If
                End While
                reader.ReadEndElement()
            Catch e As Exception
                ' Exceptions are written to the console and then rethrown to the caller.
                Console.WriteLine("Fehler: " & e.Message & " - " & e.StackTrace)
                Throw
            End Try
        End Sub

        Public Overrides Sub WriteXml(ByVal writer As System.Xml.XmlWriter)
            ' This class writes no fields of its own.
            MyBase.WriteXml(writer)
        End Sub

#End Region

#Region "Constructor"

        ''' <summary>Erzeugt eine neue ItemUnterverteilung Instanz.</summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Methoden"

        ''' <summary>Vergleicht zwei ItemUnterverteilung Instanzen miteinander.</summary>
        ''' <param name="obj">Die Zweite Instanz, mit der verglichen werden soll.</param>
        ''' <returns>True, falls die beiden Instanzen identisch sind.</returns>
        Public Overloads Function Equals(ByVal obj As ItemUnterverteilung) As Boolean
            Return ItemUnterverteilung.Equals(Me, obj)
        End Function

        ''' <summary>Vergleicht zwei ItemUnterverteilung Instanzen miteinander.</summary>
        ''' <param name="objA">Die erste einer zwei Instanzen, die miteinander verglichen werden sollen.</param>
        ''' <param name="objB">Die zweite einer zwei Instanzen, die miteinander verglichen werden sollen.</param>
        ''' <returns>True, falls die beiden Instanzen identisch sind.</returns>
        Public Overloads Shared Function Equals(ByVal objA As ItemUnterverteilung, ByVal objB As ItemUnterverteilung) As Boolean
            ' The checks use Is rather than the = operator, because = calls back into this method.
            If (objA Is Nothing AndAlso objB Is Nothing) Then Return True

            If (objA Is Nothing OrElse objB Is Nothing) Then Return False

            ' Every field here must also be set in Copy, so that a copy compares equal to its
            ' source.
            If (objA.ID <> objB.ID) Then Return False

            If Not Galnelio.Typ.Kabelmaterial.Equals(objA.KabelMaterial, objB.KabelMaterial) Then Return False

            If Not Galnelio.Typ.KabelVerlegeart.Equals(objA.KabelVerlegeart, objB.KabelVerlegeart) Then Return False

            ' The values are compared exactly, with no tolerance.
            If (objA.KabelLaenge_m <> objB.KabelLaenge_m) Then Return False

            If (objA.KabelQuerschnitt_qmm <> objB.KabelQuerschnitt_qmm) Then Return False

            If (objA.Spannungsabfall_prozent <> objB.Spannungsabfall_prozent) Then Return False

            Return True
        End Function

        ''' <summary>Erzeugt eine exakte Kopie dieses Items</summary>
        ''' <returns>Die neu erstellte Kopie</returns>
        Public Function Copy() As ItemUnterverteilung
            ' This sets the same fields that Equals compares; keep the two lists in sync.
            Dim kopie As New ItemUnterverteilung
            kopie.KabelLaenge_m = Me.KabelLaenge_m
            kopie.KabelQuerschnitt_qmm = Me.KabelQuerschnitt_qmm
            kopie.Spannungsabfall_prozent = Me.Spannungsabfall_prozent
            kopie.ID = Me.ID
            kopie.KabelMaterial = Me.KabelMaterial.Copy
            kopie.KabelVerlegeart = Me.KabelVerlegeart.Copy

            Return kopie
        End Function

#End Region

#Region "Operatoren"

        ''' <summary>Implementiert den Operator "Equal" zum Vergleichen von zwei ItemUnterverteilung Instanzen.</summary>
        ''' <param name="p_objA">Die erste einer zwei Instanzen, die verglichen werden sollen.</param>
        ''' <param name="p_objB">Die zweite einer zwei Instanzen, die verglichen werden sollen.</param>
        ''' <returns>True, falls die beiden Instanzen identisch sind.</returns>
        Public Shared Operator =(ByVal p_objA As ItemUnterverteilung, ByVal p_objB As ItemUnterverteilung) As Boolean
            Return ItemUnterverteilung.Equals(p_objA, p_objB)
        End Operator

        ''' <summary>Implementiert den Operator "Not Equal" zum Vergleichen von zwei ItemUnterverteilung Instanzen.</summary>
        ''' <param name="p_objA">Die erste einer zwei Instanzen, die verglichen werden sollen.</param>
        ''' <param name="p_objB">Die zweite einer zwei Instanzen, die verglichen werden sollen.</param>
        ''' <returns>True, falls die beiden Instanzen nicht identisch sind.</returns>
        Public Shared Operator <>(ByVal p_objA As ItemUnterverteilung, ByVal p_objB As ItemUnterverteilung) As Boolean
            Return Not ItemUnterverteilung.Equals(p_objA, p_objB)
        End Operator

#End Region

    End Class

End Namespace
