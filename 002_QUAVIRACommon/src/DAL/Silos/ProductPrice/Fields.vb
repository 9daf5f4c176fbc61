' Names the columns of the ProductPrice result as module-level strings, each value spelled exactly
' like its own field name, so code elsewhere can refer to a column without typing the literal
' text.
Namespace DAL.Silos.ProductPrice

  ''' <summary>
  ''' Contains the names of each column within the "ProductPrice" proc.
  ''' </summary>
  Public Module Fields

#Region " A U T O - G E N E R A T E D - C O D E  ( Do not place any custom code within this region. )"

    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public PRODUCTPRICEID As String = "PRODUCTPRICEID"

#End Region

  End Module

End Namespace
