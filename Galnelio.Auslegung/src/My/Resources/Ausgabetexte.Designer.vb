Namespace My.Resources

    '<summary>
    '  A strongly-typed resource class for the texts in Ausgabetexte.resx.
    '</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class Ausgabetexte

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galnelio.Auslegung.My.Resources.Ausgabetexte", GetType(Ausgabetexte).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property technischeGrenzen_bezugsparameter() As String
            Get
                Return ResourceManager.GetString("technischeGrenzen_bezugsparameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property technischeGrenzen_technischMoeglicheAnzahlModuleAmWechselrichter() As String
            Get
                Return ResourceManager.GetString("technischeGrenzen_technischMoeglicheAnzahlModuleAmWechselrichter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property technischeGrenzen_verringertung_modulanzahl_trotz_moeglicher_maximalModuleAnzahl() As String
            Get
                Return ResourceManager.GetString("technischeGrenzen_verringertung_modulanzahl_trotz_moeglicher_maximalModuleAnzahl", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
