' Galnelio.Helper: the small XML and text helpers the design code calls (Kombination.Data, Stufe.*,
' ACAnschlussPlan, Verkabelung). It lives beside its only caller, Galnelio.Auslegung, in its own namespace.
Imports System.Globalization
Imports System.Xml

Namespace Global.Galnelio.Helper

    ''' <summary>
    ''' Lesen und Schreiben von Werten im XML Stream.
    ''' </summary>
    Public Module XML

        ''' <summary>
        ''' Name des Kindelements, in dem eine abgeleitete Klasse die Daten ihrer Basisklasse ablegt.
        ''' </summary>
        Public Const XElementAll As String = "MyBase"

        ''' <summary>
        ''' Text vor der Meldung, wenn das Lesen eines Elements fehlschlägt.
        ''' </summary>
        Public Const XmlLesefehler As String = "XmlReadException"

        ''' <summary>
        ''' Name der einzelnen Einträge eines Integer-Arrays.
        ''' </summary>
        Private Const c_ArrayEintrag As String = "Wert"

        ''' <summary>
        ''' Wandelt den Text in eine Ganzzahl; leerer oder ungültiger Text gibt den Vorgabewert.
        ''' </summary>
        Public Function XMLStringToInt32(ByVal p_Text As String, ByVal p_Vorgabe As Integer) As Integer
            Dim l_Wert As Integer
            If String.IsNullOrEmpty(p_Text) Then
                Return p_Vorgabe
            End If
            If Integer.TryParse(p_Text.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture, l_Wert) Then
                Return l_Wert
            End If
            Return p_Vorgabe
        End Function

        ''' <summary>
        ''' Wandelt den Text in eine Dezimalzahl (kulturunabhängig); leerer oder ungültiger Text gibt den Vorgabewert.
        ''' </summary>
        Public Function XMLStringToDecimal(ByVal p_Text As String, ByVal p_Vorgabe As Decimal) As Decimal
            Dim l_Wert As Decimal
            If String.IsNullOrEmpty(p_Text) Then
                Return p_Vorgabe
            End If
            If Decimal.TryParse(p_Text.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, l_Wert) Then
                Return l_Wert
            End If
            Return p_Vorgabe
        End Function

        ''' <summary>
        ''' Wandelt den Text in eine Gleitkommazahl in der Form von XmlConvert; Text in der aktuellen Kultur, wie ihn
        ''' früher gespeicherte Dateien enthalten (z. B. "7650,5"), wird in dieser gelesen.
        ''' </summary>
        Public Function XMLStringToDouble(ByVal p_Text As String) As Double
            Try
                Return XmlConvert.ToDouble(p_Text)
            Catch ex As FormatException
                Return CDbl(p_Text)
            End Try
        End Function

        ''' <summary>
        ''' Schreibt ein Element mit dem Namen p_Name und je einem Kindelement pro Wert.
        ''' </summary>
        Public Sub WriteIntegerArray(ByVal p_Writer As XmlWriter, ByVal p_Name As String, ByVal p_Werte As Integer())
            p_Writer.WriteStartElement(p_Name)
            If p_Werte IsNot Nothing Then
                For Each i_Wert As Integer In p_Werte
                    p_Writer.WriteElementString(c_ArrayEintrag, XmlConvert.ToString(i_Wert))
                Next
            End If
            p_Writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Liest ein mit WriteIntegerArray geschriebenes Element; der Reader steht danach hinter dem Element.
        ''' </summary>
        Public Function ReadIntegerArray(ByVal p_Reader As XmlReader) As Integer()
            Dim l_Werte As New List(Of Integer)
            If p_Reader.IsEmptyElement Then
                p_Reader.Read()
                Return l_Werte.ToArray
            End If
            Dim l_Name As String = p_Reader.LocalName
            p_Reader.ReadStartElement(l_Name)
            Do Until p_Reader.NodeType = XmlNodeType.EndElement AndAlso p_Reader.LocalName = l_Name
                If p_Reader.NodeType = XmlNodeType.Element Then
                    l_Werte.Add(XMLStringToInt32(p_Reader.ReadElementString(), 0))
                ElseIf Not p_Reader.Read() Then
                    Exit Do
                End If
            Loop
            p_Reader.ReadEndElement()
            Return l_Werte.ToArray
        End Function

    End Module

    ''' <summary>
    ''' Kulturunabhängige Texte der Zahlen und Wahrheitswerte für den XML Stream.
    ''' </summary>
    Public Module Konvertierung

        Public Function Double2String(ByVal p_Wert As Double) As String
            Return XmlConvert.ToString(p_Wert)
        End Function

        Public Function Integer2String(ByVal p_Wert As Integer) As String
            Return XmlConvert.ToString(p_Wert)
        End Function

        Public Function Boolean2String(ByVal p_Wert As Boolean) As String
            Return XmlConvert.ToString(p_Wert)
        End Function

    End Module

End Namespace

Namespace Global.Galnelio.Helper.Log

    ''' <summary>
    ''' Meldungen, die nicht an den Aufrufer weitergegeben werden, landen in der Ablaufverfolgung.
    ''' </summary>
    Public Module Log

        Public Sub Add(ByVal p_Meldung As String)
            System.Diagnostics.Trace.WriteLine(p_Meldung)
        End Sub

    End Module

End Namespace
