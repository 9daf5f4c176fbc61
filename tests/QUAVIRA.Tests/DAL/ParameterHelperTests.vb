Imports QUAVIRA.Common.DAL.Helpers

''' <summary>
''' Every silo builds its procedure parameters through ParameterHelper.CreateParameter.
''' </summary>
Public Class ParameterHelperTests

    <Fact>
    Public Sub NothingIsSentAsNullExceptABitWhichIsSentAsFalse()
        ' The name gains an "@" prefix. Nothing for an Int parameter becomes DBNull.Value, so SQL
        ' receives NULL.
        Dim id = ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, Nothing)
        Assert.Equal("@ClientID", id.ParameterName)
        Assert.Same(DBNull.Value, id.Value)

        ' A Bit given Nothing becomes False, so sending NULL for a bit needs an explicit
        ' DBNull.Value, which is kept as is.
        Assert.Equal(False, ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Nothing).Value)
        Assert.Same(DBNull.Value, ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, DBNull.Value).Value)
    End Sub

End Class
