Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Manage.List


    ''' <summary>
    ''' Preset values given when the screen is opened. Both flags start False and are only ever
    ''' raised: assigning Nothing later leaves them True.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "Properties"


        Public Property HasSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


        Private _LocationID As Integer? = Nothing
        Public Property LocationID() As Integer?
            Get
                Return _LocationID
            End Get
            Set(ByVal Value As Integer?)
                _LocationID = Value
                If Value Is Nothing = False Then
                    'Make sure the flag is set when a value is assigned
                    HasSpawnCallValue = True

                    'Assigning a value to these properties will enable their appropriate filter combobox
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property


        Private _ProductID As Integer? = Nothing
        Public Property ProductID() As Integer?
            Get
                Return _ProductID
            End Get
            Set(ByVal Value As Integer?)
                _ProductID = Value
                If Value Is Nothing = False Then
                    'Make sure the flag is set when a value is assigned
                    HasSpawnCallValue = True

                    'Assigning a value to these properties will enable their appropriate filter combobox
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property


        Private _StockTypeID As Integer? = Nothing
        Public Property StockTypeID() As Integer?
            Get
                Return _StockTypeID
            End Get
            Set(ByVal Value As Integer?)
                _StockTypeID = Value
                ' Unlike LocationID and ProductID, a stock type sets only HasSpawnCallValue and
                ' leaves HasVisibleFilterSpawnCallValue unchanged.
                If Value Is Nothing = False Then HasSpawnCallValue = True
            End Set
        End Property


#End Region

    End Class

End Namespace
