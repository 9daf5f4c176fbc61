' Declares an empty public class that has no members or behaviour.
Namespace DAL.Silos.DirectDebitScheduleType

    Public Class CacheExpiry


    End Class

End Namespace
