Namespace DAL.Silos.PickList_List
''' <summary>
''' Column names in the procedure's result set. ApplyLinq reads FROMLOCATIONID, ISUNCONFIRMED,
''' PICKLISTREF and TOLOCATIONID, so these must match the returned columns.
''' </summary>
Public Module Fields

    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public CONFIRMEDBYUSERDISPLAYNAME As String = "CONFIRMEDBYUSERDISPLAYNAME"
    Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
    Public FROMLOCATIONID As String = "FROMLOCATIONID"
    Public FROMLOCATIONNAME As String = "FROMLOCATIONNAME"
    Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
    Public PICKLISTID As String = "PICKLISTID"
    Public PICKLISTREF As String = "PICKLISTREF"
    Public TOLOCATIONID As String = "TOLOCATIONID"
    Public TOLOCATIONNAME As String = "TOLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public NOTES As String = "NOTES"
    Public SHORTNOTES As String = "SHORTNOTES"

End Module
End Namespace
