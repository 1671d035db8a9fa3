''' <summary>
''' Represents a collection of assemblies
''' </summary>
Public Class Addons
    Inherits ArrayList

    ''' <summary>
    ''' Adds an Assembly to the collection.
    ''' </summary>
    ''' <param name="Addon">The System.Reflection.Assembly object representing the addon.</param>
    Overloads Function Add(ByVal Addon As System.Reflection.Assembly) As Integer
        ' Overloads keeps ArrayList.Add(Object) callable, so non-Assembly items can enter the list
        ' and make Item throw InvalidCastException on read.
        Return MyBase.Add(Addon)
    End Function

    ''' <summary>
    ''' Loads the Assemblies located in the given directory.
    ''' </summary>
    ''' <param name="Directory">The directory from which to load addons.</param>
    Public Sub LoadDirectory(ByVal Directory As String)
        Dim Files As String() = System.IO.Directory.GetFiles(Directory, "*.dll")
        For i As Integer = 0 To Files.GetUpperBound(0)
            ' LoadFile needs an absolute path, hence FullName. A .dll that is not an assembly
            ' is passed over, and the files after it still load.
            Try
                Dim Addon As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile((New System.IO.FileInfo(Files(i))).FullName)
                Me.Add(Addon)
            Catch ex As BadImageFormatException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Gets an addon from the given index.
    ''' </summary>
    Default Overloads ReadOnly Property Item(ByVal Index As Integer) As System.Reflection.Assembly
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

End Class
