' XML-serialisable base object. It adds a Boolean-returning ReadXmlSelect and a Copy typed only as
' Object.
Imports System.Xml

Namespace [Object]
    Public Interface IObject
        Inherits Xml.Serialization.IXmlSerializable

        Function ReadXmlSelect(ByVal p_Reader As XmlReader) As Boolean
        Function Copy() As Object
    End Interface
End Namespace
