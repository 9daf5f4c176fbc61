' Before a client price is saved, loads the selected client's record and, if that client has a
' price group set, asks the user to confirm with OK or Cancel. The save click handler calls
' Main_PreSave and goes on only when the returned result reports success, showing any user message
' otherwise.
Option Explicit On
Option Strict On
Option Infer Off

Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Indexes.Base
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace ClientPrice.Editor


    Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

        ' set up references to screen controls and data
        Dim screenFields As Fields = _cfg.Fields

        ' get the client price group and alert the user if it is an Exceptions price group

        Dim cache As CacheItem = RENNONOR.DataLayer.Client.Get(screenFields.ClientID)
        If Not cache.Success Then
            Return New CustomMethodError(cache)
        End If
        ' Only the first row is read below, so a lookup that is not a single row returns an error
        ' result instead.
        If Not cache.IsSingleRow Then
            Return New CustomMethodSingleRowDataError(cache)
        End If

        ' A null price group id skips the prompt; any value, such as 5, asks for confirmation.
        If cache.Data.Rows(0).Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTPRICEGROUPID).HasValue Then

            If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOKCancel(
                    String.Format("Are you sure you want to add a Client Price?{0}This Client is part of an Exception Price Group. Please add a Group Price instead of a Client Price.{1}Select OK to add a Client Price.", vbNewLine, vbNewLine)) <> DialogResult.OK Then
                Return New CustomMethodCancel()
            End If

        End If

        Return New CustomMethodSuccess()

    End Function
End Class

End Namespace
