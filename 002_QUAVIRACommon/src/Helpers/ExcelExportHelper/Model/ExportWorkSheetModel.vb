Namespace Helpers.ExcelExportHelper.Model
    ''' <summary>
    ''' One worksheet to export: the rows, and the columns in the order they are added. The first
    ''' row holds the captions, so the sheet reads back through ExcelImportHelper.
    ''' </summary>
    Public Class ExportWorkSheetModel
        Public ReadOnly Property FileName As String
        Public ReadOnly Property SheetName As String
        Public ReadOnly Property Data As DataTable
        ''' <summary>
        ''' The sheet is protected, so only the columns added with isLocked False can be edited.
        ''' </summary>
        Public ReadOnly Property IsProtected As Boolean
        ''' <summary>
        ''' The caption row stays in view while scrolling.
        ''' </summary>
        Public ReadOnly Property IsFreezeHeaderRow As Boolean
        Public ReadOnly Property ColumnList As New List(Of ExportColumnModel)

        Public Sub New(fileName As String, sheetName As String, data As DataTable, isProtected As Boolean, isFreezeHeaderRow As Boolean)
            _FileName = fileName
            _SheetName = sheetName
            _Data = data
            _IsProtected = isProtected
            _IsFreezeHeaderRow = isFreezeHeaderRow
        End Sub

        ''' <summary>
        ''' numberFormat is an Excel format such as ExcelExportFormats.EXCEL_MONEY_2DP; Nothing keeps
        ''' the general format.
        ''' </summary>
        Public Sub AddColumn(caption As String, fieldName As String, Optional numberFormat As String = Nothing, Optional isLocked As Boolean = True, Optional isHidden As Boolean = False)
            ColumnList.Add(New ExportColumnModel With {.Caption = caption, .FieldName = fieldName, .NumberFormat = numberFormat, .IsLocked = isLocked, .IsHidden = isHidden})
        End Sub
    End Class

    Public Class ExportColumnModel
        Public Property Caption As String
        Public Property FieldName As String
        Public Property NumberFormat As String
        Public Property IsLocked As Boolean
        Public Property IsHidden As Boolean
    End Class

    ''' <summary>
    ''' Outcome of an export. ErrorMessage is Nothing on success.
    ''' </summary>
    Public Structure ExcelExportResult
        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property [ErrorMessage] As String

        Public Sub New(isSuccess As Boolean, Optional [errorMessage] As String = Nothing)
            Me.IsSuccess = isSuccess
            Me.ErrorMessage = [errorMessage]
        End Sub
    End Structure
End Namespace
