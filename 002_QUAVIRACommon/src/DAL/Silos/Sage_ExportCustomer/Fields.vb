Namespace DAL.Silos.Sage_ExportCustomer

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public ACCOUNT_REF As String = "ACCOUNT_REF"
		Public ADDRESS_1 As String = "ADDRESS_1"
		Public ADDRESS_2 As String = "ADDRESS_2"
		Public ADDRESS_3 As String = "ADDRESS_3"
		Public ADDRESS_4 As String = "ADDRESS_4"
		Public ADDRESS_5 As String = "ADDRESS_5"
		Public CONTACT_NAME As String = "CONTACT_NAME"
		Public COUNTRY_CODE As String = "COUNTRY_CODE"
		Public CREDIT_LIMIT As String = "CREDIT_LIMIT"
		Public CURRENCY As String = "CURRENCY"
		Public DEF_NOM_CODE As String = "DEF_NOM_CODE"
		Public DEF_TAX_CODE As String = "DEF_TAX_CODE"
		Public DEPT_NUMBER As String = "DEPT_NUMBER"
		Public FAX As String = "FAX"
		Public ID As String = "ID"
		Public NAME As String = "NAME"
		Public SAGEACTION As String = "SAGEACTION"
		Public TELEPHONE As String = "TELEPHONE"
		Public TELEPHONE_2 As String = "TELEPHONE_2"
		Public TERMS_AGREED_FLAG As String = "TERMS_AGREED_FLAG"
		Public VAT_REG_NUMBER As String = "VAT_REG_NUMBER"

	End Module

End Namespace
