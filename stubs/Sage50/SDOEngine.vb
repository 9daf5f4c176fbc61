' Stand-in for the Sage Data Objects engine of Sage 50 (COM, ProgId "SDOEngine.<version>"), which no
' registry serves. Sage50APIHelper builds the ProgId from the first byte of the company's SETUP.DTA;
' this stand-in answers to version 26 (SageDataObject260), so its SETUP.DTA starts with the byte 26.
' On Mono, Visual Basic's CreateObject finds the class by its ProgId attribute among the assemblies
' beside the caller. The company data are files in the folder that WorkSpace.Connect opens.
Imports System.Runtime.InteropServices

<ProgId("SDOEngine.26")>
Public Class SDOEngine

    Public ReadOnly Property Workspaces As New Workspaces

End Class

Public Class Workspaces

    Private ReadOnly _items As New Dictionary(Of String, WorkSpace)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Adds a workspace under the name, or hands back the one already added under it.</summary>
    Public Function Add(name As String) As WorkSpace
        If Not _items.ContainsKey(name) Then _items(name) = New WorkSpace
        Return _items(name)
    End Function

End Class

Public Class WorkSpace

    Private _company As CompanyData

    ''' <summary>
    ''' Opens the company folder. False when the folder has no SETUP.DTA or the user name and
    ''' password do not match a row of its users.
    ''' </summary>
    Public Function Connect(dataPath As String, userName As String, password As String, uniqueName As String) As Boolean
        _company = Nothing
        If String.IsNullOrEmpty(dataPath) OrElse Not File.Exists(Path.Combine(dataPath, "SETUP.DTA")) Then Return False
        Dim company As New CompanyData(dataPath)
        If Not company.IsUser(userName, password) Then Return False
        _company = company
        Return True
    End Function

    Public Sub Disconnect()
        _company = Nothing
    End Sub

    ''' <summary>A new record object by its name, reading the company's current files.</summary>
    Public Function CreateObject(name As String) As Object
        If _company Is Nothing Then Throw New InvalidOperationException("The workspace is not connected")
        Select Case name
            Case "SalesRecord" : Return New SalesRecord(_company)
            Case "PurchaseRecord" : Return New PurchaseRecord(_company)
            Case "HeaderData" : Return New HeaderData(_company)
            Case "SplitData" : Return New SplitData(_company, _company.Load("SPLIT"))
            Case "TransactionPost" : Return New TransactionPost(_company)
        End Select
        Throw New ArgumentException($"Unknown object {name}")
    End Function

End Class
