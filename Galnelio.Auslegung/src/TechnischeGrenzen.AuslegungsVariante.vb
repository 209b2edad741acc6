Imports Galnelio.Interface.Elektrik

Partial Public Class TechnischeGrenzen

    '===========

    '===========

    ' m_AuslegungsVariante is declared once, in TechnischeGrenzen.vb

    '================================================================================
End Class
