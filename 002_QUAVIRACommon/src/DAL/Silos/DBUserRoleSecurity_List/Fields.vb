Namespace DAL.Silos.DBUserRoleSecurity_List

	''' <summary>
	''' Field-name strings for this silo; each value equals its member name.
	''' </summary>
	Public Module Fields
		Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
		Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
		Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
		Public USERROLENAME As String = "USERROLENAME"

	End Module

End Namespace
