Namespace Stock_Discontinuation.List
Partial Public Class DataBinder

    ''' <summary>
    ''' True once any filter of the panel holds a value.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        ' Reads the live controls through _cfg.Fields, so the result reflects what is currently
        ' entered on screen.
        With _cfg.Fields
            ' OrElse stops at the first filter found set. Check boxes count only when IsChecked is
            ' True, because GetValueOrDefault turns Nothing into False. The search box counts only
            ' when its text is non-empty. The supplier filter is read from Fields.SupplierID
            ' rather than from the selector's text.
            Return Not String.IsNullOrEmpty(.DBSearchTextFilterTextBox.Value) _
                OrElse .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ProductSubCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .IsOrganicFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsBiodynamicFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsWWBottlingFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsFineWineFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsSparklingFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVegetarianFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .IsVeganFilterCheckBox.IsChecked.GetValueOrDefault() _
                OrElse .ProducerIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .FilterRegionIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .SupplierID.HasValue _
                OrElse .ProductVarietyIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .ColourIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .VintageFilterTextBox.Value IsNot Nothing
        End With
    End Function

End Class
End Namespace
