' Sends one customer record to the usp_SaveSage_ImportCustomer stored procedure and reports the
' outcome as a ProcResult instead of throwing. Save turns its arguments into input parameters,
' opens a fresh connection with the credentials given to the constructor, runs the proc for no
' result set and records success or the caught exception through Finalise. Cache expiry, closing
' the connection and hiding the hour glass sit in Finally blocks, so they run whether the call
' succeeds or fails. The cache list is only read here, through the default CacheExists property.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Constants
Imports System.Collections.Concurrent

Namespace DAL.Silos.Sage_ImportCustomer
    Public Class API
#Region "Service Infrastructure"
        ''' <summary>
        ''' Fixed at construction; each Save call opens its own connection with these values, so one
        ''' API instance can serve many calls.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Cache"
        ''' <summary>
        ''' Starts empty and nothing in this class adds to it; CacheExists walks every item, so a
        ''' lookup costs time in proportion to the list length.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Sage_ImportCustomer"

        ''' <summary>
        ''' Default property, so api(id) can be used. True when at least one cached item has this
        ''' ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' An empty list gives False.
                Return (From item In Me.CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Each argument becomes a proc parameter of the same name: strings as VarChar,
        ''' CREDIT_LIMIT as Float, and the other nullable numbers as SmallInt. A failed open, a SQL
        ''' error or any other exception inside the inner Try ends up in the returned ProcResult, so
        ''' callers must inspect it rather than wait for an exception.
        ''' </summary>
        Public Function Save(ByVal ACCOUNT_REF As String, ByVal ADDRESS_1 As String, ByVal ADDRESS_2 As String, ByVal ADDRESS_3 As String, ByVal ADDRESS_4 As String, ByVal ADDRESS_5 As String, ByVal BANK_ACCOUNT_NAME As String, ByVal BANK_ACCOUNT_NUMBER As String, ByVal BANK_ADDRESS_1 As String, ByVal BANK_NAME As String, ByVal BANK_SORT_CODE As String, ByVal CONTACT_NAME As String, ByVal COUNTRY_CODE As String, ByVal CREDIT_LIMIT As Double?, ByVal CURRENCY As Short?, ByVal DEF_NOM_CODE As String, ByVal DEF_TAX_CODE As String, ByVal DEPT_NUMBER As Short?, ByVal FAX As String, ByVal NAME As String, ByVal TELEPHONE As String, ByVal TELEPHONE_2 As String, ByVal TERMS_AGREED_FLAG As Short?, ByVal VAT_REG_NUMBER As String) As Framework.ProcResult
            Dim Parameters As List(Of SqlParameter) = New List(Of SqlParameter)()
            ' Stays Nothing; it is passed unchanged to every Finalise call.
            Dim webUserName As String = Nothing

            'Ensure that the last activity time is set so we can determine if the app has gone passive.
            RENNONOR.LastActivityDateTime = Date.Now

            Dim result As ProcResult = Nothing
            ' The outer Try makes sure the hour glass is hidden after the inner work, including on
            ' the Return path and when building a parameter throws before the inner Try starts.
            Try

                'Add parameters...
                Parameters.Add(ParameterHelper.CreateParameter("ACCOUNT_REF", SqlDbType.VarChar, ParameterDirection.Input, ACCOUNT_REF))
                Parameters.Add(ParameterHelper.CreateParameter("ADDRESS_1", SqlDbType.VarChar, ParameterDirection.Input, ADDRESS_1))
                Parameters.Add(ParameterHelper.CreateParameter("ADDRESS_2", SqlDbType.VarChar, ParameterDirection.Input, ADDRESS_2))
                Parameters.Add(ParameterHelper.CreateParameter("ADDRESS_3", SqlDbType.VarChar, ParameterDirection.Input, ADDRESS_3))
                Parameters.Add(ParameterHelper.CreateParameter("ADDRESS_4", SqlDbType.VarChar, ParameterDirection.Input, ADDRESS_4))
                Parameters.Add(ParameterHelper.CreateParameter("ADDRESS_5", SqlDbType.VarChar, ParameterDirection.Input, ADDRESS_5))
                Parameters.Add(ParameterHelper.CreateParameter("BANK_ACCOUNT_NAME", SqlDbType.VarChar, ParameterDirection.Input, BANK_ACCOUNT_NAME))
                Parameters.Add(ParameterHelper.CreateParameter("BANK_ACCOUNT_NUMBER", SqlDbType.VarChar, ParameterDirection.Input, BANK_ACCOUNT_NUMBER))
                Parameters.Add(ParameterHelper.CreateParameter("BANK_ADDRESS_1", SqlDbType.VarChar, ParameterDirection.Input, BANK_ADDRESS_1))
                Parameters.Add(ParameterHelper.CreateParameter("BANK_NAME", SqlDbType.VarChar, ParameterDirection.Input, BANK_NAME))
                Parameters.Add(ParameterHelper.CreateParameter("BANK_SORT_CODE", SqlDbType.VarChar, ParameterDirection.Input, BANK_SORT_CODE))
                Parameters.Add(ParameterHelper.CreateParameter("CONTACT_NAME", SqlDbType.VarChar, ParameterDirection.Input, CONTACT_NAME))
                Parameters.Add(ParameterHelper.CreateParameter("COUNTRY_CODE", SqlDbType.VarChar, ParameterDirection.Input, COUNTRY_CODE))
                Parameters.Add(ParameterHelper.CreateParameter("CREDIT_LIMIT", SqlDbType.Float, ParameterDirection.Input, CREDIT_LIMIT))
                Parameters.Add(ParameterHelper.CreateParameter("CURRENCY", SqlDbType.SmallInt, ParameterDirection.Input, CURRENCY))
                Parameters.Add(ParameterHelper.CreateParameter("DEF_NOM_CODE", SqlDbType.VarChar, ParameterDirection.Input, DEF_NOM_CODE))
                Parameters.Add(ParameterHelper.CreateParameter("DEF_TAX_CODE", SqlDbType.VarChar, ParameterDirection.Input, DEF_TAX_CODE))
                Parameters.Add(ParameterHelper.CreateParameter("DEPT_NUMBER", SqlDbType.SmallInt, ParameterDirection.Input, DEPT_NUMBER))
                Parameters.Add(ParameterHelper.CreateParameter("FAX", SqlDbType.VarChar, ParameterDirection.Input, FAX))
                Parameters.Add(ParameterHelper.CreateParameter("NAME", SqlDbType.VarChar, ParameterDirection.Input, NAME))
                Parameters.Add(ParameterHelper.CreateParameter("TELEPHONE", SqlDbType.VarChar, ParameterDirection.Input, TELEPHONE))
                Parameters.Add(ParameterHelper.CreateParameter("TELEPHONE_2", SqlDbType.VarChar, ParameterDirection.Input, TELEPHONE_2))
                Parameters.Add(ParameterHelper.CreateParameter("TERMS_AGREED_FLAG", SqlDbType.SmallInt, ParameterDirection.Input, TERMS_AGREED_FLAG))
                Parameters.Add(ParameterHelper.CreateParameter("VAT_REG_NUMBER", SqlDbType.VarChar, ParameterDirection.Input, VAT_REG_NUMBER))

                'Build the proc result spec.
                '------------------------------------------------------------------------------------------------------
                result = New ProcResult() With {.ProcName = "usp_SaveSage_ImportCustomer", .RootName = "Sage_ImportCustomer", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                'Show the hour glass.
                If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

                '*** Process database save operation ************************************************************************
                Dim conn As New Framework.Connection
                ' Taken before the connection opens, so the start time handed to Finalise includes
                ' the time spent connecting.
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    ' A failed open becomes an exception carrying conn.ConnectionError, so it
                    ' takes the general Catch path and reaches Finalise in the same argument slot
                    ' as any other non-SQL failure.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        'Throwing an error here will result in the catch block being hit.
                        Throw New Exception(conn.ConnectionError)
                    End If
                    ' The timeout is looked up by the proc's DBProcData entry, so changing
                    ' ProcName also needs the matching enum entry.
                    Dim cmd As SqlCommand = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSage_ImportCustomer),
                        .CommandText = result.ProcName
                    }
                    ' The same SqlParameter objects stay in result.Parameters; ADO.NET rejects
                    ' adding a parameter that already belongs to another command's collection, so
                    ' they cannot be put on a second command as they are.
                    cmd.Parameters.AddRange(Parameters.ToArray)

                    ' ExecuteNonQuery fits because the proc returns no record set to map; no
                    ' InfoMessage handler is attached here, so result.Information is not filled.
                    cmd.ExecuteNonQuery()
                    ' On success the three error arguments are Nothing; the Catch blocks below
                    ' fill either the SqlException slot or the general Exception slot, so Finalise
                    ' can tell the kinds of failure apart.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    result.Finalise(webUserName, startTicks, , , sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex, , False)
                Finally

                    '*** No results to map...  ie: SAVE *********************************************************************

                    'Expire cache. 
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Close the connection.
                    If conn IsNot Nothing Then conn.CloseConn()
                    ' Both close and dispose run even after a failed open, since the Connection
                    ' object is created before the inner Try and always exists here.
                    conn.Dispose()
                End Try
                '************************* *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** ***

                'Return the result.
                Return result
            Finally

                'Hide the hour glass.
                If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()

            End Try
        End Function
    End Class

End Namespace
