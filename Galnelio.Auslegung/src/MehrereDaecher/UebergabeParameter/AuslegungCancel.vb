' Reports no cancellation by default; subclasses can override Cancel to request one.
Namespace MehrereDaecher.UebergabeParameter
    Public Class AuslegungCancel
        Public Overridable Function Cancel() As Boolean
            Return False
        End Function
    End Class
End Namespace
