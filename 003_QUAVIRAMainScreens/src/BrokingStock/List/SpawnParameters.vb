' Carries optional client and product IDs supplied when the broking stock list is spawned, and
' reports through its interface flags whether either was given a value.
Namespace BrokingStock.List

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property ClientID() As Integer?
            Get
                Return Me._ClientID
            End Get
            Set(ByVal value As Integer?)
                Me._ClientID = value
                ' A value raises both flags, but setting Nothing later does not lower them, so
                ' once True they stay True for this instance.
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Private _ClientID As Integer? = Nothing

        Public Property ProductID() As Integer?
            Get
                Return Me._ProductID
            End Get
            Set(ByVal value As Integer?)
                Me._ProductID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Private _ProductID As Integer? = Nothing


        ''' <summary>
        ''' Both flags start False and only the ID setters raise them, so False means neither ID was
        ''' ever set to a value.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
