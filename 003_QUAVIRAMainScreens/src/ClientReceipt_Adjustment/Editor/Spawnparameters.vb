Imports CloudStreet.WinForms.Interfaces

Namespace ClientReceipt_Adjustment.Editor
''' <summary>
''' Carries the client and receipt IDs passed in when the editor is opened, and sets
''' HasSpawnCallValue once either ID gets a value.
''' </summary>
Public Class SpawnParameters
	Implements ISpawnParameters

	#Region "Public Properties"

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientID As Integer? = Nothing
	Private _ClientReceiptID As Integer? = Nothing

	Public Property ClientID() As Integer?
		Get
			Return _ClientID
		End Get
		Set(value As Integer?)
			_ClientID = value
			' Assigning Nothing stores it but never resets the flag, so ClientID = 5 followed by
			' ClientID = Nothing leaves HasSpawnCallValue True.
			If value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

    Public Property ClientReceiptID() As Integer?
        Get
            Return _ClientReceiptID
        End Get
        Set(value As Integer?)
            _ClientReceiptID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

	#End Region 'Public Properties

End Class
End Namespace
