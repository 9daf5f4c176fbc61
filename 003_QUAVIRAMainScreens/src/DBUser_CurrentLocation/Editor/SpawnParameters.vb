' Carries the values passed in when the editor is opened. Setting DBUserID to a non-null value
' also turns on HasSpawnCallValue, so callers only need to set the key. Nothing in the class turns
' that flag off again.
Namespace DBUser_CurrentLocation.Editor
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue 'Use this as a flag for editors only
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                Me._HasSpawnCallValue = value
            End Set
        End Property
        Private _HasSpawnCallValue As Boolean = False

        ''' <summary>
        ''' No code in this class sets this flag, so it stays False unless a caller changes it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue 'Use this as a flag for Lookup screens only.
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                Me._HasVisibleFilterSpawnCallValue = value
            End Set
        End Property
        Private _HasVisibleFilterSpawnCallValue As Boolean = False


        Private _DBUserID As Integer?
        Public Property DBUserID As Integer?
            Get
                Return _DBUserID
            End Get
            Set(value As Integer?)
                Me._DBUserID = value
                ' Only a non-null value sets the flag, and Nothing never clears it. For example,
                ' setting 5 and then Nothing leaves DBUserID at Nothing while HasSpawnCallValue
                ' stays True.
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
