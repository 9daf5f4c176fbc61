Namespace DAL.Silos.SalesOrder_TastingNotes
Public Module Fields
    Public ITEMQTY As String = "ITEMQTY"
    Public SALESORDERID As String = "SALESORDERID"
    Public TASTINGNOTE As String = "TASTINGNOTE"
    Public TASTINGNOTESGIFTFORMAT As String = "TASTINGNOTESGIFTFORMAT"
    Public TASTINGNOTETEXT As String = "TASTINGNOTETEXT"
End Module
End Namespace
