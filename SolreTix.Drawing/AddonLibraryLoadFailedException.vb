''' <summary>The <see>Attempted</see> Assembly failed to load.</summary>
Public Class AddonLibraryLoadFailedException : Inherits FriendlyException
    ''' <param name="failedAssembly">The assembly that failed.</param>
    Public Sub New(ByVal failedAssembly As System.Reflection.Assembly, ByVal reasonDescription As String)
        ' failedAssembly must not be Nothing, because its Location is read while the message
        ' is built, before the base constructor runs.
        MyBase.New("An add-on failed to load.", "The add-on located at '" & failedAssembly.Location & "' failed to load." & vbCrLf & vbCrLf & "For advanced users a description of why the library failed to load is below." & vbCrLf & vbCrLf & reasonDescription)
    End Sub
End Class
