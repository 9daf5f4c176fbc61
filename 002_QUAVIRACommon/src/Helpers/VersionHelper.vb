' Compares the running assembly's version with the version row read from the database and sorts
' the result into a VersionStatus. Assembly parts are read once by reflection and kept in shared
' fields. Database parts are stored only when GetVersionStatus gets a single row, so
' GetDatabaseVersionAsString shows zeros until such a call has run.
Imports QUAVIRA.Common.DAL.Framework

Namespace Helpers
Public Class VersionHelper

#Region " VARIABLES "

  Private Shared _assemblyMajorVersion As Integer
  Private Shared _assemblyMinorVersion As Integer
  ''' <summary>
  ''' Holds the assembly's Revision component, not its Build component; see GetAssemblyVersion.
  ''' </summary>
  Private Shared _assemblyBuildVersion As Integer

  Private Shared _databaseMajorVersion As Integer
  Private Shared _databaseMinorVersion As Integer
  Private Shared _databaseBuildVersion As Integer
  Private Shared _assemblyVersion As Version

#End Region 'VARIABLES

#Region " PUBLIC METHODS "

  Public Enum VersionStatus
    Valid = 1
    PreviousRelease = 2
    PreRelease = 3
    Failed = 4
  End Enum
  
  Public Shared Function GetVersionStatus() As VersionStatus
    GetAssemblyVersion()

    Dim currentVersion As CacheItem = RENNONOR.DataLayer.CurrentVersion.Get()

    ' A failed read or a result that is not exactly one row gives Failed and leaves the database
    ' fields as they were.
    If Not currentVersion.Success OrElse Not currentVersion.IsSingleRow Then
      Return VersionStatus.Failed
    Else
      _databaseMajorVersion = currentVersion.Data.Rows(0).Field(Of Integer)(DAL.Silos.CurrentVersion.Fields.MAJORVERSION)
      _databaseMinorVersion = currentVersion.Data.Rows(0).Field(Of Integer)(DAL.Silos.CurrentVersion.Fields.MINORVERSION)
      _databaseBuildVersion = currentVersion.Data.Rows(0).Field(Of Integer)(DAL.Silos.CurrentVersion.Fields.BUILDVERSION)

      If _assemblyMajorVersion = _databaseMajorVersion AndAlso
         _assemblyMinorVersion = _databaseMinorVersion AndAlso
         _assemblyBuildVersion >= _databaseBuildVersion Then
        Return VersionStatus.Valid
      ElseIf (_assemblyMajorVersion * 10000) + _assemblyMinorVersion > (_databaseMajorVersion * 10000) + _databaseMinorVersion Then
        Return VersionStatus.PreRelease
      Else
        Return VersionStatus.PreviousRelease
      End If
    End If
  End Function

  Public Shared Function GetAssemblyVersionAsString() As String
    GetAssemblyVersion()

    Return _assemblyVersion.ToString()
  End Function

  Public Shared Function GetDatabaseVersionAsString() As String
    ' The third part is always 0 and the database build goes in the fourth slot, matching the
    ' Revision used for the assembly.
    Return $"{_databaseMajorVersion}.{_databaseMinorVersion}.0.{_databaseBuildVersion}"
  End Function

#End Region ' PUBLIC METHODS

#Region " PRIVATE METHODS "

  Private Shared Sub GetAssemblyVersion()
    ' The null check means reflection runs only on the first call.
    If _assemblyVersion Is Nothing Then
      _assemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

      _assemblyMajorVersion = _assemblyVersion.Major
      _assemblyMinorVersion = _assemblyVersion.Minor
      _assemblyBuildVersion = _assemblyVersion.Revision
    End If
  End Sub

#End Region ' PRIVATE METHODS

End Class
End Namespace
