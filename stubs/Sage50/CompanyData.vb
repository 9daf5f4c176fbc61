' Stand-in for a Sage 50 company's data files: customers (SALES), suppliers (PURCHASE), transaction
' headers (HEADER) and splits (SPLIT), and the users allowed to log in (USERS), each an XML file
' with its schema (DataTable.WriteXml) in the company folder. A missing file is an empty table.
' seed/QUAVIRA is such a folder (SETUP.DTA, user MANAGER with no password, two customers, a supplier,
' one invoice), to be copied to where Config's SAGEAPPLICATIONPATH and SAGECOMPANYNAME point.
Friend Class CompanyData

    Private ReadOnly _folder As String

    Private Shared ReadOnly AccountColumns As String() = {"ACCOUNT_REF", "NAME", "ADDRESS_1", "ADDRESS_2", "ADDRESS_3", "ADDRESS_4", "ADDRESS_5",
        "BANK_ACCOUNT_NAME", "BANK_ACCOUNT_NUMBER", "BANK_ADDRESS_1", "BANK_NAME", "BANK_SORT_CODE", "CONTACT_NAME", "COUNTRY_CODE",
        "CREDIT_LIMIT:Double", "CURRENCY:Int16", "DEF_NOM_CODE", "DEF_TAX_CODE", "DEPT_NUMBER:Int16", "FAX", "TELEPHONE", "TELEPHONE_2",
        "TERMS_AGREED_FLAG:Int16", "VAT_REG_NUMBER"}

    Private Shared ReadOnly Tables As New Dictionary(Of String, String()) From {
        {"SALES", AccountColumns},
        {"PURCHASE", AccountColumns.Concat({"TERMS"}).ToArray()},
        {"HEADER", {"RECORD_NUMBER:Int32", "TYPE:Int16", "ACCOUNT_REF", "DATE:DateTime", "POSTED_DATE:DateTime", "INV_REF", "DETAILS", "BANK_CODE",
            "NET_AMOUNT:Double", "TAX_AMOUNT:Double", "CURRENCY:Int16", "FOREIGN_NET_AMOUNT:Double", "FOREIGN_TAX_AMOUNT:Double", "FOREIGN_RATE:Double",
            "FIRST_SPLIT:Int32"}},
        {"SPLIT", {"RECORD_NUMBER:Int32", "HEADER_NUMBER:Int32", "TYPE:Int16", "DATE:DateTime", "NOMINAL_CODE", "DEPT_NUMBER:Int16", "INTERNAL_REF",
            "TAX_CODE", "DETAILS", "NET_AMOUNT:Double", "TAX_AMOUNT:Double"}},
        {"USERS", {"NAME", "PASSWORD"}}
    }

    Public Sub New(folder As String)
        _folder = folder
    End Sub

    Public Function Load(name As String) As DataTable
        Dim table As New DataTable(name)
        For Each column In Tables(name)
            Dim parts = column.Split(":"c)
            table.Columns.Add(parts(0), If(parts.Length > 1, Type.GetType("System." & parts(1)), GetType(String)))
        Next
        Dim file = FileOf(name)
        If IO.File.Exists(file) Then table.ReadXml(file)
        Return table
    End Function

    Public Sub Save(table As DataTable)
        table.AcceptChanges()
        table.WriteXml(FileOf(table.TableName), XmlWriteMode.WriteSchema)
    End Sub

    Public Function IsUser(userName As String, password As String) As Boolean
        Return Load("USERS").Rows.Cast(Of DataRow).Any(
            Function(r) String.Equals(r.Field(Of String)("NAME"), userName, StringComparison.OrdinalIgnoreCase) AndAlso
                        If(r.Field(Of String)("PASSWORD"), "") = If(password, ""))
    End Function

    Private Function FileOf(name As String) As String
        Return Path.Combine(_folder, name & ".xml")
    End Function

End Class
