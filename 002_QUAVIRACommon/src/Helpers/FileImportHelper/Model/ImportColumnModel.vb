' One expected column: caption, field name, value type, required flag and optional maximum text
' length; messages use CompositeCaption, which falls back to the field name.
Namespace Helpers.FileImportHelper.Model
    Public Class ImportColumnModel
        Public ReadOnly Property CompositeCaption As String
            Get
                Return If(Caption, FieldName)
            End Get
        End Property

        Public Property Caption As String = Nothing
        Public Property FieldName As String = Nothing
        Public Property Type As Type = Nothing
        Public Property IsRequired As Boolean = False
        Public Property Length As Integer? = Nothing
    End Class
End Namespace
