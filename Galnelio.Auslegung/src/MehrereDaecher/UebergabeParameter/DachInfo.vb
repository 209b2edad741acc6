' Carries the input parameters for one roof: a numeric id and the id it was derived from, a
' display name, the module type and count, two angles, and three integers for varying the module
' count. Two constructors fill these fields directly, while the parameterless one leaves every
' field at its type default. Equality compares all ten fields. The hash code uses only the id and
' the string form uses only the name, so instances can serve as collection keys and as display
' items.
Namespace MehrereDaecher.UebergabeParameter
    Public Class DachInfo
        Private m_DachID As Integer
        Private m_AnzahlModule As Integer
        Private m_IPVModul As [Interface].Elektrik.IPVModul
        Private m_Ausrichtung As Double
        Private m_Neigung As Double
        Private m_OriginaleDachID As Integer
        Private m_Dachname As String

        ''' <summary>
        ''' These three stay 0 when the object is built through the parameterless or the
        ''' seven-argument constructor, unless a setter assigns them later.
        ''' </summary>
        Private m_ModulAnzahlVariationSchrittweite As Integer = 0
        Private m_ModulAnzahlVariationPositiv As Integer = 0
        Private m_ModulAnzahlVariationNegativ As Integer = 0

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Leaves the three variation fields at their initial value of 0.
        ''' </summary>
        Public Sub New(ByVal p_DachID As Integer, ByVal p_IPVModul As [Interface].Elektrik.IPVModul, ByVal p_AnzahlModule As Integer, ByVal p_Ausrichtung As Double, ByVal p_Neigung As Double, ByVal p_OriginaleDachID As Integer, ByVal p_Dachname As String)
            m_DachID = p_DachID
            m_IPVModul = p_IPVModul
            m_AnzahlModule = p_AnzahlModule
            m_Ausrichtung = p_Ausrichtung
            m_Neigung = p_Neigung
            m_OriginaleDachID = p_OriginaleDachID
            m_Dachname = p_Dachname
        End Sub

        ''' <summary>
        ''' The last three arguments come in the order positive, negative, step, which differs from
        ''' the order in which the fields are declared, so callers passing them by position must
        ''' keep this order.
        ''' </summary>
        Public Sub New(ByVal p_DachID As Integer, ByVal p_IPVModul As [Interface].Elektrik.IPVModul, ByVal p_AnzahlModule As Integer, ByVal p_Ausrichtung As Double, ByVal p_Neigung As Double, ByVal p_OriginaleDachID As Integer, ByVal p_Dachname As String, ByVal p_ModulAnzahlVariationPositiv As Integer, ByVal p_ModulAnzahlVariationNegativ As Integer, ByVal p_ModulAnzahlVariationSchrittweite As Integer)
            m_DachID = p_DachID
            m_IPVModul = p_IPVModul
            m_AnzahlModule = p_AnzahlModule
            m_Ausrichtung = p_Ausrichtung
            m_Neigung = p_Neigung
            m_OriginaleDachID = p_OriginaleDachID
            m_Dachname = p_Dachname
            m_ModulAnzahlVariationPositiv = p_ModulAnzahlVariationPositiv
            m_ModulAnzahlVariationNegativ = p_ModulAnzahlVariationNegativ
            m_ModulAnzahlVariationSchrittweite = p_ModulAnzahlVariationSchrittweite
        End Sub

        ''' <summary>
        ''' DachID alone feeds GetHashCode, so changing it while the instance sits in a hash-based
        ''' collection leaves the instance filed under its old hash.
        ''' </summary>
        Public Property DachID As Integer
            Get
                Return m_DachID
            End Get
            Set(ByVal value As Integer)
                m_DachID = value
            End Set
        End Property

        Public Property AnzahlModule As Integer
            Get
                Return m_AnzahlModule
            End Get
            Set(ByVal value As Integer)
                m_AnzahlModule = value
            End Set
        End Property

        Public Property IPVModul As [Interface].Elektrik.IPVModul
            Get
                Return m_IPVModul
            End Get
            Set(ByVal value As [Interface].Elektrik.IPVModul)
                m_IPVModul = value
            End Set
        End Property

        Public Property Ausrichtung As Double
            Get
                Return m_Ausrichtung
            End Get
            Set(ByVal value As Double)
                m_Ausrichtung = value
            End Set
        End Property

        Public Property Neigung As Double
            Get
                Return m_Neigung
            End Get
            Set(ByVal value As Double)
                m_Neigung = value
            End Set
        End Property

        Public Property OriginaleDachID As Integer
            Get
                Return m_OriginaleDachID
            End Get
            Set(ByVal value As Integer)
                m_OriginaleDachID = value
            End Set
        End Property

        Public Property Dachname As String
            Get
                Return m_Dachname
            End Get
            Set(ByVal value As String)
                m_Dachname = value
            End Set
        End Property

        Public Property ModulAnzahlVariationSchrittweite As Integer
            Get
                Return m_ModulAnzahlVariationSchrittweite
            End Get
            Set(ByVal value As Integer)
                m_ModulAnzahlVariationSchrittweite = value
            End Set
        End Property

        Public Property ModulAnzahlVariationPositiv As Integer
            Get
                Return m_ModulAnzahlVariationPositiv
            End Get
            Set(ByVal value As Integer)
                m_ModulAnzahlVariationPositiv = value
            End Set
        End Property

        Public Property ModulAnzahlVariationNegativ As Integer
            Get
                Return m_ModulAnzahlVariationNegativ
            End Get
            Set(ByVal value As Integer)
                m_ModulAnzahlVariationNegativ = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows Object.Equals(Object, Object) for calls made through DachInfo. After the
        ''' reference, null and exact-type checks, it compares every field and returns False at the
        ''' first mismatch.
        ''' </summary>
        Public Shared Overloads Function Equals(p1 As Object, p2 As Object) As Boolean
            Dim dach1 As DachInfo
            Dim dach2 As DachInfo
            If p1 Is p2 Then
                Return True
            End If
            If p1 Is Nothing OrElse p2 Is Nothing Then
                Return False
            End If
            ' The exact runtime types must match, so an instance of a class derived from DachInfo
            ' never equals a plain DachInfo, even when all fields are identical.
            If p1.[GetType]() IsNot p2.[GetType]() Then
                Return False
            End If
            ' Reached only when both arguments share a runtime type other than DachInfo; in that
            ' case the type's own Equals decides.
            If Not TypeOf p1 Is DachInfo Then
                Return p1.Equals(p2)
            End If
            dach1 = DirectCast(p1, DachInfo)
            dach2 = DirectCast(p2, DachInfo)
            If dach1.m_DachID <> dach2.m_DachID Then
                Return False
            End If
            If dach1.m_AnzahlModule <> dach2.m_AnzahlModule Then
                Return False
            End If
            ' Modules match when they are the same reference, or when both are set and
            ' IPVModul.Equals agrees; if exactly one of them is Nothing, the roofs differ.
            If dach1.m_IPVModul IsNot dach2.m_IPVModul Then
                If dach1.m_IPVModul IsNot Nothing AndAlso dach2.m_IPVModul IsNot Nothing Then
                    If Not dach1.m_IPVModul.Equals(dach2.m_IPVModul) Then
                        Return False
                    End If
                Else : Return False
                End If
            End If
            ' Angles are compared exactly, with no tolerance: 30.0 and 30.0000001 count as
            ' different roofs.
            If dach1.m_Ausrichtung <> dach2.m_Ausrichtung Then
                Return False
            End If
            If dach1.m_Neigung <> dach2.m_Neigung Then
                Return False
            End If
            If dach1.m_OriginaleDachID <> dach2.m_OriginaleDachID Then
                Return False
            End If
            ' Names are compared with the VB string operator, so the file's Option Compare setting
            ' decides whether letter case matters.
            If Not dach1.m_Dachname = dach2.m_Dachname Then
                Return False
            End If
            If dach1.m_ModulAnzahlVariationNegativ <> dach2.m_ModulAnzahlVariationNegativ Then
                Return False
            End If
            If dach1.m_ModulAnzahlVariationPositiv <> dach2.m_ModulAnzahlVariationPositiv Then
                Return False
            End If
            If dach1.m_ModulAnzahlVariationSchrittweite <> dach2.m_ModulAnzahlVariationSchrittweite Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Delegates to the shared comparison with the argument passed first, so an argument that
        ''' is Nothing or of a different type yields False.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Return DachInfo.Equals(obj, Me)
        End Function
        ''' <summary>
        ''' Uses only the id, which keeps the hash consistent with Equals: equal objects always
        ''' share a DachID. Roofs with the same id but other differing fields simply share a hash.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return m_DachID
        End Function
        Public Overrides Function ToString() As String
            ' Returns Nothing when no name was set, for example after the parameterless
            ' constructor.
            Return Me.Dachname
        End Function
    End Class
End Namespace
