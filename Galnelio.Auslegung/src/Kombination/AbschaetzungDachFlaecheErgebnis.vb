' Holds the result of a roof-area estimate: the module distribution across roofs, the chosen
' batteries, and the autarky rate and self-consumption ratio, which both start at zero.
Imports Galnelio.Interface.Elektrik
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter

Namespace Kombination
Public Class AbschaetzungDachFlaecheErgebnis
    Public Property ModulVerteilung As List(Of DachInfo) = New List(Of DachInfo)     'Dachverteilung mit Dachdaten, nur gültig bei Fläche nicht Moduls
    Public Property GewaehlteAkkus As List(Of Galnelio.Interface.Elektrik.IPvSpeicher) = New List(Of Galnelio.Interface.Elektrik.IPvSpeicher)
    Public Property AutarkieGrad As Double = 0
    Public Property EigenverbrauchsQuote As Double = 0
End Class
End Namespace
