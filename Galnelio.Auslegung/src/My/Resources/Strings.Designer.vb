Namespace My.Resources

    '<summary>
    '  A strongly-typed resource class for the texts in Strings.resx.
    '</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class Strings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galnelio.Auslegung.My.Resources.Strings", GetType(Strings).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property Anzahl() As String
            Get
                Return ResourceManager.GetString("Anzahl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Strangkoppelleitung() As String
            Get
                Return ResourceManager.GetString("Strangkoppelleitung", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Strangkoppelleitungen() As String
            Get
                Return ResourceManager.GetString("Strangkoppelleitungen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Strings_1118() As String
            Get
                Return ResourceManager.GetString("Strings_1118", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
