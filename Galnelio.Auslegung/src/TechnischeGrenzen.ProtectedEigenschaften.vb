Imports Galnelio.Auslegung.[Enum]
Imports Galnelio.Interface.Elektrik

Partial Public Class TechnischeGrenzen

#Region "Protected Eigenschaften"

#End Region


End Class
