' Carries the optional client, start date and voucher number passed to the client receipt list
' when it is opened. Setting any of them to a value raises both flags. Setting Nothing stores
' Nothing but leaves the flags as they were, so assigning ClientID = 5 and then ClientID = Nothing
' keeps HasSpawnCallValue True.
Option Strict On
Option Explicit On

Imports CloudStreet.WinForms.Interfaces

Namespace ClientReceipt.List
  Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Nothing in this class sets either flag back to False once a setter has raised it.
    ''' </summary>
    Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Integer? = Nothing
    Private _DateFrom As Date? = Nothing
    Private _VoucherNo As Integer? = Nothing

    Public Property ClientID As Integer?
      Get
        Return _ClientID
      End Get
      Set(value As Integer?)
        _ClientID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property DateFrom As Date?
      Get
        Return _DateFrom
      End Get
      Set(value As Date?)
        _DateFrom = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Public Property VoucherNo As Integer?
      Get
        Return _VoucherNo
      End Get
      Set(value As Integer?)
        _VoucherNo = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property
  End Class
End Namespace
