' Screen-specific methods that BusinessLogic reaches through Configuration.CustomMethods during
' the save.
Option Strict On
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Enums
Namespace SalesOrder_Dispatch.Editor
	Public Class CustomMethods
		Inherits CloudStreet.WinForms.Base.CustomMethods
		Private _cfg As Configuration
		Friend Sub New(ByVal config As Configuration)
			MyBase.new()
			Me._cfg = config
		End Sub

		''' <summary>
		''' Called last in Main_PostSave with no sender or arguments; it shows an information
		''' message and returns success regardless of input.
		''' </summary>
		Friend Function PurchaseOrder_DutyOnly(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
			MessageBoxHelper.ShowOK("A Purchase Order has been created for the duty payment on this Sales Order dispatch", False)
			Return New CustomMethodSuccess
		End Function

    End Class
End Namespace
