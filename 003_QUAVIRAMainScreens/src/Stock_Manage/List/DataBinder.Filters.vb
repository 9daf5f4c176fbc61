Namespace Stock_Manage.List
Partial Public Class DataBinder

    ''' <summary>
    ''' True once any filter of the panel holds a value.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        ' Counts the search text, six combos including StockLocation, the six attribute
        ' checkboxes, ProductID and IsActive. Unlike the Stock_Location version, there is no
        ' SupplierID and no agency or vindies checkbox.
        With _cfg.Fields
            ' OrElse stops at the first set filter. An IsChecked of Nothing counts as unchecked,
            ' and a search text of only spaces counts as set.
            Return Not String.IsNullOrEmpty(.DBSearchTextFilterTextBox.Value) _
                OrElse .LocationIDFilterComboBox.SelectedValue IsNot Nothing _
                OrElse .StockLocationIDFilterComboBox.SelectedValue IsNot Nothing _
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
                OrElse .ProductID.HasValue _
                OrElse .IsActiveFilterCheckBox.IsChecked.GetValueOrDefault()
        End With
    End Function

End Class
End Namespace
