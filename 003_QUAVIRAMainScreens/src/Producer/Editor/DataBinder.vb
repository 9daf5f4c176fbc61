' Loads one producer record into the editor controls, saves or deletes it through
' RENNONOR.DataLayer.Producer, and tracks unsaved changes. RefreshControls resets the fields on
' first use and takes the producer ID from the spawn parameters. It then calls LoadScreenData,
' which stores the fetched row in SCREENDATA.CacheItem, and fills the controls from that row.
' Main_Save writes the returned ID back into Fields, so later saves and deletes target that row.
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Producer.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only cleared in this class, after the constructor, a completed refresh or a successful save;
    ''' setting it True is left to other code.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#Region "New"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

#End Region

#Region "Data Loading"

    ''' <summary>
    ''' A fetch that fails, or that returns anything other than exactly one row, throws
    ''' ScreenDataException with different flags. A null ProducerID means a new record, so the
    ''' shared cache item is cleared instead.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .ProducerID.HasValue Then
                Dim cacheItem = RENNONOR.DataLayer.Producer.Get(.ProducerID)
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

#End Region

#Region "Control Binding"

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Suppresses control events while values are written by code. The Finally block resets
            ' the flag even when LoadScreenData throws.
            WFSV.IsSuppressEvents = True
            Try
            ' Only the first refresh blanks the controls and seeds the ID from the spawn
            ' parameters. Later refreshes keep the current ID, such as one written by Main_Save,
            ' and reload that row.
            If Not _cfg.IsInitialised Then
                .ProducerID = Nothing
                .IsActiveCheckBox.IsChecked = False
                .NotesTextBox.Value = Nothing
                .ProducerNameTextBox.Value = Nothing
                .ProducerID = _cfg.SpawnParameters.ProducerID
            End If

            LoadScreenData()

            If Not _cfg.IsAbortAndClose Then
                ' Each control is read from the cached row only when an ID exists, because the
                ' cache item is Nothing for a new record.
                If .ProducerID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Producer.Fields.ISACTIVE, True)
                ' A new producer shown for the first time defaults to active; a refresh after
                ' initialisation leaves the checkbox as it was.
                If .ProducerID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
                If .ProducerID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Producer.Fields.NOTES, True)
                If .ProducerID IsNot Nothing Then .ProducerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Producer.Fields.PRODUCERNAME, True)
                WFSV.IsSuppressEvents = False
                Me.IsDirty = False
            Else
                WFSV.IsSuppressEvents = False
            End If
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Pre Save"

    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim l As New List(Of String)

            'See if we have any errors and show them.
            If l.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, l), False)
            Return l.Count = 0
        End With
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' On success the returned value becomes ProducerID, so a first save of a new record gives
    ''' later calls its ID. Non-validation failures are logged through MainForm, and the user sees
    ''' the error message in both failure cases.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim result = RENNONOR.DataLayer.Producer.Save(CBool(.IsActiveCheckBox.IsChecked), .ProducerID, CStr(.ProducerNameTextBox.Value), CStr(.NotesTextBox.Value))
            If result.Success Then
                .ProducerID = result.ReturnValue
                Me.IsDirty = False
            Else
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded, so the configuration reflects the latest
            ' save attempt.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes the row for the current ProducerID and uses the same error handling as Main_Save,
    ''' but leaves Fields and IsDirty unchanged.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim result = RENNONOR.DataLayer.Producer.Delete(_cfg.Fields.ProducerID)
        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

#End Region

End Class
End Namespace
