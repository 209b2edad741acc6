Imports Galnelio.Interface.Elektrik

Partial Public Class TechnischeGrenzen

    '===========

    '===========

    Protected m_AuslegungsVariante As [Enum].AuslegungsVariante

    '================================================================================
End Class
