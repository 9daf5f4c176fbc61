Namespace Helpers

  ''' <summary>
  ''' A file to attach. Content Nothing means FileName is a path, read when the email is built.
  ''' </summary>
  Public Class EmailAttachment
    Public Property FileName As String
    Public Property Content As Byte()
  End Class

End Namespace
