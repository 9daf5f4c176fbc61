' Keeps a region screen's parent-region filter in step with its four cascading filter combo boxes
' and its search text box. Each lifecycle hook and change handler delegates to SetParentRegionID,
' which recomputes the filter and then refreshes the main tab's child filters and the business
' state. The back-navigation hook clears one combo level, and the next recomputation picks that
' change up. All state is reached through the shared Configuration.
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace Region.Details
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Shared by every method here: Fields holds the screen's controls and flags, while DataBinder
    ''' and BusinessLogic perform the refreshes.
    ''' </summary>
    Dim _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' This is the only caller that passes True, so it is the only path that sets
    ''' IsFilterButtonClicked.
    ''' </summary>
    Friend Function PostFilterInitialise() As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(True)

        End With

    End Function

    Friend Function PostRefresh() As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(False)

        End With

    End Function

    ''' <summary>
    ''' Each combo and search-text handler below ignores its sender and simply recomputes the filter
    ''' from the current state of all controls.
    ''' </summary>
    Friend Function ContinentRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(False)

        End With

    End Function

    Friend Function CountryRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(False)

        End With

    End Function

    Friend Function RegionRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(False)

        End With

    End Function

    Friend Function SubRegionRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(False)

        End With

    End Function

    Friend Function DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields

            Return SetParentRegionID(False)

        End With

    End Function

    ''' <summary>
    ''' Clears only the deepest non-empty selection, so each press moves up exactly one level. For
    ''' example, with a country and a region selected, only the region is cleared. It returns
    ''' success even when nothing was selected.
    ''' </summary>
    Friend Function EDITNAVIGATEBACKBUTTON_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            If .SubRegionRegionIDFilterComboBox.SelectedValue IsNot Nothing Then
                'Give precedence to the sub-region selection
                .SubRegionRegionIDFilterComboBox.SelectedValue = Nothing
            ElseIf .RegionRegionIDFilterComboBox.SelectedValue IsNot Nothing Then
                'Second precedence to the region selection
                .RegionRegionIDFilterComboBox.SelectedValue = Nothing
            ElseIf .CountryRegionIDFilterComboBox.SelectedValue IsNot Nothing Then
                'Third precedence to the country
                .CountryRegionIDFilterComboBox.SelectedValue = Nothing
            ElseIf .ContinentRegionIDFilterComboBox.SelectedValue IsNot Nothing Then
                'Lowest to the continent
                .ContinentRegionIDFilterComboBox.SelectedValue = Nothing
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' On a data error it returns early, so neither refresh step below runs.
    ''' </summary>
    Private Function SetParentRegionID(Optional ByVal isFilterButtonClicked As Boolean = False) As ICustomMethodResult

        With _cfg.Fields

            ' Grab the current earth ID here
            If .DBSearchTextFilterTextBox.Value Is Nothing Then
                ' We need to grab the current Earth ID and filter the list
                Dim cache = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, 1)
                ' The lookup must succeed and return exactly one row, because Rows(0) is read
                ' next.
                If Not cache.Success Then
                    Return New CustomMethodError(cache, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\Region.Details\CustomMethods.vb", "SetParentRegionID")
                ElseIf Not cache.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(cache, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\Region.Details\CustomMethods.vb", "SetParentRegionID")
                End If
                Dim earthRegionID = cache.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Region_SimpleList.Fields.REGIONID)
                ' The selections are passed deepest first, with the looked-up ID last, in the same
                ' precedence used by EDITNAVIGATEBACKBUTTON_PreNav.
                .ParentRegionIDFilter = GeneralHelpers.Coalesce(.SubRegionRegionIDFilterComboBox.SelectedValue, .RegionRegionIDFilterComboBox.SelectedValue, .CountryRegionIDFilterComboBox.SelectedValue, .ContinentRegionIDFilterComboBox.SelectedValue, earthRegionID)
            Else
                ' Earth shouldn't be included in the dropdown
                .ParentRegionIDFilter = Nothing

                ' Disable the add and back button for selected Earth region
                .CanAddChildRegion = False
                ' With search text present, the parent filter is removed and both add and back are
                ' turned off; only this branch sets these two flags.
                .CanNavBack = False
            End If

        End With

        ' The filter values must be set before this refresh so the child filters read the new
        ' ParentRegionIDFilter, and the state refresh follows.
        _cfg.DataBinder.RefreshTabDataChildFilters_MainTab()

        _cfg.BusinessLogic.RefreshState()

        ' This only ever sets the flag to True; nothing here resets it to False.
        If isFilterButtonClicked Then _cfg.IsFilterButtonClicked = True

        Return New CustomMethodSuccess

    End Function
End Class
End Namespace
