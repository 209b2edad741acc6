Imports System.ComponentModel

''' <summary>
''' Namen von XML-Feldern; der Name steht in der Description und wird mit
''' EnumHelper.GetDescription gelesen.
''' </summary>
Public Enum Feldname
    <Description("CSVString")>
    CSVString
End Enum
