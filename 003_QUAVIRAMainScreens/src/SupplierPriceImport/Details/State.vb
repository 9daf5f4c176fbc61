' Read-only pair of flags that BusinessLogic.GetState builds and RefreshState reads; either flag
' being True disables the commit button.
Option Explicit On
Option Infer On
Option Strict On

Namespace SupplierPriceImport.Details

    Public Structure State

        Public ReadOnly Property InvalidRowsCount_GreaterThanZero As Boolean
        Public ReadOnly Property ZeroValidRowsCount As Boolean

        ''' <summary>
        ''' Assigns the auto-property backing fields directly, which read-only properties allow only
        ''' inside a constructor.
        ''' </summary>
        Public Sub New(ByVal InvalidRowsCount_GreaterThanZero As Boolean, ByVal ZeroValidRowsCount As Boolean)
            With Me
                ._InvalidRowsCount_GreaterThanZero = InvalidRowsCount_GreaterThanZero
                ._ZeroValidRowsCount = ZeroValidRowsCount

            End With
        End Sub

    End Structure ' State

End Namespace
