''' <summary>The project cannot open because it is dependent upon an assembly that has not been loaded.</summary>
Public Class SavedProjectDependencyNotFoundException : Inherits FriendlyException
    ''' <summary>
    ''' The lines are joined with line breaks, so the empty middle entry leaves a blank line
    ''' before the signature.
    ''' </summary>
    Public Sub New(ByVal missingAssemblyName As String)
        MyBase.New("This project depends on a file you don't have.", New String() {"The project you are trying to open was saved using an add-on or other library that you do not have.", "", "Signature of the missing dependency: '" & missingAssemblyName & "'"})
    End Sub
End Class
