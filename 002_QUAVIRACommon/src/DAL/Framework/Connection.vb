' Wraps a single SqlConnection built from the credentials in AppDbCredentials. OpenConn stores new
' credentials, drops any earlier connection, checks the credentials and opens a connection. It
' reports problems through ConnectionError and a Boolean instead of throwing. Conn afterwards
' reopens on demand whenever the connection is not open and all four credentials are present.
' CloseConn and Dispose close the connection and drop the reference, after which ConnectionState
' reports Closed.
Imports System.Data.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports System.Data.SqlClient
Imports RENNONOR = QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Framework

    Public Class Connection
        Implements IDisposable

        ''' <summary>
        ''' Servers whose name contains this text get an encrypted connection that also validates
        ''' the server certificate.
        ''' </summary>
        Public Const AZURE_DOMAIN_NAME = "database.windows.net"

        Private _connection As SqlConnection

        Public Property AppDbCredentials As AppDBCredentials = New AppDBCredentials
        Public Property ConnectionError As String
        Public Property SuppressFeedback As Boolean

        Public ReadOnly Property IsOpen As Boolean
            Get

                If _connection Is Nothing Then Return False
                Return _connection.State = ConnectionState.Open

            End Get
        End Property

        Public ReadOnly Property ConnectionString As String
            Get

                ' Rebuilt on every read from the current credentials: SQL Server login rather than
                ' Windows authentication, pooling on, a five-second connect timeout, and the
                ' machine and application names so sessions can be told apart on the server.
                Dim ct As New SqlConnectionStringBuilder() With {
                    .WorkstationID = Environment.MachineName,
                    .ApplicationName = RENNONOR.AppDisplayName,
                    .Pooling = True,
                    .IntegratedSecurity = False,
                    .ConnectTimeout = 5,
                    .DataSource = Me.AppDbCredentials.Server,
                    .InitialCatalog = Me.AppDbCredentials.Database,
                    .UserID = Me.AppDbCredentials.UserName,
                    .Password = Me.AppDbCredentials.Password
            }

                If Me.AppDbCredentials.Server.Contains(AZURE_DOMAIN_NAME) Then
                    ct.Encrypt = True
                    ct.TrustServerCertificate = False
                End If

                Return ct.ConnectionString

            End Get
        End Property

        Public ReadOnly Property Conn As SqlConnection
            Get

                ' Unlike OpenConn this does not catch, so a failed Open throws to the caller. If
                ' any credential is empty, the existing connection, possibly Nothing or closed, is
                ' returned unchanged.
                If Me.ConnectionState <> ConnectionState.Open AndAlso
                    Not (String.IsNullOrEmpty(Me.AppDbCredentials.Server) OrElse
                    String.IsNullOrEmpty(Me.AppDbCredentials.Database) OrElse
                    String.IsNullOrEmpty(Me.AppDbCredentials.UserName) OrElse
                    String.IsNullOrEmpty(Me.AppDbCredentials.Password)) Then

                    _connection = New SqlConnection(Me.ConnectionString)
                    ConnectionError = ""
                    _connection.Open()

                End If

                Return _connection

            End Get
        End Property

        Public ReadOnly Property ConnectionState As ConnectionState
            Get

                ' Reports Closed when no connection object exists, so callers need no Nothing
                ' check.
                Return If(_connection Is Nothing, ConnectionState.Closed, _connection.State)

            End Get
        End Property

        Public Function OpenConn(ByVal dbServer As String, ByVal dbName As String, ByVal dbUser As String, ByVal dbUserPassword As String) As Boolean

            Me.AppDbCredentials.Server = dbServer
            Me.AppDbCredentials.Database = dbName
            Me.AppDbCredentials.UserName = dbUser
            Me.AppDbCredentials.Password = dbUserPassword

            ConnectionError = ""
            ' Any earlier connection, open or not, is closed and released here.
            If _connection IsNot Nothing Then CloseConn()

            Dim connOpen As Boolean = False
            ' A failed credential check returns False with a message and leaves no connection
            ' object, since the earlier one was already released.
            If String.IsNullOrEmpty(Me.AppDbCredentials.Server) Then

                ConnectionError = "Database Server cannot be NULL"
                Return False

            ElseIf String.IsNullOrEmpty(Me.AppDbCredentials.UserName) Then

                ConnectionError = "Database UserName cannot be NULL"
                Return False

            ElseIf String.IsNullOrEmpty(Me.AppDbCredentials.Password) Then

                ConnectionError = "Database Password cannot be NULL"
                Return False

            Else
                _connection = New SqlConnection(Me.ConnectionString)
                Try
                    _connection.Open()
                    If Me.ConnectionState = ConnectionState.Open Then connOpen = True
                Catch ex As SqlException
                    ConnectionError = ex.Message
                    Return False
                Catch ex As Exception
                    ConnectionError = ex.Message
                    If Not Me.SuppressFeedback Then RENNONOR.HandleError.Invoke(ex.Message)
                    Return False
                End Try
            End If

            Return connOpen

        End Function

        Public Sub CloseConn()

            ' Can be called repeatedly. With pooling on, Close hands the physical connection back
            ' to the pool, and clearing the field makes the next Conn read build a new connection.
            If _connection IsNot Nothing Then
                If _connection.State = ConnectionState.Open Then
                    _connection.Close()
                End If
            End If
            _connection = Nothing

        End Sub

#Region "IDisposable Support"

        Private _disposedValue As Boolean
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' The flag makes later Dispose calls do nothing; the connection is closed whether or
            ' not disposing is true.
            If Not _disposedValue Then
                If disposing Then
                End If

                CloseConn()
            End If
            _disposedValue = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

#End Region


    End Class

End Namespace
