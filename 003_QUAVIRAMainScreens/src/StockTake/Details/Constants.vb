' Keys for a stocktake details screen with three tabs (main, totals and invalid corrections),
' three grids, filter data, six unprefixed buttons and three grid buttons. Button keys repeat
' their constant name; grid button keys start with the upper-cased grid key and end with the
' action.
Namespace StockTake.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' Tab text spells "Stocktake" with a lower-case t, unlike the StockTake namespace; the keys
    ''' are matched as written.
    ''' </summary>
    Public Const TAB_STOCKTAKEITEM_TOTALS As String = "StocktakeItem_Totals"

    Public Const TAB_STOCKTAKEITEM_INVALIDCORRECTION As String = "StocktakeItem_InvalidCorrection"

    ''' <summary>
    ''' The unprefixed grid key is "Grid"; the other two are their tab text plus "Grid", so
    ''' "StocktakeItem_Totals" gives "StocktakeItem_TotalsGrid".
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const STOCKTAKEITEM_TOTALSGRID As String = "StocktakeItem_TotalsGrid"

    Public Const STOCKTAKEITEM_INVALIDCORRECTIONGRID As String = "StocktakeItem_InvalidCorrectionGrid"

    ''' <summary>
    ''' Six buttons with no grid prefix follow: confirm, discard, add, a movement view and two
    ''' exports.
    ''' </summary>
    Public Const CONFIRMSTOCKTAKEBUTTON As String = "CONFIRMSTOCKTAKEBUTTON"

    Public Const DISCARDSTOCKTAKEBUTTON As String = "DISCARDSTOCKTAKEBUTTON"

    Public Const ADDSTOCKTAKEITEMBUTTON As String = "ADDSTOCKTAKEITEMBUTTON"

    Public Const VIEWSTOCK_MOVEMENTBUTTON As String = "VIEWSTOCK_MOVEMENTBUTTON"

    Public Const EXPORTSTOCKTAKEITEMREPORTBUTTON As String = "EXPORTSTOCKTAKEITEMREPORTBUTTON"

    Public Const EXPORTSTOCKTAKEITEM_TOTALSREPORTBUTTON As String = "EXPORTSTOCKTAKEITEM_TOTALSREPORTBUTTON"

    ''' <summary>
    ''' GRID_ here pairs with the bare GRID key.
    ''' </summary>
    Public Const GRID_VIEWSTOCKTARGETBUTTON As String = "GRID_VIEWSTOCKTARGETBUTTON"

    ''' <summary>
    ''' For example, STOCKTAKEITEM_TOTALSGRID_ is the totals grid key upper-cased, and
    ''' VIEWSTOCKTAKEITEMBUTTON is the action.
    ''' </summary>
    Public Const STOCKTAKEITEM_TOTALSGRID_VIEWSTOCKTAKEITEMBUTTON As String = "STOCKTAKEITEM_TOTALSGRID_VIEWSTOCKTAKEITEMBUTTON"

    Public Const STOCKTAKEITEM_INVALIDCORRECTIONGRID_VIEWSTOCK_MANAGEBUTTON As String = "STOCKTAKEITEM_INVALIDCORRECTIONGRID_VIEWSTOCK_MANAGEBUTTON"

    Public Const STOCKTAKEITEM_INVALIDCORRECTIONGRID_EDITSTOCKTAKEITEMBUTTON As String = "STOCKTAKEITEM_INVALIDCORRECTIONGRID_EDITSTOCKTAKEITEMBUTTON"

End Module
End Namespace
