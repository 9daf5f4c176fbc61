' Wraps the Sage data-object COM engine in shared methods that callers drive with a session key.
' OpenConnection loads the engine, connects a workspace to a company folder and returns a new key.
' CloseConnection disconnects, releases the COM objects and voids that key. In between,
' GetSuppliers, GetCustomers and GetTransactions copy ledger records into DataTables, PostCustomer
' and PostSupplier insert or edit one account, and PostTransaction builds and posts one
' transaction from parallel lists of column names and values. All state is shared across the
' process: one engine, one workspace, the company location and the current key, so one connection
' serves every caller at a time.
Imports SageDataObject260
Imports System.IO

Public Class Sage50APIHelper
    ''' <summary>
    ''' Set to the local time by UpdateLastActivity at the start of OpenConnection and
    ''' CloseConnection, once per row while a Get method reads records, and just before each post
    ''' writes to Sage.
    ''' </summary>
    Public Shared Property LastActivity As Date
    ''' <summary>
    ''' Created only by OpenConnection, together with _sageWorkSpace, and released and cleared only
    ''' by CloseConnection. The two are always replaced as a pair, because OpenConnection rebuilds
    ''' both when either one is Nothing.
    ''' </summary>
    Private Shared _sageDataObject As SageDataObject260.SDOEngine
    ''' <summary>
    ''' Every Get and Post method creates its record objects through this workspace. It is therefore
    ''' usable only after OpenConnection has connected it and before CloseConnection has cleared it.
    ''' </summary>
    Private Shared _sageWorkSpace As WorkSpace
    ''' <summary>
    ''' Stored by OpenConnection before the engine is created, because GetSDOEngine reads this field
    ''' and _companyName to locate SETUP.DTA. Calling GetSDOEngine before they are set would build a
    ''' path from Nothing values.
    ''' </summary>
    Private Shared _applicationInstallPath As String
    Private Shared _companyName As String
    Public Const API_ADDRESS As String = "net.tcp://localhost:5000/Sage50API"
    ''' <summary>
    ''' Every Get and Post call compares its key to this value. Each successful OpenConnection
    ''' replaces it, so older keys stop matching. CloseConnection clears it, and while it is
    ''' Nothing every call is refused, whatever key it brings.
    ''' </summary>
    Private Shared _key As String

    Private Const GET_UI_UPDATE_INTERVAL As Integer = 100
    Private Const POST_UI_UPDATE_INTERVAL As Integer = 10

    Private Const INVALID_SECURITY_KEY As String = "Invalid security key"

    ''' <summary>
    ''' Disconnects the workspace, releases both COM objects and clears the fields and the key, in
    ''' that order. When no workspace exists, the only effect is the LastActivity stamp, so a
    ''' repeated call is harmless.
    ''' </summary>
    Public Shared Function CloseConnection() As SageAPIResult
        UpdateLastActivity()
        If Not _sageWorkSpace Is Nothing Then
            Console.WriteLine("Closing Connection ...")
            _sageWorkSpace.Disconnect()

            ' ReleaseComObject throws on an object that is not a COM wrapper, so each release is
            ' guarded by IsComObject.
            If System.Runtime.InteropServices.Marshal.IsComObject(_sageWorkSpace) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_sageWorkSpace)
            If System.Runtime.InteropServices.Marshal.IsComObject(_sageDataObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_sageDataObject)

            ' Clearing both references lets the next OpenConnection see Nothing and create a fresh
            ' engine and workspace instead of reusing released ones. Clearing _key makes every
            ' later Get or Post refuse its key until a new connection is opened.
            _sageWorkSpace = Nothing
            _sageDataObject = Nothing
            _key = Nothing
        End If

    End Function

    ''' <summary>
    ''' Runs in three stages: check the process bitness, create the engine and workspace if they are
    ''' missing, then log in. Each stage returns a CriticalErrorMessage on failure. A new key is
    ''' issued only after all three succeed, so on any failure _key keeps whatever value it had
    ''' before.
    ''' </summary>
    Public Shared Function OpenConnection(applicationInstallPath As String,
                                          companyName As String,
                                          sageLoginUserName As String,
                                          sageLoginPassword As String) As SageAPIResult
        UpdateLastActivity()
        Console.WriteLine("Opening Connection to Sage ...")
        _applicationInstallPath = applicationInstallPath
        _companyName = companyName

        Dim companyFilePath As String

        ' The path is joined with a single backslash and no further checks. For example, install
        ' path "C:\App" and company "Co1" give "C:\App\Co1", which is also the folder GetSDOEngine
        ' reads SETUP.DTA from.
        companyFilePath = _applicationInstallPath & "\" & _companyName

        ' The check comes after the path fields are stored but before any COM object is created. A
        ' 64-bit host is therefore refused without touching the engine.
        If Environment.Is64BitProcess Then
            Return New SageAPIResult With
                {.CriticalErrorMessage = "An error occurred while initialising Sage: Sage Helper is incompatible with a 64 Bit Process"}
        End If

        Try
            ' An engine and workspace left over from an earlier OpenConnection are reused. A new
            ' pair is made only when either reference is missing, as after CloseConnection or on
            ' the first call.
            If _sageDataObject Is Nothing OrElse _sageWorkSpace Is Nothing Then
                ' The ProgID comes from the first byte of SETUP.DTA. A missing or empty file, or
                ' an unregistered ProgID, throws here and is returned through the Catch below as
                ' an initialising error.
                _sageDataObject = CType(CreateObject(GetSDOEngine), SDOEngine)
                _sageWorkSpace = CType(_sageDataObject.Workspaces.Add("Example"), WorkSpace)
            End If
            ' Add can return Nothing without throwing, so that case gets its own message, separate
            ' from the exception path.
            If _sageWorkSpace Is Nothing Then Return New SageAPIResult With
                {.CriticalErrorMessage = "An error occurred while initialising Sage: Unable to find Sage Work Space"}

        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while initialising Sage:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try

        Try
            Dim result As Boolean
            ' Connect reports a failed login by returning False, which yields "Unable to log in".
            ' An exception from Connect is reported separately with its own message.
            If companyFilePath <> "" Then result = _sageWorkSpace.Connect(companyFilePath, sageLoginUserName, sageLoginPassword, "Example")

            If Not result Then Return New SageAPIResult With
                {.CriticalErrorMessage = "Unable to log in"}

        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while logging in to Sage:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try

        ' Guid.ToString gives 36 characters with four dashes. Removing the dashes leaves 32 hex
        ' characters; for example, "0f8fad5b-d9cb-469f-a165-70867728950e" becomes
        ' "0f8fad5bd9cb469fa16570867728950e". Each successful login produces a different value.
        _key = Guid.NewGuid().ToString().Replace("-", "")

        Return New SageAPIResult With
            {.Key = _key}
    End Function


    ''' <summary>
    ''' Builds a DataTable with a fixed supplier schema, then walks every PurchaseRecord from first
    ''' to last, adding one row per record. An empty ledger returns the table with its columns and
    ''' no rows. Any failure discards the whole table and returns only the error message.
    ''' </summary>
    Public Shared Function GetSuppliers(key As String) As SageAPIResult
        ' In VB string comparison, a Nothing argument compares as an empty string, so it never
        ' equals the 32-character key. The explicit _key Is Nothing test covers the closed state.
        If _key Is Nothing OrElse key <> _key Then Return New SageAPIResult With
                {.CriticalErrorMessage = INVALID_SECURITY_KEY}

        Try
            Dim ds = New DataTable With {.TableName = "Suppliers"}
            ds.Columns.Add("ACCOUNT_REF", GetType(String))
            ds.Columns.Add("ADDRESS_1", GetType(String))
            ds.Columns.Add("ADDRESS_2", GetType(String))
            ds.Columns.Add("ADDRESS_3", GetType(String))
            ds.Columns.Add("ADDRESS_4", GetType(String))
            ds.Columns.Add("ADDRESS_5", GetType(String))
            ds.Columns.Add("BANK_ACCOUNT_NAME", GetType(String))
            ds.Columns.Add("BANK_ACCOUNT_NUMBER", GetType(String))
            ds.Columns.Add("BANK_ADDRESS_1", GetType(String))
            ds.Columns.Add("BANK_NAME", GetType(String))
            ds.Columns.Add("BANK_SORT_CODE", GetType(String))
            ds.Columns.Add("CONTACT_NAME", GetType(String))
            ds.Columns.Add("COUNTRY_CODE", GetType(String))
            ds.Columns.Add("CREDIT_LIMIT", GetType(Double))
            ds.Columns("CREDIT_LIMIT").AllowDBNull = True
            ds.Columns.Add("CURRENCY", GetType(Short))
            ds.Columns.Add("DEF_NOM_CODE", GetType(String))
            ds.Columns.Add("DEF_TAX_CODE", GetType(String))
            ds.Columns.Add("DEPT_NUMBER", GetType(Short))
            ds.Columns.Add("FAX", GetType(String))
            ds.Columns.Add("NAME", GetType(String))
            ds.Columns.Add("TELEPHONE", GetType(String))
            ds.Columns.Add("TELEPHONE_2", GetType(String))
            ds.Columns.Add("TERMS", GetType(String))
            ds.Columns.Add("TERMS_AGREED_FLAG", GetType(Short))
            ds.Columns.Add("VAT_REG_NUMBER", GetType(String))

            ' A new record object is created on every call, so each list read starts from its own
            ' cursor and does not depend on earlier calls.
            Dim sageRecord = CType(_sageWorkSpace.CreateObject("PurchaseRecord"), PurchaseRecord)

            Console.WriteLine("Retrieving Supplier List ...")

            sageRecord.MoveFirst()

            ' A Do...Loop While runs its body before testing MoveNext. Without this Count guard,
            ' an empty ledger would read fields with no current record.
            If sageRecord.Count > 0 Then
                Do
                    Dim r = ds.NewRow()

                    r("ACCOUNT_REF") = sageRecord.Fields.Item("ACCOUNT_REF").Value
                    r("ADDRESS_1") = sageRecord.Fields.Item("ADDRESS_1").Value
                    r("ADDRESS_2") = sageRecord.Fields.Item("ADDRESS_2").Value
                    r("ADDRESS_3") = sageRecord.Fields.Item("ADDRESS_3").Value
                    r("ADDRESS_4") = sageRecord.Fields.Item("ADDRESS_4").Value
                    r("ADDRESS_5") = sageRecord.Fields.Item("ADDRESS_5").Value
                    r("BANK_ACCOUNT_NAME") = sageRecord.Fields.Item("BANK_ACCOUNT_NAME").Value
                    r("BANK_ACCOUNT_NUMBER") = sageRecord.Fields.Item("BANK_ACCOUNT_NUMBER").Value
                    r("BANK_ADDRESS_1") = sageRecord.Fields.Item("BANK_ADDRESS_1").Value
                    r("BANK_NAME") = sageRecord.Fields.Item("BANK_NAME").Value
                    r("BANK_SORT_CODE") = sageRecord.Fields.Item("BANK_SORT_CODE").Value
                    r("CONTACT_NAME") = sageRecord.Fields.Item("CONTACT_NAME").Value
                    r("COUNTRY_CODE") = sageRecord.Fields.Item("COUNTRY_CODE").Value
                    ' Converting through Double? lets an empty credit limit pass as Nothing
                    ' instead of failing a numeric conversion. This is why the column was marked
                    ' to allow DBNull.
                    r("CREDIT_LIMIT") = CType(sageRecord.Fields.Item("CREDIT_LIMIT").Value, Nullable(Of Double))
                    ' The Short conversions throw on values that are non-numeric or outside -32768
                    ' to 32767. One such record sends the whole call to the Catch, and no partial
                    ' list is returned.
                    r("CURRENCY") = CType(sageRecord.Fields.Item("CURRENCY").Value, Short)
                    r("DEF_NOM_CODE") = sageRecord.Fields.Item("DEF_NOM_CODE").Value
                    r("DEF_TAX_CODE") = sageRecord.Fields.Item("DEF_TAX_CODE").Value
                    r("DEPT_NUMBER") = CType(sageRecord.Fields.Item("DEPT_NUMBER").Value, Short)
                    r("FAX") = sageRecord.Fields.Item("FAX").Value
                    r("NAME") = sageRecord.Fields.Item("NAME").Value
                    r("TELEPHONE") = sageRecord.Fields.Item("TELEPHONE").Value
                    r("TELEPHONE_2") = sageRecord.Fields.Item("TELEPHONE_2").Value
                    r("TERMS") = sageRecord.Fields.Item("TERMS").Value
                    r("TERMS_AGREED_FLAG") = CType(sageRecord.Fields.Item("TERMS_AGREED_FLAG").Value, Short)
                    r("VAT_REG_NUMBER") = sageRecord.Fields.Item("VAT_REG_NUMBER").Value

                    ds.Rows.Add(r)

                    ' One dot per record gives console progress. Stamping LastActivity per row
                    ' keeps it current through a long read rather than only at the start.
                    Console.Write(".")
                    UpdateLastActivity()
                Loop While sageRecord.MoveNext()

                Console.Write(vbNewLine)
            End If
            Console.WriteLine($"{ds.Rows.Count} Suppliers found")

            Return New SageAPIResult With
                {.Data = ds}
        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while populating Suppliers:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try
    End Function

    ''' <summary>
    ''' Same walk as GetSuppliers but over SalesRecord. The schema and field copy match GetSuppliers
    ''' except that there is no TERMS column, so code reading both tables must not expect TERMS
    ''' here.
    ''' </summary>
    Public Shared Function GetCustomers(key As String) As SageAPIResult
        If _key Is Nothing OrElse key <> _key Then Return New SageAPIResult With
                {.CriticalErrorMessage = INVALID_SECURITY_KEY}

        Try
            ' Column names match the Sage field names read in the loop below. Renaming one here
            ' without changing the matching r(...) line throws for every record.
            Dim ds = New DataTable With {.TableName = "Customers"}
            ds.Columns.Add("ACCOUNT_REF", GetType(String))
            ds.Columns.Add("ADDRESS_1", GetType(String))
            ds.Columns.Add("ADDRESS_2", GetType(String))
            ds.Columns.Add("ADDRESS_3", GetType(String))
            ds.Columns.Add("ADDRESS_4", GetType(String))
            ds.Columns.Add("ADDRESS_5", GetType(String))
            ds.Columns.Add("BANK_ACCOUNT_NAME", GetType(String))
            ds.Columns.Add("BANK_ACCOUNT_NUMBER", GetType(String))
            ds.Columns.Add("BANK_ADDRESS_1", GetType(String))
            ds.Columns.Add("BANK_NAME", GetType(String))
            ds.Columns.Add("BANK_SORT_CODE", GetType(String))
            ds.Columns.Add("CONTACT_NAME", GetType(String))
            ds.Columns.Add("COUNTRY_CODE", GetType(String))
            ds.Columns.Add("CREDIT_LIMIT", GetType(Double))
            ds.Columns("CREDIT_LIMIT").AllowDBNull = True
            ds.Columns.Add("CURRENCY", GetType(Short))
            ds.Columns.Add("DEF_NOM_CODE", GetType(String))
            ds.Columns.Add("DEF_TAX_CODE", GetType(String))
            ds.Columns.Add("DEPT_NUMBER", GetType(Short))
            ds.Columns.Add("FAX", GetType(String))
            ds.Columns.Add("NAME", GetType(String))
            ds.Columns.Add("TELEPHONE", GetType(String))
            ds.Columns.Add("TELEPHONE_2", GetType(String))
            ds.Columns.Add("TERMS_AGREED_FLAG", GetType(Short))
            ds.Columns.Add("VAT_REG_NUMBER", GetType(String))

            Dim sageRecord = CType(_sageWorkSpace.CreateObject("SalesRecord"), SalesRecord)

            Console.WriteLine("Retrieving Customer List ...")

            sageRecord.MoveFirst()

            ' Guards the Do...Loop While exactly as in GetSuppliers, so an empty sales ledger
            ' yields a table with zero rows.
            If sageRecord.Count > 0 Then
                Do
                    Dim r = ds.NewRow()

                    r("ACCOUNT_REF") = sageRecord.Fields.Item("ACCOUNT_REF").Value
                    r("ADDRESS_1") = sageRecord.Fields.Item("ADDRESS_1").Value
                    r("ADDRESS_2") = sageRecord.Fields.Item("ADDRESS_2").Value
                    r("ADDRESS_3") = sageRecord.Fields.Item("ADDRESS_3").Value
                    r("ADDRESS_4") = sageRecord.Fields.Item("ADDRESS_4").Value
                    r("ADDRESS_5") = sageRecord.Fields.Item("ADDRESS_5").Value
                    r("BANK_ACCOUNT_NAME") = sageRecord.Fields.Item("BANK_ACCOUNT_NAME").Value
                    r("BANK_ACCOUNT_NUMBER") = sageRecord.Fields.Item("BANK_ACCOUNT_NUMBER").Value
                    r("BANK_ADDRESS_1") = sageRecord.Fields.Item("BANK_ADDRESS_1").Value
                    r("BANK_NAME") = sageRecord.Fields.Item("BANK_NAME").Value
                    r("BANK_SORT_CODE") = sageRecord.Fields.Item("BANK_SORT_CODE").Value
                    r("CONTACT_NAME") = sageRecord.Fields.Item("CONTACT_NAME").Value
                    r("COUNTRY_CODE") = sageRecord.Fields.Item("COUNTRY_CODE").Value
                    r("CREDIT_LIMIT") = CType(sageRecord.Fields.Item("CREDIT_LIMIT").Value, Nullable(Of Double))
                    r("CURRENCY") = CType(sageRecord.Fields.Item("CURRENCY").Value, Short)
                    r("DEF_NOM_CODE") = sageRecord.Fields.Item("DEF_NOM_CODE").Value
                    r("DEF_TAX_CODE") = sageRecord.Fields.Item("DEF_TAX_CODE").Value
                    r("DEPT_NUMBER") = CType(sageRecord.Fields.Item("DEPT_NUMBER").Value, Short)
                    r("FAX") = sageRecord.Fields.Item("FAX").Value
                    r("NAME") = sageRecord.Fields.Item("NAME").Value
                    r("TELEPHONE") = sageRecord.Fields.Item("TELEPHONE").Value
                    r("TELEPHONE_2") = sageRecord.Fields.Item("TELEPHONE_2").Value
                    r("TERMS_AGREED_FLAG") = CType(sageRecord.Fields.Item("TERMS_AGREED_FLAG").Value, Short)
                    r("VAT_REG_NUMBER") = sageRecord.Fields.Item("VAT_REG_NUMBER").Value

                    ds.Rows.Add(r)

                    Console.Write(".")
                    UpdateLastActivity()
                Loop While sageRecord.MoveNext()

                Console.Write(vbNewLine)
            End If
            Console.WriteLine($"{ds.Rows.Count} Customers found")

            Return New SageAPIResult With
                {.Data = ds}
        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while populating Customers:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try
    End Function

    ''' <summary>
    ''' Flattens headers and their splits into one row per split. For each header record, the linked
    ''' split set is walked, and the header's TYPE, ACCOUNT_REF, INV_REF, DETAILS, record number and
    ''' FIRST_SPLIT are repeated on every row. For example, a header with three splits gives three
    ''' rows that differ only in INTERNAL_REF. A header whose split set is empty contributes no
    ''' rows.
    ''' </summary>
    Public Shared Function GetTransactions(key As String) As SageAPIResult
        If _key Is Nothing OrElse key <> _key Then Return New SageAPIResult With
                {.CriticalErrorMessage = INVALID_SECURITY_KEY}

        Try
            Dim ds = New DataTable With {.TableName = "Transactions"}
            ds.Columns.Add("TYPE", GetType(Integer))
            ds.Columns.Add("ACCOUNT_REF", GetType(String))
            ds.Columns.Add("INV_REF", GetType(String))
            ds.Columns.Add("INTERNAL_REF", GetType(String))
            ds.Columns.Add("DETAILS", GetType(String))
            ds.Columns.Add("RECORDNUMBER", GetType(Integer))
            ds.Columns.Add("FIRST_SPLIT", GetType(Integer))

            Dim salesRecord = CType(_sageWorkSpace.CreateObject("HeaderData"), HeaderData)

            Console.WriteLine("Retrieving Transaction List ...")

            salesRecord.MoveFirst()

            If salesRecord.Count > 0 Then
                Do
                    ' Link returns the splits belonging to the current header. It is read afresh
                    ' for each header, so the inner cursor restarts every time.
                    Dim split = CType(salesRecord.Link, SplitData)

                    split.MoveFirst()

                    If split.Count > 0 Then
                        Do
                            Dim r = ds.NewRow()

                            r("TYPE") = salesRecord.Fields.Item("TYPE").Value
                            r("ACCOUNT_REF") = salesRecord.Fields.Item("ACCOUNT_REF").Value
                            r("INV_REF") = salesRecord.Fields.Item("INV_REF").Value

                            ' The fallback fires only when the split value is Nothing. An empty
                            ' string is copied through unchanged.
                            If Not split.Fields.Item("INTERNAL_REF").Value Is Nothing Then
                                r("INTERNAL_REF") = split.Fields.Item("INTERNAL_REF").Value
                            Else
                                'for receipts this can be blank sometimes?!
                                r("INTERNAL_REF") = salesRecord.Fields.Item("ACCOUNT_REF").Value
                            End If

                            r("DETAILS") = salesRecord.Fields.Item("DETAILS").Value
                            ' RecordNumber is a property of the header object, not an entry in
                            ' Fields. Every split row of one header therefore carries that
                            ' header's number.
                            r("RECORDNUMBER") = salesRecord.RecordNumber
                            r("FIRST_SPLIT") = salesRecord.Fields.Item("FIRST_SPLIT").Value

                            ds.Rows.Add(r)

                            Console.Write(".")
                            UpdateLastActivity()
                        Loop While split.MoveNext()
                    End If
                Loop While salesRecord.MoveNext()

                Console.Write(vbNewLine)
            End If
            Console.WriteLine($"{ds.Rows.Count} Transactions found")

            Return New SageAPIResult With
                {.Data = ds}
        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while populating Transactions:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new customer or edits an existing one through a SalesRecord, writing every field
    ''' on each call. It returns Nothing on success and a SageAPIResult only on failure, so callers
    ''' must treat a Nothing result as success.
    ''' </summary>
    Public Shared Function PostCustomer(key As String,
                                        isInsert As Boolean,
                                        accountRef As String,
                                        name As String,
                                        address1 As String,
                                        address2 As String,
                                        address3 As String,
                                        address4 As String,
                                        address5 As String,
                                        contactName As String,
                                        telephone As String,
                                        telephone2 As String,
                                        fax As String,
                                        deptNumber As Short?,
                                        defTaxCode As String,
                                        defNomCode As String,
                                        vatRegNumber As String,
                                        currency As Short,
                                        countryCode As String,
                                        creditLimit As Double?,
                                        termsAgreedFlag As Integer?
                                        ) As SageAPIResult
        If _key Is Nothing OrElse key <> _key Then Return New SageAPIResult With
                {.CriticalErrorMessage = INVALID_SECURITY_KEY}

        Try
            Console.WriteLine("Posting Customer ...")

            UpdateLastActivity()
            Dim customerRecord = CType(_sageWorkSpace.CreateObject("SalesRecord"), SalesRecord)

            ' For an insert, AddNew opens a blank record before ACCOUNT_REF is set. For an edit,
            ' ACCOUNT_REF is first set as the search key, and Find then locates the matching
            ' record.
            If isInsert Then
                customerRecord.AddNew()
                customerRecord.Fields.Item("ACCOUNT_REF").Value = accountRef
            Else
                customerRecord.Fields.Item("ACCOUNT_REF").Value = accountRef
                ' Edit is entered only when Find returns True.
                If customerRecord.Find() Then customerRecord.Edit()
            End If

            ' Every field is assigned whether inserting or editing, and no argument is skipped for
            ' being Nothing. An edit therefore sends the full set of values passed in, not only
            ' the changed ones.
            customerRecord.Fields.Item("ADDRESS_1").Value = address1
            customerRecord.Fields.Item("ADDRESS_2").Value = address2
            customerRecord.Fields.Item("ADDRESS_3").Value = address3
            customerRecord.Fields.Item("ADDRESS_4").Value = address4
            customerRecord.Fields.Item("ADDRESS_5").Value = address5
            customerRecord.Fields.Item("CONTACT_NAME").Value = contactName
            customerRecord.Fields.Item("COUNTRY_CODE").Value = countryCode
            ' Nullable arguments are boxed for COM. One without a value arrives as Nothing, and
            ' one with a value arrives as the plain number.
            customerRecord.Fields.Item("CREDIT_LIMIT").Value = creditLimit
            customerRecord.Fields.Item("CURRENCY").Value = currency
            customerRecord.Fields.Item("DEF_NOM_CODE").Value = defNomCode
            customerRecord.Fields.Item("DEF_TAX_CODE").Value = defTaxCode
            customerRecord.Fields.Item("DEPT_NUMBER").Value = deptNumber
            customerRecord.Fields.Item("FAX").Value = fax
            customerRecord.Fields.Item("NAME").Value = name
            customerRecord.Fields.Item("TELEPHONE").Value = telephone
            customerRecord.Fields.Item("TELEPHONE_2").Value = telephone2
            customerRecord.Fields.Item("TERMS_AGREED_FLAG").Value = termsAgreedFlag
            customerRecord.Fields.Item("VAT_REG_NUMBER").Value = vatRegNumber

            ' Update reporting False is returned as an ordinary message through the three-argument
            ' constructor, in the same form PostTransaction uses with an id and a transaction. An
            ' exception instead fills CriticalErrorMessage.
            If Not customerRecord.Update() Then Return New SageAPIResult("Sage returned false performing the update", Nothing, Nothing)

            Return Nothing

        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = ex.Message}
        End Try

    End Function

    ''' <summary>
    ''' Works like PostCustomer over a PurchaseRecord. It adds a TERMS field and takes deptNumber
    ''' and currency as Integer rather than Short. Success likewise returns Nothing.
    ''' </summary>
    Public Shared Function PostSupplier(key As String,
                                        isInsert As Boolean,
                                        accountRef As String,
                                        name As String,
                                        address1 As String,
                                        address2 As String,
                                        address3 As String,
                                        address4 As String,
                                        address5 As String,
                                        contactName As String,
                                        telephone As String,
                                        telephone2 As String,
                                        terms As String,
                                        fax As String,
                                        deptNumber As Integer?,
                                        defTaxCode As String,
                                        defNomCode As String,
                                        vatRegNumber As String,
                                        currency As Integer,
                                        countryCode As String,
                                        creditLimit As Double?,
                                        termsAgreedFlag As Integer?
                                        ) As SageAPIResult
        If _key Is Nothing OrElse key <> _key Then Return New SageAPIResult With
                {.CriticalErrorMessage = INVALID_SECURITY_KEY}

        Try
            Console.WriteLine("Posting Supplier ...")

            UpdateLastActivity()
            Dim supplierRecord = CType(_sageWorkSpace.CreateObject("PurchaseRecord"), PurchaseRecord)

            If isInsert Then
                supplierRecord.AddNew()
                supplierRecord.Fields.Item("ACCOUNT_REF").Value = accountRef
            Else
                supplierRecord.Fields.Item("ACCOUNT_REF").Value = accountRef
                ' Edit runs only when Find matches the account reference set on the line above.
                If supplierRecord.Find() Then supplierRecord.Edit()
            End If

            supplierRecord.Fields.Item("ADDRESS_1").Value = address1
            supplierRecord.Fields.Item("ADDRESS_2").Value = address2
            supplierRecord.Fields.Item("ADDRESS_3").Value = address3
            supplierRecord.Fields.Item("ADDRESS_4").Value = address4
            supplierRecord.Fields.Item("ADDRESS_5").Value = address5
            supplierRecord.Fields.Item("CONTACT_NAME").Value = contactName
            supplierRecord.Fields.Item("COUNTRY_CODE").Value = countryCode
            supplierRecord.Fields.Item("CREDIT_LIMIT").Value = creditLimit
            supplierRecord.Fields.Item("CURRENCY").Value = currency
            supplierRecord.Fields.Item("DEF_NOM_CODE").Value = defNomCode
            supplierRecord.Fields.Item("DEF_TAX_CODE").Value = defTaxCode
            supplierRecord.Fields.Item("DEPT_NUMBER").Value = deptNumber
            supplierRecord.Fields.Item("FAX").Value = fax
            supplierRecord.Fields.Item("NAME").Value = name
            supplierRecord.Fields.Item("TELEPHONE").Value = telephone
            supplierRecord.Fields.Item("TELEPHONE_2").Value = telephone2
            supplierRecord.Fields.Item("TERMS").Value = terms
            supplierRecord.Fields.Item("TERMS_AGREED_FLAG").Value = termsAgreedFlag
            supplierRecord.Fields.Item("VAT_REG_NUMBER").Value = vatRegNumber

            ' False from Update becomes a message result. Success falls through to Return Nothing,
            ' which callers must read as success.
            If Not supplierRecord.Update() Then Return New SageAPIResult("Sage returned false performing the update", Nothing, Nothing)

            Return Nothing

        Catch ex As Exception
            Return New SageAPIResult With
                {.CriticalErrorMessage = ex.Message}
        End Try
    End Function


    ''' <summary>
    ''' headerColumns and itemArray are parallel lists: the value for the column named
    ''' headerColumns(i) is itemArray(i). The method fills a TransactionPost header from the columns
    ''' its category allows, then adds one split and copies link and header values the split
    ''' accepts. It posts only when NET_AMOUNT or FOREIGN_NET_AMOUNT parses to a positive number.
    ''' With logTransaction set, it reads the posted rows back into a Transaction.
    ''' </summary>
    Public Shared Function PostTransaction(key As String,
                                           headerColumns As List(Of String),
                                           itemArray As List(Of String),
                                           transactionCategory As SageConstants.TransactionCategory,
                                           Optional logTransaction As Boolean = False
                                           ) As SageAPIResult

        If _key Is Nothing OrElse key <> _key Then Return New SageAPIResult With
                {.CriticalErrorMessage = INVALID_SECURITY_KEY}

        ' These columns are never written to the header. They reach the single split only, through
        ' allHeaderColumns below.
        Dim linkColumns As List(Of String) = New List(Of String) From
        {
            "DATE",
            "NOMINAL_CODE",
            "DEPT_NUMBER",
            "INTERNAL_REF",
            "TAX_CODE"
        }

        Dim headerColumnsForCategory As List(Of String)

        ' Any category other than the three tested falls to the Else list. SupplierInvoice adds
        ' the currency and foreign-amount fields, ClientReceipt adds BANK_CODE and has no
        ' TAX_AMOUNT, and the Else list has POSTED_DATE but no ACCOUNT_REF.
        If transactionCategory = SageConstants.TransactionCategory.SalesInvoice Then
            ' All Invoices
            headerColumnsForCategory = New List(Of String) From
            {
                "TYPE",
                "ACCOUNT_REF",
                "DATE",
                "INV_REF",
                "DETAILS",
                "NET_AMOUNT",
                "TAX_AMOUNT"
            }
        ElseIf transactionCategory = SageConstants.TransactionCategory.ClientReceipt Then
            ' Client Receipts
            headerColumnsForCategory = New List(Of String) From
            {
                "TYPE",
                "ACCOUNT_REF",
                "DATE",
                "BANK_CODE",
                "INV_REF",
                "DETAILS",
                "NET_AMOUNT"
            }
        ElseIf transactionCategory = SageConstants.TransactionCategory.SupplierInvoice Then
            ' All Invoices
            headerColumnsForCategory = New List(Of String) From
            {
                "TYPE",
                "ACCOUNT_REF",
                "DATE",
                "INV_REF",
                "DETAILS",
                "NET_AMOUNT",
                "TAX_AMOUNT",
                "CURRENCY",
                "FOREIGN_NET_AMOUNT",
                "FOREIGN_TAX_AMOUNT",
                "FOREIGN_RATE"
            }
        Else
            ' Supplier Payments
            headerColumnsForCategory = New List(Of String) From
            {
                "TYPE",
                "DATE",
                "BANK_CODE",
                "POSTED_DATE",
                "INV_REF",
                "DETAILS",
                "NET_AMOUNT",
                "TAX_AMOUNT"
            }

        End If

        ' Link columns come first, then the category's header columns. DATE is in both lists, so
        ' it is written to the split twice with the same value.
        Dim allHeaderColumns As New List(Of String)
        allHeaderColumns.AddRange(linkColumns)
        allHeaderColumns.AddRange(headerColumnsForCategory)

        Dim transactionDocument As SageDataObject260.TransactionPost
        Dim splitRecord As SageDataObject260.SplitData
        Dim headerRecord As SageDataObject260.HeaderData

        Dim sageTransactionId As Integer
        Dim newTransaction As SageAPIResult.Transaction

        Dim hasSufficientDetailsForNetAmount As Boolean
        Dim hasSufficientDetailsForForeignAmount As Boolean

        Dim netAmount As Decimal?
        Dim foreignNetAmount As Decimal?

        ' The document is created before any Try block, so a failure here reaches the caller as an
        ' exception rather than as a SageAPIResult.
        transactionDocument = CType(_sageWorkSpace.CreateObject("TransactionPost"), TransactionPost)

        Console.WriteLine("Posting Transaction ...")

        UpdateLastActivity()

        Try
            ' Only names that are in the category list and also supplied with a non-Nothing value
            ' are written; extra supplied columns are ignored. For example, supplying ID, TYPE and
            ' NET_AMOUNT for a SalesInvoice writes TYPE and NET_AMOUNT and skips ID. With
            ' duplicate names, IndexOf takes the first occurrence.
            For Each header In headerColumnsForCategory
                If headerColumns.Contains(header) Then
                    Dim columnIndex As Integer = headerColumns.IndexOf(header)
                    If itemArray(columnIndex) IsNot Nothing Then
                        ' Values are assigned as strings, leaving conversion to the COM header
                        ' field. A value the field rejects throws into the Catch below.
                        transactionDocument.Header(header).Value = itemArray(columnIndex)
                    End If
                End If
            Next
        Catch ex As Exception
            ' The document is released before returning, since nothing else will use it after this
            ' error.
            If System.Runtime.InteropServices.Marshal.IsComObject(transactionDocument) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(transactionDocument)
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while populating header fields:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try


        ' Links
        splitRecord = transactionDocument.Items.Add()

        ' Links
        For Each link In allHeaderColumns
            ' The split is offered every link and header column supplied. IsSageField filters out
            ' names the split does not have, so header-only columns such as NET_AMOUNT do not
            ' throw here.
            If headerColumns.Contains(link) Then
                Dim columnIndex As Integer = headerColumns.IndexOf(link)
                If itemArray(columnIndex) IsNot Nothing Then
                    ' IsSageField writes Nothing into the field as its probe. The real value
                    ' assigned on the next line replaces it.
                    If IsSageField(splitRecord, link) Then
                        splitRecord.Fields.Item(link).Value = itemArray(columnIndex)
                    End If
                End If
            End If
        Next

        ' IsNullOrEmpty treats a Nothing and an empty value alike, so either leaves the amount
        ' unset. Whitespace passes this test and then fails in Convert.ToDecimal below.
        hasSufficientDetailsForNetAmount = (headerColumns.Contains("NET_AMOUNT") AndAlso
                                                    Not String.IsNullOrEmpty(itemArray(headerColumns.IndexOf("NET_AMOUNT"))))
        hasSufficientDetailsForForeignAmount = (headerColumns.Contains("FOREIGN_NET_AMOUNT") AndAlso
                                                        Not String.IsNullOrEmpty(itemArray(headerColumns.IndexOf("FOREIGN_NET_AMOUNT"))))

        ' A non-numeric amount throws here and reaches the caller as a SageAPIResult with an
        ' error message.
        Try
            ' Convert.ToDecimal parses with the current culture. For example, under an English
            ' (United States) culture "1,234.50" reads as 1234.50.
            If hasSufficientDetailsForNetAmount Then netAmount = Convert.ToDecimal(itemArray(headerColumns.IndexOf("NET_AMOUNT")))
            If hasSufficientDetailsForForeignAmount Then foreignNetAmount = Convert.ToDecimal(itemArray(headerColumns.IndexOf("FOREIGN_NET_AMOUNT")))
        Catch ex As Exception
            If System.Runtime.InteropServices.Marshal.IsComObject(transactionDocument) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(transactionDocument)
            If System.Runtime.InteropServices.Marshal.IsComObject(splitRecord) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(splitRecord)
            Return New SageAPIResult With
                {.CriticalErrorMessage = $"An error occurred while reading amounts:{vbNewLine}{vbNewLine}{ex.Message}"}
        End Try

        ' A comparison on an unset Decimal? gives Nothing, which If treats as False. For example,
        ' NET_AMOUNT "0" with no foreign amount skips posting, as does "-5". An empty NET_AMOUNT
        ' with FOREIGN_NET_AMOUNT "10" posts. A skipped transaction still reaches the final return
        ' with no message, id or transaction.
        If (netAmount > 0 OrElse     ' Standard
                foreignNetAmount > 0) Then       ' Foreign Currency

            Try
                ' The ID column is read before posting. If it is absent, IndexOf gives -1 and
                ' indexing throws; if it is non-numeric, CInt throws. Either way nothing is
                ' posted, and the Catch returns the message with id 0.
                sageTransactionId = CInt(itemArray(headerColumns.IndexOf("ID")))

                ' A Return inside this Try still runs the Finally, so the COM objects are released
                ' on every path out of this block.
                If Not transactionDocument.Update() Then Return New SageAPIResult("Sage returned false performing the update", sageTransactionId, Nothing)

                ' Without logTransaction, newTransaction stays Nothing and the caller gets no
                ' read-back details.
                If logTransaction Then
                    ' reading the row back is not necessary and causes an additional delay
                    ' leaving it for now in case of unforeseen consequences

                    Dim postingNumber As Integer = transactionDocument.PostingNumber

                    headerRecord = CType(_sageWorkSpace.CreateObject("HeaderData"), HeaderData)

                    ' The posting number from the document is used as the header record number to
                    ' read. A failed read returns the id of the posted transaction with a message.
                    If Not headerRecord.Read(postingNumber) Then Return New SageAPIResult("Failed to read the header row for writeback", sageTransactionId, Nothing)

                    ' FIRST_SPLIT on the header gives the record number of its first split, which
                    ' the SplitData read below uses.
                    Dim splitLink As Integer = headerRecord.Fields.Item("FIRST_SPLIT").Value

                    ' splitRecord is reassigned here, so the Finally below releases this read-back
                    ' split object.
                    splitRecord = CType(_sageWorkSpace.CreateObject("SplitData"), SplitData)

                    splitRecord.Read(splitLink)

                    ' Header fields supply the account, details, references and record number. The
                    ' split supplies INTERNAL_REF and TYPE, and CShort throws if TYPE will not fit
                    ' a Short.
                    newTransaction = New SageAPIResult.Transaction With
                        {
                        .AccountRef = headerRecord.Fields.Item("ACCOUNT_REF").Value,
                        .Details = headerRecord.Fields.Item("DETAILS").Value,
                        .FirstSplit = headerRecord.Fields.Item("FIRST_SPLIT").Value,
                        .InternalRef = splitRecord.Fields.Item("INTERNAL_REF").Value,
                        .InvRef = headerRecord.Fields.Item("INV_REF").Value,
                        .RecordNumber = headerRecord.RecordNumber,
                        .Type = CShort(splitRecord.Fields.Item("TYPE").Value)
                        }
                End If

            Catch ex As Exception
                ' The message carries sageTransactionId, so a caller can tell which supplied ID
                ' failed, or see 0 if the ID itself could not be read.
                Return New SageAPIResult(ex.Message, sageTransactionId, Nothing)

            Finally
                If System.Runtime.InteropServices.Marshal.IsComObject(transactionDocument) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(transactionDocument)
                If System.Runtime.InteropServices.Marshal.IsComObject(splitRecord) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(splitRecord)

            End Try

        Else
            ' When nothing is posted, the document and the added split are released here instead
            ' of in the Finally.
            If System.Runtime.InteropServices.Marshal.IsComObject(transactionDocument) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(transactionDocument)
            If System.Runtime.InteropServices.Marshal.IsComObject(splitRecord) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(splitRecord)
        End If

        ' Returned both after a successful post and when posting was skipped for a non-positive
        ' amount. The transaction part is filled only when logTransaction read the rows back.
        Return New SageAPIResult(Nothing, Nothing, newTransaction)

    End Function

    ''' <summary>
    ''' Probes for a field by assigning Nothing to it and reports False on any exception. The probe
    ''' leaves the field set to Nothing, so callers must write the real value afterwards.
    ''' </summary>
    Private Shared Function IsSageField(sageObject As Object, colName As String) As Boolean
        Try
            sageObject.Fields.Item(colName).Value = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole of SETUP.DTA and uses only its first byte. Assigning a Byte to a String
    ''' gives its decimal digits, so a first byte of 9 yields "SDOEngine.9". A missing or empty file
    ''' throws, and OpenConnection's Catch reports it.
    ''' </summary>
    Private Shared Function GetSDOEngine() As String
        Dim SDOProgID As String
        Dim versionByte As String
        Dim setupFile As String
        setupFile = _applicationInstallPath & "\" & _companyName & "\SETUP.DTA"
        SDOProgID = "SDOEngine."
        versionByte = File.ReadAllBytes(setupFile)(0)
        SDOProgID = SDOProgID & versionByte
        Return SDOProgID
    End Function

    ''' <summary>
    ''' Date.Now is local time, so LastActivity follows the machine clock and time zone.
    ''' </summary>
    Private Shared Sub UpdateLastActivity()
        LastActivity = Date.Now
    End Sub

End Class
