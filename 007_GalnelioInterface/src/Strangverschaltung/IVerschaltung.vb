Namespace Strangverschaltung
    Public Interface IVerschaltung
        ReadOnly Property Anschlussklemmen As Anschlussklemme.IDataList
        ReadOnly Property Wechselrichter As IWechselrichter
    End Interface

    Namespace Anschlussklemme
        ''' <summary>
        ''' The property is ReadOnly, but callers can still assign elements of the array it returns.
        ''' </summary>
        Public Interface IDataList
            ReadOnly Property Anschlussklemmen As IData()
        End Interface

        Public Interface IData
            Property AnzahlStrings As Integer
            Property AnzahlModuleProString As Integer

            Property InterneVerschaltungsIndex As Integer
        End Interface
    End Namespace
End Namespace
