' Names the DBUser result columns as strings whose values equal their member names. Callers index
' DataRow columns through these members instead of literals, as CacheItem.ApplyLinq does with
' ISACCOUNTMANAGER.
Namespace DAL.Silos.DBUser

	Public Module Fields
		Public CURRENTLOCATIONID As String = "CURRENTLOCATIONID"
		Public DBUSERID As String = "DBUSERID"
		Public DISPLAYNAME As String = "DISPLAYNAME"
		Public EMAILADDRESS As String = "EMAILADDRESS"
		''' <summary>
		''' ApplyLinq reads this column with Field(Of Boolean), so the result set must supply a
		''' non-null bit value here for account-manager filtering to work.
		''' </summary>
		Public ISACCOUNTMANAGER As String = "ISACCOUNTMANAGER"
		Public ISACTIVE As String = "ISACTIVE"
		Public OFFICEPHONE As String = "OFFICEPHONE"
		Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
		Public USERINITIALS As String = "USERINITIALS"
		Public USERNAME As String = "USERNAME"
		Public USERROLEID As String = "USERROLEID"
		Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
		Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
		Public CURRENTLOCATIONNAME As String = "CURRENTLOCATIONNAME"
		Public ISWEBUSER As String = "ISWEBUSER"
		Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
		Public HASCHANGELOG As String = "HASCHANGELOG"
		Public TWOFACTORSECRETKEY As String = "TWOFACTORSECRETKEY"
		Public HASTWOFACTOR As String = "HASTWOFACTOR"
		Public ISSINGLESIGNON As String = "ISSINGLESIGNON"
		Public TWOFACTORACCESSCODE As String = "TWOFACTORACCESSCODE"
	End Module

End Namespace
