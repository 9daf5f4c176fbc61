Namespace VoucherNo.Editor
    ''' <summary>
    ''' Holds Screen specific button permission, but could always be used for data status flags. 
    ''' </summary>
    Public Structure State
        ''' <summary>
        ''' Set by GetState. Add is True when no voucher is held, and Edit is True when one is.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, ByVal Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub

    End Structure
End Namespace
