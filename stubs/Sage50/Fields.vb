' Stand-in for the Fields collection of Sage Data Objects records: each field reads and writes the
' record's current buffer. An unknown field name throws, a value is converted to the field's type,
' and an empty value (Nothing or "") is the type's default, as a Sage field is never null.
Public Class Fields

    Private ReadOnly _owner As RecordSet

    Friend Sub New(owner As RecordSet)
        _owner = owner
    End Sub

    Default Public ReadOnly Property Item(name As String) As Field
        Get
            If Not _owner.Buffer.Table.Columns.Contains(name) Then Throw New ArgumentException($"Field {name} not found")
            Return New Field(_owner, name)
        End Get
    End Property

End Class

Public Class Field

    Private ReadOnly _owner As RecordSet
    Private ReadOnly _name As String

    Friend Sub New(owner As RecordSet, name As String)
        _owner = owner
        _name = name
    End Sub

    Public Property Value As Object
        Get
            Dim v = _owner.Buffer(_name)
            Return If(IsDBNull(v), DefaultOf(_owner.Buffer.Table.Columns(_name).DataType), v)
        End Get
        Set(value As Object)
            Dim type = _owner.Buffer.Table.Columns(_name).DataType
            If value Is Nothing OrElse TypeOf value Is String AndAlso CStr(value) = "" Then
                _owner.Buffer(_name) = DefaultOf(type)
            ElseIf type Is GetType(Date) Then
                _owner.Buffer(_name) = CDate(value)
            Else
                _owner.Buffer(_name) = Convert.ChangeType(value, type)
            End If
        End Set
    End Property

    Friend ReadOnly Property IsEmpty As Boolean
        Get
            Return Value.Equals(DefaultOf(_owner.Buffer.Table.Columns(_name).DataType))
        End Get
    End Property

    Private Shared Function DefaultOf(type As Type) As Object
        Return If(type Is GetType(String), "", Activator.CreateInstance(type))
    End Function

End Class
