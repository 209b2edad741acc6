' Typed clone: Clone returns CloneType directly, so callers need no cast.
Namespace [Object]
    Public Interface ICloneable(Of CloneType)
        Function Clone() As CloneType
    End Interface
End Namespace
