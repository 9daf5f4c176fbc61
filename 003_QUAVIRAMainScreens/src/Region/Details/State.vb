' Holds three Boolean flags set once by the constructor. The read-only properties have no setters,
' so reflecting a new state requires a new instance.
Namespace Region.Details
    Public Structure State

        Public Sub New(ByVal HasInvalidGrid As Boolean, _
                       ByVal NotCanAddChildRegion As Boolean, _
                       ByVal NotCanNavBack As Boolean)

            Me.HasInvalidGrid = HasInvalidGrid

            Me.NotCanAddChildRegion = NotCanAddChildRegion

            Me.NotCanNavBack = NotCanNavBack

        End Sub

        Public ReadOnly Property HasInvalidGrid As Boolean

        Public ReadOnly Property NotCanAddChildRegion As Boolean

        Public ReadOnly Property NotCanNavBack As Boolean

    End Structure

End Namespace
