''' <summary>Represents a collection of <see>Noteboard</see>s.</summary>
''' <remarks>The implementation loosely follows those of the <see cref="System.Collections.ArrayList"/>.</remarks>
<Serializable()> Public Class Noteboards : Inherits ArrayList
#Region " New "
    ''' <summary>
    ''' Typed wrapper. Item(Integer) casts, so entries of another type added through ArrayList
    ''' members throw when read.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region " Methods "
#Region " Adding to collection "
    ''' <param name="Board">The <see>Noteboard</see> to add to the collection.</param>
    Public Overloads Function Add(ByVal Board As Noteboard) As Integer
        Return MyBase.Add(Board)
    End Function
#End Region
#Region " Retrieving data "
    ''' <param name="Index">The <see cref="System.Int32"/> index of the <see>Noteboard</see> to get.</param>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Noteboard
        Get
            Return CType(MyBase.Item(Index), Noteboard)
        End Get
    End Property
    ''' <param name="Workspace">The associated <see>Workspace</see>.</param>
    Default Public Overloads ReadOnly Property Item(ByVal Workspace As Workspace) As Noteboard
        Get
            ' Linear search by reference (Is). Returns the first Noteboard bound to that exact
            ' Workspace object, or Nothing if no Noteboard is.
            For Entry As Integer = 0 To Count - 1
                If Me(Entry).AssociateWithWorkspace Is Workspace Then
                    Return Me(Entry)
                End If
            Next Entry
            Return Nothing
        End Get
    End Property
#End Region
#End Region
End Class
