' Loads data into the product selector. RefreshControls and RefreshTabFilters_MainTab copy the
' spawn parameters into Fields, while Refresh_Grid decides whether the grid is usable, runs the
' product search with the search text and main-tab filters, and fills the grid. Branches that test
' _cfg.IsInitialised act only during the first Refresh, because Configuration sets that flag
' afterwards. Refresh_Grid has no Try block of its own, so a failed search reaches the caller's
' handler as a ScreenDataException.
Imports QUAVIRA.Common.Structures

Namespace Product.Selector

Public Class DataBinder
   Public Property IsDirty As Boolean = False

    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub

    ''' <summary>
    ''' Permission state is reset first so each call works out the grid's access from scratch.
    ''' ApplyPermissionType and the clearing of HasFiltersChanged run at the end on every path that
    ''' does not throw.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()

            ' With no ProductID, no search text, no filter selected and IsDisplayOnLoad off, the
            ' grid gets NoAccess and no search runs. These And operators evaluate every operand.
            ' For example, a spawned ProductID of 42 with empty text makes this test false, so the
            ' grid gets FullUse.
            If Not .ProductID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
            Else
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.FullUse

                ' In this branch the search runs when ProductID or search text is set, when the
                ' screen is initialised, or when IsDisplayOnLoad is on. The one case that skips it
                ' is a first load enabled only by selected filters, which leaves the grid at
                ' FullUse with no new rows.
                If Not (Not .ProductID.HasValue AndAlso .SearchTextBox.Value Is Nothing AndAlso Not _cfg.IsInitialised) OrElse _cfg.IsDisplayOnLoad Then

                    ' Search text of Nothing is passed as an empty string. The result is kept in
                    ' Grid_DATA.CacheItem, which Configuration.Refresh checks through IsValid.
                    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.Get(If(.SearchTextBox.Value, ""), .Main_IsActiveFilter, .ProductID,
                                                                                              .Main_VintageFilter, .Main_ColourIDFilter, .Main_IsBiodynamicFilter, .Main_IsFineWineFilter,
                                                                                              .Main_IsOrganicFilter, .Main_IsSparklingFilter, .Main_ProducerIDFilter, .Main_ProductCategoryIDFilter,
                                                                                              .Main_ProductSubCategoryIDFilter, .Main_ProductTypeIDFilter, .Main_RegionIDFilter, .Main_ProductTagIDFilter,
                                                                                              .Main_ProductVarietyIDFilter, .Main_IsVeganFilter, .Main_IsVegetarianFilter,
                                                                                              .Main_IsAgencyFilter, .Main_IsVindiesFilter)
                    ' Throwing the failed cache item ends the method here, so the grid keeps its
                    ' old rows and permissions are not reapplied.
                    If Not Grid_DATA.CacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

                    .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                    ' On first load with a spawned ProductID, the row for that ID is selected and
                    ' its full name is shown in the search box. If the grid has no current row,
                    ' the search box is cleared and SearchTextBox_Validated is called, which
                    ' clears ProductID and reloads when it sees changed text or filters. That
                    ' nested reload has no ProductID, so it cannot re-enter this block.
                    If .ProductID.HasValue AndAlso Not _cfg.IsInitialised Then
                        If .Grid.CurrentRow IsNot Nothing Then
                            .Grid.SelectRow(.ProductID)
                            .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.ProductFullName)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If

                End If
            End If

            .Grid.ApplyPermissionType()
            .HasFiltersChanged = False
        End With


    End Sub


#Region "Compliance Filters"

#End Region

    ''' <summary>
    ''' Every filter is reset only on first load. Then, while MainTab_IsInitialised is False, each
    ''' filter whose spawn parameter has a value takes that value, and parameters without a value
    ''' leave the reset default. For example, a spawned Main_IsVegan of True sets Main_IsVeganFilter
    ''' to True while Main_IsOrganicFilter stays False.
    ''' </summary>
    Public Sub RefreshTabFilters_MainTab()

        Try

            With _cfg.Fields

                If Not _cfg.IsInitialised Then
                    .Main_IsActiveFilter = False
                    .Main_ProducerIDFilter = Nothing
                    .Main_ColourIDFilter = Nothing
                    .Main_ProductCategoryIDFilter = Nothing
                    .Main_ProductSubCategoryIDFilter = Nothing
                    .Main_ProductTypeIDFilter = Nothing
                    .Main_RegionIDFilter = Nothing
                    .Main_VintageFilter = Nothing
                    .Main_IsBiodynamicFilter = False
                    .Main_IsFineWineFilter = False
                    .Main_IsOrganicFilter = False
                    .Main_IsSparklingFilter = False
                    .Main_IsWWBottlingFilter = False
                    .Main_ProductTagIDFilter = Nothing
                    .Main_ProductVarietyIDFilter = Nothing
                    .Main_IsVegetarianFilter = False
                    .Main_IsVeganFilter = False
                    .Main_IsAgencyFilter = False
                    .Main_IsVindiesFilter = False
                End If

                If _cfg.SpawnParameters.Main_IsActive.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive
                If _cfg.SpawnParameters.Main_ProducerID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProducerIDFilter = _cfg.SpawnParameters.Main_ProducerID
                If _cfg.SpawnParameters.Main_ColourID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ColourIDFilter = _cfg.SpawnParameters.Main_ColourID
                If _cfg.SpawnParameters.Main_ProductCategoryID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProductCategoryIDFilter = _cfg.SpawnParameters.Main_ProductCategoryID
                If _cfg.SpawnParameters.Main_ProductSubCategoryID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProductSubCategoryIDFilter = _cfg.SpawnParameters.Main_ProductSubCategoryID
                If _cfg.SpawnParameters.Main_ProductTypeID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProductTypeIDFilter = _cfg.SpawnParameters.Main_ProductTypeID
                If _cfg.SpawnParameters.Main_RegionID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_RegionIDFilter = _cfg.SpawnParameters.Main_RegionID
                If _cfg.SpawnParameters.Main_Vintage.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_VintageFilter = _cfg.SpawnParameters.Main_Vintage
                If _cfg.SpawnParameters.Main_IsBiodynamic.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsBiodynamicFilter = _cfg.SpawnParameters.Main_IsBiodynamic
                If _cfg.SpawnParameters.Main_IsFineWine.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsFineWineFilter = _cfg.SpawnParameters.Main_IsFineWine
                If _cfg.SpawnParameters.Main_IsOrganic.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsOrganicFilter = _cfg.SpawnParameters.Main_IsOrganic
                If _cfg.SpawnParameters.Main_IsSparkling.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsSparklingFilter = _cfg.SpawnParameters.Main_IsSparkling
                If _cfg.SpawnParameters.Main_IsWWBottling.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsWWBottlingFilter = _cfg.SpawnParameters.Main_IsWWBottling
                If _cfg.SpawnParameters.Main_ProductTagID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProductTagIDFilter = _cfg.SpawnParameters.Main_ProductTagID
                If _cfg.SpawnParameters.Main_ProductVarietyID.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_ProductVarietyIDFilter = _cfg.SpawnParameters.Main_ProductVarietyID
                If _cfg.SpawnParameters.Main_IsVegetarian.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsVegetarianFilter = _cfg.SpawnParameters.Main_IsVegetarian
                If _cfg.SpawnParameters.Main_IsVegan.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsVeganFilter = _cfg.SpawnParameters.Main_IsVegan
                If _cfg.SpawnParameters.Main_IsAgency.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsAgencyFilter = _cfg.SpawnParameters.Main_IsAgency
                If _cfg.SpawnParameters.Main_IsVindies.HasValue AndAlso Not _cfg.MainTab_IsInitialised Then .Main_IsVindiesFilter = _cfg.SpawnParameters.Main_IsVindies
            End With

        Catch e1 As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(e1.ErrorType, e1.Message, , e1.ParameterText, e1.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception,,ex)
        Finally
            If _cfg.IsAbortAndClose Then QUAVIRA.Main.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub



    ''' <summary>
    ''' Field writes happen with the global IsSuppressEvents setting raised, and it is lowered
    ''' afterwards. On first load the product fields and search text are cleared. ProductID is then
    ''' copied from the spawn parameters on every call, so a Nothing parameter leaves it empty.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                .ProductFullName = Nothing
                .ProductID = Nothing
                .SearchTextBox.Value = Nothing
            End If

            .ProductID = _cfg.SpawnParameters.ProductID


            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        End With

        IsDirty = False

    End Sub

    Public Function Filters_IsSelected() As Boolean


        With _cfg.Fields


        End With

        ' Returns False, so Refresh_Grid enables the grid only through ProductID, search text or
        ' IsDisplayOnLoad.
        Return False


    End Function

End Class

End Namespace
