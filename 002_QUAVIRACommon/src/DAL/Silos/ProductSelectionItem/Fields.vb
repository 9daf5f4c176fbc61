' Declares an empty Fields module for the ProductSelectionItem namespace.
Namespace DAL.Silos.ProductSelectionItem
Public Module Fields
End Module
End Namespace
