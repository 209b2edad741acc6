Imports Galnelio.Interface
Imports System.Runtime.CompilerServices

Namespace Global.Initialisierung
    Partial Class Initialisierer

        ''' <summary>
        ''' One Shared flag for every instance of the class. It starts as False.
        ''' </summary>
        Private Shared istInitialisiert As Boolean

        ''' <summary>
        ''' NoInlining makes the JIT keep each of these members as its own call instead of folding
        ''' it into the caller.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub Initialisiere()
        End Sub

        ''' <summary>
        ''' Each new instance passes itself to Registriere during construction.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub New()
            Registriere(Me)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Shared Sub New()
        End Sub
    End Class
End Namespace
