Namespace Stock_Total.List
Partial Public Class DataBinder

    ''' <summary>
    ''' True once any filter of the panel holds a value.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        ' The checks are joined with OrElse, so evaluation stops at the first filter found set.
        ' For example, with only IsActive ticked, every earlier test is False and the last one
        ' makes the result True. Check boxes count only when IsChecked is True, because a null
        ' state becomes False through GetValueOrDefault. The search text counts when it is
        ' non-empty, but the vintage value is tested only against Nothing. FilterSupplierID and
        ' ProductID are nullable values counted by HasValue rather than by controls.
        With _cfg.Fields
            Return Not String.IsNullOrEmpty(.DBSearchTextFilterTextBox.Value) _
                OrElse .FilterSupplierID.HasValue _
                OrElse .FilterSupplierQuoteIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductSubCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductTagIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .IsOrganicFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsBiodynamicFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsFineWineFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsSparklingFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVegetarianFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVeganFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsAgencyFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVindiesFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .ProducerIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductID.HasValue _
                OrElse .VintageFilterTextBox.Value IsNot Nothing _
                OrElse .IsDutyPaidStockRequiredFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .HasDutyPaidStockFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsRecentLowDutyPaidStockFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsActiveFilterCheckBox.IsChecked.GetValueOrDefault()
        End With
    End Function

End Class
End Namespace
