' Completes the StockReturnList API as a Framework.DAL subclass; the only setup here stores the
' supplied database credentials for the class to use.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Extensions
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_StockReturnList
Partial Public Class API
    Inherits Framework.DAL

    REM Constructor requires database connection string
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        ' No check is made here, so a Nothing argument is stored as is.
        _appDbCredentials = appDbCredentials
    End Sub
End Class
End Namespace
