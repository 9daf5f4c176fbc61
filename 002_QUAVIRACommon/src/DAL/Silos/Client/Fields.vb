Namespace DAL.Silos.Client
    ''' <summary>
    ''' Column names used to read client result sets. Each value equals its field name and must
    ''' match the column name the procedures return. ISWWAGENCY is the column set by the IsWWAgency
    ''' argument of Client_Add.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' These are module-level variables, not Const. Assigning one changes the column name every
        ''' reader uses for the rest of the process. None of them can be used where a constant
        ''' expression is required, such as an attribute argument or a Const declaration.
        ''' </summary>
        Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
        Public CLIENTBALANCE As String = "CLIENTBALANCE"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTPRICEGROUPID As String = "CLIENTPRICEGROUPID"
        Public CLIENTSHORTNAME As String = "CLIENTSHORTNAME"
        Public CLIENTTYPEID As String = "CLIENTTYPEID"
        Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
        Public CONTACTCOUNT As String = "CONTACTCOUNT"
        Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"
        Public CREDITDAYS As String = "CREDITDAYS"
        Public CREDITDAYSGRACE As String = "CREDITDAYSGRACE"
        Public CREDITFROMTYPEID As String = "CREDITFROMTYPEID"
        ''' <summary>
        ''' Each field name is the same as its value, so code that refers to a field by name also
        ''' names the column it reads.
        ''' </summary>
        Public CREDITLIMIT As String = "CREDITLIMIT"
        Public CREDITLIMITGRACE As String = "CREDITLIMITGRACE"
        Public DEFAULTMARGIN As String = "DEFAULTMARGIN"
        Public DELIVERYDAYOFWEEKID As String = "DELIVERYDAYOFWEEKID"
        Public DIRECTDEBITSCHEDULETYPEID As String = "DIRECTDEBITSCHEDULETYPEID"
        Public DISCPERCENT As String = "DISCPERCENT"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISALLOWEDSALES As String = "ISALLOWEDSALES"
        Public ISSENTSTATEMENTS As String = "ISSENTSTATEMENTS"
        Public KEYCONTACTEMAIL As String = "KEYCONTACTEMAIL"
        Public KEYCONTACTNAME As String = "KEYCONTACTNAME"
        Public KEYCONTACTPHONE As String = "KEYCONTACTPHONE"
        Public MAINPHONE As String = "MAINPHONE"
        Public NOTES As String = "NOTES"
        Public SAGEREF As String = "SAGEREF"
        Public VATNO As String = "VATNO"
        ''' <summary>
        ''' The alphabetical order stops here. Placement within the module does not matter, because
        ''' callers look columns up by these name values and not by position.
        ''' </summary>
        Public ISWWAGENCY As String = "ISWWAGENCY"
        Public ISWOOCOMMERCE As String = "ISWOOCOMMERCE"
        Public DEFAULTDELIVERYMETHODID As String = "DEFAULTDELIVERYMETHODID"
        Public ISWOOCOMMERCEGUEST As String = "ISWOOCOMMERCEGUEST"
        Public PICKLISTANDDISPATCHNOTES As String = "PICKLISTANDDISPATCHNOTES"
        Public ADDRESSCOUNT As String = "ADDRESSCOUNT"
        ''' <summary>
        ''' A new column needs an entry whose value exactly matches the column the procedures
        ''' return. Changing a value here without changing the procedures means that name no longer
        ''' matches the result sets.
        ''' </summary>
        Public ISANONYMOUS As String = "ISANONYMOUS"
    End Module
End Namespace
