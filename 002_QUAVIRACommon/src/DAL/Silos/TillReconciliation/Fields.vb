' Gives till reconciliation values names as upper-case strings, each member holding exactly its
' own identifier as text, so code can refer to a member instead of repeating the literal.
Namespace DAL.Silos.TillReconciliation

  Public Module Fields

    ''' <summary>
    ''' ADDEDDATETIME, PREVDATETIME and the CONFIRMED values have no counterpart among Save's
    ''' parameters.
    ''' </summary>
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    ''' <summary>
    ''' Expected, receipts and write-off names are also absent from Save, which sends only the
    ''' actual, banked, safe and spent amounts.
    ''' </summary>
    Public CARDEXPECTEDBALANCE As String = "CARDEXPECTEDBALANCE"
    Public CARDRECEIPTS As String = "CARDRECEIPTS"
    ''' <summary>
    ''' Matches Save's CardsActualBalance parameter apart from case, as do the other amounts Save
    ''' sends.
    ''' </summary>
    Public CARDSACTUALBALANCE As String = "CARDSACTUALBALANCE"
    Public CARDSWRITEOFF As String = "CARDSWRITEOFF"
    Public CASHACTUALBALANCE As String = "CASHACTUALBALANCE"
    Public CASHBANKED As String = "CASHBANKED"
    Public CASHEXPECTEDBALANCE As String = "CASHEXPECTEDBALANCE"
    Public CASHFLOATBALANCE As String = "CASHFLOATBALANCE"
    Public CASHFROMSAFE As String = "CASHFROMSAFE"
    Public CASHOPENINGBALANCE As String = "CASHOPENINGBALANCE"
    Public CASHRECEIPTS As String = "CASHRECEIPTS"
    Public CASHSPENT As String = "CASHSPENT"
    Public CASHTOSAFE As String = "CASHTOSAFE"
    Public CASHWRITEOFF As String = "CASHWRITEOFF"
    Public CHEQUERECEIPTS As String = "CHEQUERECEIPTS"
    Public CHEQUESACTUALBALANCE As String = "CHEQUESACTUALBALANCE"
    Public CHEQUESBANKED As String = "CHEQUESBANKED"
    Public CHEQUESEXPECTEDBALANCE As String = "CHEQUESEXPECTEDBALANCE"
    Public CHEQUESFLOATBALANCE As String = "CHEQUESFLOATBALANCE"
    Public CHEQUESOPENINGBALANCE As String = "CHEQUESOPENINGBALANCE"
    Public CHEQUESWRITEOFF As String = "CHEQUESWRITEOFF"
    Public CONFIRMEDBYUID As String = "CONFIRMEDBYUID"
    Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    ''' <summary>
    ''' Corresponds to Save's Notes parameter, the only text value it sends.
    ''' </summary>
    Public NOTES As String = "NOTES"
    Public PREVDATETIME As String = "PREVDATETIME"
    Public SAFEFLOATBALANCE As String = "SAFEFLOATBALANCE"
    Public SAFEOPENINGBALANCE As String = "SAFEOPENINGBALANCE"
    Public SUBTITLETEXT As String = "SUBTITLETEXT"
    ''' <summary>
    ''' Same text, ignoring case, as the ID parameter that Get, Save and Delete pass.
    ''' </summary>
    Public TILLRECONCILIATIONID As String = "TILLRECONCILIATIONID"
    Public TOTALRECEIPTS As String = "TOTALRECEIPTS"
    Public TOTALSALES As String = "TOTALSALES"
    Public VOUCHERSREDEEMED As String = "VOUCHERSREDEEMED"
    Public VOUCHERSSOLD As String = "VOUCHERSSOLD"

  End Module

End Namespace
