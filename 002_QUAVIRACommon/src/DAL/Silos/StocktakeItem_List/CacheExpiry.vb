' Empty placeholder class with no members or behaviour.
Namespace DAL.Silos.StocktakeItem_List
    Public Class CacheExpiry
        ' nothing, yet
    End Class
End Namespace
