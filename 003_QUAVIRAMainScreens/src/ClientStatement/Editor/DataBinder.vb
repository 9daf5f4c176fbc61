' Moves data between the dialog fields and the data layer. RefreshControls sets ClientID from the
' cached statement or the spawn parameters and shows the client's name, and Main_Save generates
' the statement and records its new ID. Controls are written while WFSV.IsSuppressEvents is set,
' so change handlers stay quiet, and IsDirty is cleared after each reload or successful save.
Imports CloudStreet.WinForms.Forms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.Helpers


Namespace ClientStatement.Editor
  Public Class DataBinder

    Private Sub LoadScreenData()

    End Sub


#Region " Public Interface "

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' On first load both IDs are cleared. An existing statement then supplies ClientID from
    ''' SCREENDATA.CacheItem, while a new one takes it from SpawnParameters. The Finally restores
    ''' events even if the name lookup throws; on the abort path IsDirty is left unchanged.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        Try

        'Clear the controls on the screen 
        If Not _cfg.IsInitialised Then
          .ClientStatementID = Nothing
          .ClientID = Nothing
        End If

        LoadScreenData()

        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If


        If .ClientStatementID.HasValue Then
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.CLIENTID)
        End If

        If Not .ClientStatementID.HasValue AndAlso Not _cfg.IsInitialised Then
          .ClientID = _cfg.SpawnParameters.ClientID
        End If

        ClientIDSelector_SetDisplayValue()

        Finally
          WFSV.IsSuppressEvents = False
        End Try
        Me.IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Looks the client up by ID only. A failed call throws a ScreenDataException for the caller's
    ''' handler, and either no matching row or no ID leaves the selector blank.
    ''' </summary>
    Public Sub ClientIDSelector_SetDisplayValue()
      With _cfg.Fields
        If .ClientID.HasValue Then
          Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim clientTable As DataTable = searchResult.Data
          If GeneralHelpers.IsNotEmpty(clientTable) Then
            .ClientIDSelector.Value = clientTable.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
          Else
            .ClientIDSelector.Value = Nothing
          End If
        Else
          .ClientIDSelector.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Returns True only when the message list is empty; any messages are joined with CRLF into one
    ''' message box.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields
        Dim validationMessages As New List(Of String)

        If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)

        Return validationMessages.Count = 0
      End With
    End Function

    ''' <summary>
    ''' Passes ClientID and any existing ClientStatementID to the generate procedure, and success
    ''' stores the returned ID and clears IsDirty. Non-validation failures are logged before the
    ''' user message is shown. The row-version flag is copied in either case.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim result As ProcResult = RENNONOR.DataLayer.ClientStatement_Generate.Execute(.ClientID, .ClientStatementID)

        If result.Success Then
          .ClientStatementID = result.ReturnValue
          IsDirty = False
        Else
          If result.IsNotValidation Then
            ' Something odd. Log it.
            MainForm.LogScreenProcResultError(result)
          End If

          ' Tell the user.
          MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
        End If
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

#End Region

#Region "Private Members"

    Private ReadOnly _cfg As Configuration

#End Region


  End Class
End Namespace
