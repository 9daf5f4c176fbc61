Namespace Stock_Location.List
Partial Public Class DataBinder

	''' <summary>
	''' True once any filter of the panel holds a value.
	''' </summary>
	Public Function Filters_IsSelected() As Boolean
		' The checks are joined with OrElse, so evaluation stops at the first filter found set. A
		' checkbox whose IsChecked is Nothing counts as unchecked through GetValueOrDefault.
		' ProductID and SupplierID count only when their nullable value is present.
		With _cfg.Fields
			' The search text counts as soon as it is non-empty, so a value of only spaces makes
			' this True. Example: with every combo empty and every checkbox clear except IsActive,
			' the final term gives True.
			Return Not String.IsNullOrEmpty(.DBSearchTextFilterTextBox.Value) _
				OrElse .LocationIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProductSubCategoryIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProductTagIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProducerIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .RegionIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProductVarietyIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ColourIDFilterComboBox.SelectedValue IsNot Nothing _
				OrElse .ProductID.HasValue OrElse .SupplierID.HasValue _
				OrElse .IsOrganicFilterCheckBox.IsChecked.GetValueOrDefault() OrElse .IsBiodynamicFilterCheckBox.IsChecked.GetValueOrDefault() _
				OrElse .IsFineWineFilterCheckBox.IsChecked.GetValueOrDefault() OrElse .IsSparklingFilterCheckBox.IsChecked.GetValueOrDefault() _
				OrElse .IsVegetarianFilterCheckBox.IsChecked.GetValueOrDefault() OrElse .IsVeganFilterCheckBox.IsChecked.GetValueOrDefault() _
				OrElse .IsAgencyFilterCheckBox.IsChecked.GetValueOrDefault() OrElse .IsVindiesFilterCheckBox.IsChecked.GetValueOrDefault() _
				OrElse .IsAgencyOrVindiesFilterCheckBox.IsChecked.GetValueOrDefault() OrElse .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.GetValueOrDefault() _
				OrElse .HasStockFilterCheckBox.IsChecked.GetValueOrDefault() OrElse .IsActiveFilterCheckBox.IsChecked.GetValueOrDefault()
		End With
	End Function

End Class
End Namespace
