Imports System.Xml.Serialization
Imports Galnelio.Interface.Object

Namespace Strangverschaltung
    Namespace Kombination
        Public Interface IData

            ReadOnly Property Verschaltungen() As List(Of Galnelio.Interface.Strangverschaltung.IVerschaltung)

            ''' <summary>
            ''' AnzahlStraenge is a separate value, so nothing here ties it to the Verschaltungen
            ''' list.
            ''' </summary>
            ReadOnly Property AnzahlStraenge As Integer

        End Interface

    End Namespace
End Namespace
