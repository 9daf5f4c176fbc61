' Settings for one import: the file, an optional sheet, whether columns are generated from the
' header, the header row (1 by default, Nothing to skip the caption check), the first data row (2
' by default) and the column list.
Namespace Helpers.FileImportHelper.Model
    Public Class ImportFileModel
        Public ReadOnly Property FileName As String = Nothing
        Public ReadOnly Property SheetName As String = Nothing
        Public ReadOnly Property ColumnList As List(Of ImportColumnModel)
        Public ReadOnly Property IsGenerateModel As Boolean
        Public ReadOnly Property HeaderRowNo As Integer?
        Public ReadOnly Property StartRowNo As Integer

        Public Sub New(fileName As String, Optional sheetName As String = Nothing, Optional isGenerateModel As Boolean = False, Optional headerRowNo As Integer? = 1, Optional startRowNo As Integer = 2)
            _FileName = fileName
            _SheetName = sheetName
            _ColumnList = New List(Of ImportColumnModel)
            _IsGenerateModel = isGenerateModel
            _HeaderRowNo = headerRowNo
            _StartRowNo = startRowNo
        End Sub

        Public Sub AddColumn(fieldName As String, Optional caption As String = Nothing, Optional type As Type = Nothing, Optional length As Integer? = Nothing, Optional isRequired As Boolean = False)
            ' A column added without a type becomes a String column; without a length it has no
            ' length limit.
            ColumnList.Add(New ImportColumnModel() With {.Caption = caption, .FieldName = fieldName, .Type = If(type, GetType(String)), .Length = length, .IsRequired = isRequired})
        End Sub

    End Class
End Namespace
