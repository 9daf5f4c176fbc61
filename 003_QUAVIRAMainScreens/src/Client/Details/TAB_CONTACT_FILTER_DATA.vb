' Accepts any Fields value as valid, including Nothing, because IsValid always returns True.
Imports System
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Business

Namespace Client.Details
    Module TAB_CONTACT_FILTER_DATA
        Public Function IsValid(fields As Fields) As Boolean
            Return True
        End Function
    End Module

End Namespace
