Imports Galnelio.Helper
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Imports Galnelio.Typ

Namespace ACAnschlussPlan


    ''' <summary>
    ''' Hauptschlussleitung des Anschlussplanes
    '''-----------------------------------------------------------------------------------------------
    ''' </summary>
    Public Class ItemHauptleitung
        Inherits Item

        '--------------------------------------------------------------------------------------------
        ''' <summary>
        '''  Liefert das XML Schema des Objektes
        ''' </summary>
        ''' <returns>Nothing</returns>
        Public Overrides Function GetSchema() As XmlSchema

            Return Nothing

        End Function

        '--------------------------------------------------------------------------------------------
        ''' <summary>
        '''  Liest das Objekt aus dem XML Stream ein
        ''' </summary>
        ''' <param name="reader">XML Stream</param>
        ''' <remarks>
        ''' 
        ''' </remarks>
        Public Overrides Sub ReadXml(ByVal reader As XmlReader)
            Dim LocalName As String

            Try

                ' Prüfen auf XElementHeader
                If reader.IsEmptyElement Then
                    reader.ReadElementString()
                    Exit Sub
                Else
                    LocalName = reader.LocalName
                    reader.ReadStartElement(LocalName)

                    ' warten bis zum nächsten ELement
                    While LocalName <> reader.LocalName Or reader.NodeType <> XmlNodeType.EndElement

                        ' unter dem Header
                        If reader.NodeType = XmlNodeType.Element Then
                            Select Case reader.LocalName
                                Case XElementAll
                                    ' The cable data is read by the base class, which takes this
                                    ' whole child element, so what the base writes has to form an
                                    ' element with this name.
                                    MyBase.ReadXml(reader)

                                Case Else
                                    ' Unknown child elements are read and discarded, so extra
                                    ' elements in the stream do not stop the read.
                                    reader.ReadElementString()

                            End Select
                        Else
                            ' At the end of input the method returns here without reading an end
                            ' tag, leaving the object with the values read so far.
                            If Not reader.Read() Then
                                Exit Sub
                            End If
                        End If
                    End While
                    reader.ReadEndElement()
                End If
            Catch ex As Exception
                ' Any exception is written to the console and then passed on, so the caller
                ' learns that the object was not read completely.
                Console.WriteLine(XmlLesefehler + ": " + ex.Message + "|" + ex.StackTrace)
                Throw
            End Try
        End Sub

        '---------------------------------------------------------------------
        ''' <summary>
        ''' Schreibt das Objekt in den XML Stream
        ''' </summary>
        ''' <param name="writer">XML Stream</param>
        ''' <remarks>
        ''' 
        ''' </remarks>
        Public Overrides Sub WriteXml(ByVal writer As XmlWriter)

            ' No field of its own is written here; ReadXml only takes base data from the
            ' XElementAll child.
            MyBase.WriteXml(writer)

        End Sub

        '---------------------------------------------------------------------
        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <remarks>
        ''' 
        ''' </remarks>
        Public Sub New()
            MyBase.New()

        End Sub

        '--------------------------------------------------------------------------------------------
        ''' <summary>
        '''  Vergleichsmethode  <see><cref>ItemHauptleitung</cref></see> 
        ''' </summary>
        ''' <param name="obj">zu vergleichendes Element vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <returns>Boolean</returns>
        ''' <remarks>
        ''' Elemente entsprechen sich, wenn deren Parametersätze identisch sind.
        ''' </remarks>
        Overloads Function Equals(ByVal obj As ItemHauptleitung) As Boolean

            ' This calls the shared overload below. Me is never Nothing, so a Nothing argument
            ' yields False.
            Return Equals(Me, obj)

        End Function

        '--------------------------------------------------------------------------------------------
        ''' <summary>
        '''  Vergleichsmethode  <see><cref>ItemHauptleitung</cref></see> 
        ''' </summary>
        ''' <param name="objA">zu vergleichendes Element A vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <param name="objB">zu vergleichendes Element B vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <returns>Boolean</returns>
        ''' <remarks>
        ''' Elemente entsprechen sich, wenn deren Parametersätze identisch sind.
        ''' </remarks>
        Overloads Shared Function Equals(ByVal objA As ItemHauptleitung, ByVal objB As ItemHauptleitung) As Boolean

            Dim Equal As Boolean

            ' Two Nothing references count as equal; exactly one Nothing counts as unequal.
            If objA Is Nothing Then
                Return objB Is Nothing
            End If
            If objB Is Nothing Then
                Return False
            End If

            ' Fields are compared in this order, and each later check runs only while all earlier
            ' ones matched. Numeric values are compared with = and no tolerance.
            Equal = objA.ID = objB.ID

            If Equal = True Then
                Equal = Galnelio.Typ.Kabelmaterial.Equals(objA.KabelMaterial, objB.KabelMaterial)
            End If
            If Equal = True Then
                Equal = Galnelio.Typ.KabelVerlegeart.Equals(objA.KabelVerlegeart, objB.KabelVerlegeart)
            End If
            If Equal = True Then
                Equal = objA.KabelLaenge_m = objB.KabelLaenge_m
            End If
            If Equal = True Then
                Equal = objA.KabelQuerschnitt_qmm = objB.KabelQuerschnitt_qmm
            End If
            If Equal = True Then
                Equal = objA.Spannungsabfall_prozent = objB.Spannungsabfall_prozent
            End If

            Return Equal

        End Function

        '--------------------------------------------------------------------------------------------
        ''' <summary>
        '''  Erstellt eine Kopie des Objektes
        ''' </summary>
        ''' <returns><see><cref>ItemHauptleitung</cref></see></returns>
        ''' <remarks>
        ''' 
        ''' </remarks>
        Function Copy() As ItemHauptleitung

            Dim o As New ItemHauptleitung

            o.KabelLaenge_m = Me.KabelLaenge_m
            o.KabelQuerschnitt_qmm = Me.KabelQuerschnitt_qmm
            o.Spannungsabfall_prozent = Me.Spannungsabfall_prozent
            o.ID = Me.ID
            ' Material and laying method go through their own Copy, so changing them on the copy
            ' leaves this object untouched; the value fields are assigned directly.
            o.KabelMaterial = Me.KabelMaterial.Copy
            o.KabelVerlegeart = Me.KabelVerlegeart.Copy

            Return o
        End Function

        ' -----------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------
        ' *** Operatorüberladungen
        '-------------------------------------------------------------------------------------------
        ' -----------------------------------------------------------------------------------
        ''' <summary>
        '''  Vergleichsoperator Equals <see><cref>ItemHauptleitung</cref></see> 
        ''' </summary>
        ''' <param name="p_objA">zu vergleichendes Element A vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <param name="p_objB">zu vergleichendes Element B vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <returns>Boolean</returns>
        ''' <remarks>
        ''' Elemente entsprechen sich, wenn deren Parametersätze identisch sind.
        ''' </remarks>
        Public Overloads Shared Operator =(ByVal p_objA As ItemHauptleitung, ByVal p_objB As ItemHauptleitung) As Boolean

            Return Equals(p_objA, p_objB)

        End Operator

        '-------------------------------------------------------------------------------------------
        ''' <summary>
        '''  Vergleichsoperator Nicht Equals<see><cref>ItemHauptleitung</cref></see> 
        ''' </summary>
        ''' <param name="p_objA">zu vergleichendes Element A vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <param name="p_objB">zu vergleichendes Element B vom Typ <see><cref>ItemHauptleitung</cref></see></param>
        ''' <returns>Boolean</returns>
        ''' <remarks>
        ''' Elemente entsprechen sich, wenn deren Parametersätze identisch sind.
        ''' </remarks>
        Public Overloads Shared Operator <>(ByVal p_objA As ItemHauptleitung, ByVal p_objB As ItemHauptleitung) As Boolean

            ' Built on the shared Equals, so two Nothing operands give False here and True for =.
            Return Not Equals(p_objA, p_objB)

        End Operator


    End Class

End Namespace
