' Stand-in for the record objects of Sage Data Objects: SalesRecord (customers), PurchaseRecord
' (suppliers), HeaderData (transaction headers) and SplitData (their splits). Each is a cursor over
' the company's file as it was when the object was made, with a buffer that Fields reads and writes.
Public MustInherit Class RecordSet

    Friend ReadOnly Company As CompanyData
    Friend Table As DataTable
    Private _rows As List(Of DataRow)
    Private _position As Integer
    Friend Buffer As DataRow

    ''' <summary>A cursor over the rows given of the table, or over all of its rows.</summary>
    Friend Sub New(company As CompanyData, table As DataTable, Optional rows As IEnumerable(Of DataRow) = Nothing)
        Me.Company = company
        Me.Table = table
        _rows = If(rows, table.Rows.Cast(Of DataRow)).ToList()
        Buffer = Table.NewRow()
        If _rows.Count > 0 Then Position = 0
    End Sub

    Public ReadOnly Property Fields As New Fields(Me)

    Public ReadOnly Property Count As Integer
        Get
            Return _rows.Count
        End Get
    End Property

    Public Function MoveFirst() As Boolean
        If _rows.Count = 0 Then Return False
        Position = 0
        Return True
    End Function

    Public Function MoveNext() As Boolean
        If _position + 1 >= _rows.Count Then Return False
        Position = _position + 1
        Return True
    End Function

    ''' <summary>The row at the cursor; -1 when the cursor is on no stored row.</summary>
    Friend Property Position As Integer
        Get
            Return _position
        End Get
        Set(value As Integer)
            _position = value
            Buffer = Table.NewRow()
            If value >= 0 Then Buffer.ItemArray = _rows(value).ItemArray
        End Set
    End Property

    Friend ReadOnly Property Rows As List(Of DataRow)
        Get
            Return _rows
        End Get
    End Property

    Friend ReadOnly Property Current As DataRow
        Get
            Return If(_position >= 0 AndAlso _position < _rows.Count, _rows(_position), Nothing)
        End Get
    End Property

    ''' <summary>Moves to the row whose RECORD_NUMBER is the number given.</summary>
    Public Function Read(recordNumber As Integer) As Boolean
        Dim index = _rows.FindIndex(Function(r) r.Field(Of Integer)("RECORD_NUMBER") = recordNumber)
        If index < 0 Then Return False
        Position = index
        Return True
    End Function

End Class

''' <summary>
''' Customers (SalesRecord) and suppliers (PurchaseRecord): AddNew then Update inserts a new account;
''' setting ACCOUNT_REF, Find, Edit then Update changes an existing one. Update is False outside
''' AddNew or Edit, for an empty or already used ACCOUNT_REF on insert.
''' </summary>
Public MustInherit Class AccountRecord
    Inherits RecordSet

    Private _mode As String

    Friend Sub New(company As CompanyData, tableName As String)
        MyBase.New(company, company.Load(tableName))
    End Sub

    Public Sub AddNew()
        Position = -1
        _mode = "AddNew"
    End Sub

    ''' <summary>Finds the account named by the buffer's ACCOUNT_REF and moves to it.</summary>
    Public Function Find() As Boolean
        Dim accountRef = Fields.Item("ACCOUNT_REF").Value
        Dim index = Rows.FindIndex(Function(r) String.Equals(r.Field(Of String)("ACCOUNT_REF"), accountRef, StringComparison.OrdinalIgnoreCase))
        _mode = Nothing
        If index < 0 Then Return False
        Position = index
        Return True
    End Function

    Public Sub Edit()
        If Current IsNot Nothing Then _mode = "Edit"
    End Sub

    Public Function Update() As Boolean
        Dim mode = _mode
        _mode = Nothing
        Dim accountRef As String = Fields.Item("ACCOUNT_REF").Value
        Dim stored = Company.Load(Table.TableName)
        Dim match = stored.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) String.Equals(r.Field(Of String)("ACCOUNT_REF"), If(mode = "Edit", Current.Field(Of String)("ACCOUNT_REF"), accountRef), StringComparison.OrdinalIgnoreCase))
        If mode = "AddNew" Then
            If accountRef = "" OrElse match IsNot Nothing Then Return False
            stored.Rows.Add(Buffer.ItemArray)
        ElseIf mode = "Edit" AndAlso match IsNot Nothing Then
            match.ItemArray = Buffer.ItemArray
        Else
            Return False
        End If
        Company.Save(stored)
        Return True
    End Function

End Class

Public Class SalesRecord
    Inherits AccountRecord

    Friend Sub New(company As CompanyData)
        MyBase.New(company, "SALES")
    End Sub

End Class

Public Class PurchaseRecord
    Inherits AccountRecord

    Friend Sub New(company As CompanyData)
        MyBase.New(company, "PURCHASE")
    End Sub

End Class

Public Class HeaderData
    Inherits RecordSet

    Private _splits As DataTable
    Private _splitsOfHeader As ILookup(Of Integer, DataRow)

    Friend Sub New(company As CompanyData)
        MyBase.New(company, company.Load("HEADER"))
    End Sub

    Public ReadOnly Property RecordNumber As Integer
        Get
            Return Fields.Item("RECORD_NUMBER").Value
        End Get
    End Property

    ''' <summary>The splits of the current header (the split file is read once per HeaderData).</summary>
    Public ReadOnly Property Link As Object
        Get
            If _splits Is Nothing Then
                _splits = Company.Load("SPLIT")
                _splitsOfHeader = _splits.Rows.Cast(Of DataRow).ToLookup(Function(r) r.Field(Of Integer)("HEADER_NUMBER"))
            End If
            Return New SplitData(Company, _splits, _splitsOfHeader(RecordNumber))
        End Get
    End Property

End Class

Public Class SplitData
    Inherits RecordSet

    Friend Sub New(company As CompanyData, table As DataTable, Optional rows As IEnumerable(Of DataRow) = Nothing)
        MyBase.New(company, table, rows)
    End Sub

End Class
