' Holds the column names of the BondedPickList_List result set. CacheItem.ApplyLinq passes them to
' row.Field to read the filter columns from MasterData.
Namespace DAL.Silos.BondedPickList_List
''' <summary>
''' These are public writable fields, not constants, so any assignment changes the column name for
''' every reader.
''' </summary>
Public Module Fields
    Public BONDEDPICKLISTID As String = "BONDEDPICKLISTID"
    Public BONDEDPICKLISTTYPEID As String = "BONDEDPICKLISTTYPEID"
    Public BONDEDPICKLISTTYPENAME As String = "BONDEDPICKLISTTYPENAME"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public FROMLOCATIONID As String = "FROMLOCATIONID"
    Public FROMLOCATIONNAME As String = "FROMLOCATIONNAME"
    Public ISUNCONFIRMED As String = "ISUNCONFIRMED"
    Public PICKDATE As String = "PICKDATE"
    Public TOLOCATIONID As String = "TOLOCATIONID"
    Public TOLOCATIONNAME As String = "TOLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CONFIRMEDBYUSERDISPLAYNAME As String = "CONFIRMEDBYUSERDISPLAYNAME"
    Public BONDEDPICKLISTREF As String = "BONDEDPICKLISTREF"
    Public SHORTNOTES As String = "SHORTNOTES"
End Module
End Namespace
