Namespace DAL.Silos.ProductPrice

  ''' <summary>
  ''' Represents the result information from a <see cref="Framework.proc">ProductPrice</see> call.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem


#Region " A U T O - G E N E R A T E D - C O D E  ( Do not place any custom code within this region. )"

    ''' <summary>
    ''' Nullable, so an item made with the parameterless constructor holds Nothing here, and that
    ''' value is what the parameter below receives.
    ''' </summary>
    Public Property ProductPriceID As Integer?


    ''' <summary>
    ''' Generates the SQL parameters, consistent with the properties on this object, that are used for a Data Access Layer 
    ''' stored procedure call accepting a single [ProductPrice] row.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As Generic.List(Of SqlClient.SqlParameter)
      Get
        ' A new list is built on every read, so adding to the returned list does not change what
        ' later reads return.
        Dim parameters As New Generic.List(Of SqlClient.SqlParameter)

        ' The name and Int type must match the ProductPrice procedure's parameter.
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductPriceID", SqlDbType.Int, ParameterDirection.Input, Me.ProductPriceID))

        Return parameters
      End Get
    End Property


    ''' <summary>
    ''' Generates the SQL parameters, consistent with the proerties on this object, that are used for a Data Access Layer 
    ''' stored procedure call accepting a comma-delimited list of [ProductPrice] rows.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As Generic.List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New Generic.List(Of SqlClient.SqlParameter)

        ' Holds exactly the SQLParameters set; no separate list parameter is added here.
        parameters.AddRange(Me.SQLParameters)

        Return parameters
      End Get
    End Property


    ''' <summary>
    ''' Creates a new instance of the <see cref="CacheItem"/> object.
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Creates a new instance of the <see cref="CacheItem"/> object initialised with the specified values.
    ''' </summary>
    Public Sub New(ByVal ProductPriceID As Integer?)
      Me.ProductPriceID = ProductPriceID
    End Sub

#End Region

  End Class

End Namespace
