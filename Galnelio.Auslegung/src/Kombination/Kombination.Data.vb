Imports Galnelio.Typ.XmlHelper
Imports Galnelio.Auslegung.Einzel
Imports Galnelio.Interface.Strangverschaltung.Kombination
Imports Galnelio.Interface.Elektrik
Imports System.Reflection


Namespace Kombination


    Partial Public Class Data
        Implements System.Xml.Serialization.IXmlSerializable, IData


        'Mehrere mögliche Verschaltungen für Hybrid-Anlagen speichern

        '---- ELEKTRIK

        'Verhältnis Generator- zu Wechselrichterleistung
        'Anzahl der Module in dieser Kombination

        'Werte in kWh ohne PVSpeicher



        '----

#Region "IXmlSerializable"

        ''' <summary>
        ''' The IXmlSerializable contract expects GetSchema to return Nothing, so no schema
        ''' describes or checks the XML. Its layout is set only by this class's ReadXml and
        ''' WriteXml, and those two must be changed together when a field is added or renamed.
        ''' </summary>
        Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
