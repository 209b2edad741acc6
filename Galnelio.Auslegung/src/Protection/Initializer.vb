' The constructor passes each new Initializer instance to InitializeInstance, while the static
' Initialize method and the shared constructor have empty bodies; NoInlining keeps each one a
' separate call.
Option Strict On
Option Explicit On 
Option Infer Off

Imports Galnelio.Auslegung
Imports System.Runtime.CompilerServices

Namespace Global.Protection
Partial Friend Class Initializer
    Private Shared initialized As Boolean

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Shared Sub Initialize()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New()
        ' Runs inside the constructor, before any caller receives the instance.
        InitializeInstance(Me)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Shared Sub New()
    End Sub
End Class

End Namespace
