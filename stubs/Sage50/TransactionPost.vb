' Stand-in for the TransactionPost object of Sage Data Objects: a header and its split items, posted
' together by Update into the company's HEADER and SPLIT files. Update is False when the header has
' no TYPE, there is no item, or ACCOUNT_REF names no customer or supplier. A split takes the header's
' TYPE, DATE and DETAILS where it has none of its own.
Public Class TransactionPost
    Inherits RecordSet

    Private ReadOnly _splits As New List(Of SplitData)

    Friend Sub New(company As CompanyData)
        MyBase.New(company, company.Load("HEADER"), {})
        Items = New TransactionItems(Me)
    End Sub

    Public ReadOnly Property Header As Fields
        Get
            Return Fields
        End Get
    End Property

    Public ReadOnly Property Items As TransactionItems

    ''' <summary>The record number of the header that the last Update wrote.</summary>
    Public ReadOnly Property PostingNumber As Integer

    Public Function Update() As Boolean
        Dim accountRef As String = Header("ACCOUNT_REF").Value
        If CShort(Header("TYPE").Value) = 0 OrElse _splits.Count = 0 Then Return False
        If accountRef <> "" AndAlso Not {"SALES", "PURCHASE"}.Any(
                Function(t) Company.Load(t).Rows.Cast(Of DataRow).Any(Function(r) String.Equals(r.Field(Of String)("ACCOUNT_REF"), accountRef, StringComparison.OrdinalIgnoreCase))) Then Return False

        Dim headers = Company.Load("HEADER")
        Dim splits = Company.Load("SPLIT")
        Dim headerNumber = NextNumber(headers)
        Dim splitNumber = NextNumber(splits)
        Header("RECORD_NUMBER").Value = headerNumber
        Header("FIRST_SPLIT").Value = splitNumber
        For Each item In _splits
            item.Fields("RECORD_NUMBER").Value = splitNumber
            item.Fields("HEADER_NUMBER").Value = headerNumber
            For Each name In {"TYPE", "DATE", "DETAILS"}
                If item.Fields(name).IsEmpty Then item.Fields(name).Value = Header(name).Value
            Next
            splits.Rows.Add(item.Buffer.ItemArray)
            splitNumber += 1
        Next
        headers.Rows.Add(Buffer.ItemArray)
        Company.Save(splits)
        Company.Save(headers)
        _PostingNumber = headerNumber
        Return True
    End Function

    Private Shared Function NextNumber(table As DataTable) As Integer
        Return If(table.Rows.Count = 0, 1, table.Rows.Cast(Of DataRow).Max(Function(r) r.Field(Of Integer)("RECORD_NUMBER")) + 1)
    End Function

    Public Class TransactionItems

        Private ReadOnly _post As TransactionPost

        Friend Sub New(post As TransactionPost)
            _post = post
        End Sub

        ''' <summary>A new, empty split of the transaction.</summary>
        Public Function Add() As SplitData
            Dim item As New SplitData(_post.Company, _post.Company.Load("SPLIT"), {})
            _post._splits.Add(item)
            Return item
        End Function

    End Class

End Class
