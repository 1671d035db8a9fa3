''' <summary>The workspace name is already in use by another workspace.</summary>
Public Class DuplicateWorkspaceNameException : Inherits FriendlyException
    ''' <summary>
    ''' The name is quoted as passed, and the info is a single line.
    ''' </summary>
    Public Sub New(ByVal duplicate As String)
        MyBase.New("Duplicate workspace name.", "The workspace name '" & duplicate & "' is being used already.")
    End Sub
End Class
