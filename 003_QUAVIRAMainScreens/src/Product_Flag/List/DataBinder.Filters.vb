Namespace Product_Flag.List
Partial Public Class DataBinder

    ''' <summary>
    ''' True once any filter of the panel holds a value.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        ' Every term reads a control through _cfg.Fields, so _cfg has to be assigned before this
        ' is called, or the first access throws a NullReferenceException. A filter control added
        ' to the panel is counted only once a matching term is added below.
        With _cfg.Fields
            ' OrElse stops at the first True term, and the test differs by control. The search
            ' text counts only when it is non-empty, so both Nothing and "" read as unset. Combo
            ' boxes, the vintage box and the date picker count when their value is not Nothing.
            ' SupplierID counts through HasValue. Check boxes count only when IsChecked is True,
            ' because GetValueOrDefault turns a Nothing state into False. For example, with every
            ' filter empty except IsActiveFilterCheckBox ticked, all terms before the last give
            ' False, the last gives True, and the function returns True.
            Return Not String.IsNullOrEmpty(.DBSearchTextFilterTextBox.Value) _
                OrElse .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductSubCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .IsOrganicFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsBiodynamicFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsFineWineFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsSparklingFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVegetarianFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVeganFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .ProducerIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .SearchRegionIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .SupplierID.HasValue _
                OrElse .IsAgencyFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVindiesFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsAgencyOrVindiesFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .ProductTagIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductVarietyIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ColourIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .VintageFilterTextBox.Value IsNot Nothing _
                OrElse .ExciseCodeIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .AddedDateFromFilterDatePicker.Value IsNot Nothing _
                OrElse .IsPendingFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsWebAlwaysFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsWebIfStockFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsWebBondedFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsWebDutyPaidFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .HasStockFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsActiveFilterCheckBox.IsChecked.GetValueOrDefault()
        End With
    End Function

End Class
End Namespace
