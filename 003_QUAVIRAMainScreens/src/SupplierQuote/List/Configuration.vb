' Configures the supplier quote list screen and drives its lifecycle. Initialise creates the
' Fields, DataBinder, BusinessLogic, Controller and View when missing; ShowScreen resets caches
' and runs the first Refresh; and Refresh rebinds filters, decides whether the results panel
' shows, reloads the grid and sets focus and filter-panel state. IsInitialised stays False until
' the first ShowScreen finishes, which makes that first Refresh rebind everything and keeps the
' filter change handlers from hiding results during binding. Content shows only when the filters
' are valid and IsFilterButtonClicked is True. Errors in these steps set the abort-and-close state
' and are reported as a critical screen error.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Enumerations
Imports System.ComponentModel
Imports CloudStreet.WinForms.Controls 
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Security

Namespace SupplierQuote.List

    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

        'LAYOUT, DATABINDING AND BUSINESS LOGIC
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        'FIELDS
        Friend Overloads ReadOnly Property Fields As Fields
            Get
                ' _fields is created in Initialise, so this returns Nothing before the first
                ' Initialise; SelectNext and SelectPrevious guard for that.
                Return _fields
            End Get
        End Property

        ' *** Abstract Implemented Methods ***

        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters

           IsInitialised = False
		   
			'The base configuration initialise method is called after the fields have been initialised. After all the fields have been initialised/instantiated then you
			' cannot reset the aborted and close properties. This will cause the section in KeyDown to be reinitialised if the aborted and close was initially set to true, e.g. rowversion exception
			'aborted on screen being initialised.
			ClearAbortAndClose()   

            ScreenName = "SupplierQuote.List"
            ScreenTitle = "Supplier Quotes"

            Try 
				
				' Each part is created only when missing, so a repeated Initialise reuses the
				' existing instances; Fields comes first, and every part is handed this
				' configuration.
				If _fields Is Nothing then _fields = New Fields(Me)
                
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                
                If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
				
				' The default tab is chosen before the view is initialised.
				Fields.Tabs.SelectDefaultTab(True)
				
				_view.Initialise()
				
				
            Catch cacheItem As ScreenDataException

				SetAbortAndClose(CInt(cacheItem.ErrorType), cacheItem.Message, Nothing, cacheItem.ParameterText, cacheItem.UserErrorMessage, Nothing)

			Catch ex As Exception

				SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

			Finally

				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
				
			End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

			With Fields
				
                ' Applies the stored permission type of the add button, the grid tab and the three
                ' filter controls.
                .AddSupplierQuoteButton.ControlPermissions.ApplyPermissionType()
            
				.GridTab.ControlPermissions.ApplyPermissionType()
            
				.StockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				.SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
				.IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType() 
				
                                                
			End With

        End Sub


        Public Overrides Sub ShowScreen()

			With Fields
                
				.Tabs.SuspendDrawing()
                
				' Events are suppressed while the filter and grid caches are cleared and the grid
				' is emptied, then restored before Refresh.
				WFSV.IsSuppressEvents = True 
        
				'RESET CACHE ITEMS AND CLEAR GRIDS 
				FILTER_PANEL_DATA.StockTypeID_CACHEITEM = Nothing
			  
				Grid_DATA.CacheItem = Nothing

				.Grid.Clear()
				
				WFSV.IsSuppressEvents = False

				' Refresh runs while IsInitialised is still False, so it rebinds the main filters
				' and, if content shows, reloads the grid; IsInitialised turns True only
				' afterwards.
				Refresh()
				
				IsInitialised = True
				
			End With
			
        End Sub

        Public Overrides Sub Refresh()

            Try

				With Fields
                
					.Tabs.SuspendDrawing()

                'REFRESH MAIN FILTERS WHICH EITHER BIND OR REFRESH DEPENDENT CONTROLS
                If IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso FILTER_PANEL_DATA.IsValid(Fields) Then
                Else
                      _dataBinder.RefreshMainFilters
                End If

                'SHOW / HIDE CONTENT PANEL
                If Not _dataBinder.Filters_IsValid()  Then
                    
                    ' Invalid filters always hide the content and return to the default tab.
                    IsContentShowing = False
                  
                    .Tabs.SelectDefaultTab(false)
               
				Else
                    ' With valid filters, content shows only after Filter was pressed. Because
                    ' IsFilterButtonClicked starts True, a first show with valid filters displays
                    ' results.
                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                'NOW REFRESH THE SELECTED LAYOUT
                Select Case .Tabs.SelectedTab

                    Case "Grid"
                        ' The grid is refreshed only when its tab is selected and content is
                        ' showing.
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                End Select
                
                'RESET THE HORIZONTAL AND VERTICAL SCROLL BARS OF THE FILTER PANEL
                ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
  
                'SET INITIAL CONTROL TO BE FOCUSSED ON EACH SCREEN SHOW OR REFRESH
                SelectInitialControl()
				
				  'Updates the screens count in the Master screen
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
				
				'THIS LOGIC IS RELATIVE TO THE LAYOUT AND REPORTCRITERIA STATE AND ABSOLUTE FOR THE INITIAL VIEW OF THE EDITOR.
                'THIS NEEDS TO BE EXECUTED AFTER SELECTINITIALCONTROL ABOVE
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' Showing content with auto-collapse on collapses the filter panel; every
                    ' other case expands it.
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
					App.MainForm.ExpandFilterPanel(IsContentShowing)                
                End If

                .Tabs.ResumeDrawing()
                
                End With

            Catch cacheItem As ScreenDataException

				SetAbortAndClose(CInt(cacheItem.ErrorType), cacheItem.Message, Nothing, cacheItem.ParameterText, cacheItem.UserErrorMessage, Nothing)

			Catch ex As Exception

				SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

			Finally

				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

			End Try
            
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()

            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext
        End Sub

        Public Overrides Sub SelectPrevious()

            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious
        End Sub

        Public Overrides Sub SelectInitialControl()

			' Without an InitialControl, focus goes to the first filter.
			If InitialControl Is Nothing Then 
				SelectFirstFilter()
			Else
				InitialControl.Focus()
				InitialControl.Select()
			End If 

        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Screen is typed As Object, so this call is resolved at run time against the content
            ' panel.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Selects the first tab-stop control after the collapse button inside the expanded
            ' filter panel, wrapping if none follows.
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

			With Fields
			
				Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
        
				' Does nothing when the dock has no content panel.
				If contentPanel Is Nothing Then Exit Sub

				contentPanel.Visible = isVisible

				' The collapse button is usable only while results show, so the filter panel can
				' be collapsed only when there is content to show in its place.
				If isVisible Then
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
				End If
					
			End With
				
        End Sub

        ' *** Private Definitions ***
        Friend ReadOnly Property Screen As Object
            Get
                ' Returns this screen window's content panel as Object, so callers bind its
                ' members late.
                Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        ' *** Properties ***

        'PRIMARY GENERAL SCREEN INSTANCE VARIABLES 
        Public Property IsInitialised As Boolean = False

        ''' <summary>
        ''' Starts True; Clear and filter edits on an initialised screen set it False, and the
        ''' Filter button sets it True.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
         
         
        Public Property SpawnParameters  As SpawnParameters

        ' *** Screen Specific Properties ***

		Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True when the content panel's active control is named CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

    End Class

End Namespace
