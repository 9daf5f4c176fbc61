' Carries an optional product type ID given when the product category list is opened. Setting a
' non-null ID marks that both a spawn value and a visible filter value are present.
Imports CloudStreet.WinForms.Interfaces


Namespace ProductCategory.List
    Public Class SpawnParameters : Implements ISpawnParameters

        Sub New()
        End Sub
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ProductTypeID As Integer? = Nothing
        Public Property ProductTypeID As Integer?
            Get
                Return _ProductTypeID
            End Get
            Set(value As Integer?)
                ' Only this setter changes the two flags, and it only sets them to True. Assigning
                ' Nothing later clears the ID but leaves both flags True.
                _ProductTypeID = value
                If Not value Is Nothing Then
                    HasSpawnCallValue = True
                End If
                If Not value Is Nothing Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property
    End Class
End Namespace
