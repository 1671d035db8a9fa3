''' <summary>Represents a notebook page collection.</summary>
''' <remarks>The implementation loosely follows those of the <see cref="System.Collections.ArrayList"/>.</remarks>
''' <example>This sample list all of the Notepages and their <b>Ink</b> existence in all of the Notepages.
''' <code>
''' Public Sub ListNotepagesUsingInkInAllOfTheNotepages(ByVal MyNotepages As NotebookPages)
'''  For Each NotebookPage As Notepage In MyNotepages
'''    MsgBox("There is ink on this layer: " & NotebookPage.Ink.Strokes.Count > 0)
'''  Next
''' End Sub</code>
''' </example>
<Serializable()> Public Class NotebookPages : Inherits ArrayList
#Region " New "
    ''' <summary>
    ''' Starts as an empty collection; pages are added with Add.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region " Methods "
#Region " Adding to collection "
    ''' <param name="Page">The <see>Notepage</see> to add.</param>
    ''' <example>This sample shows how to use the Add function that will add two blank pages to your project.
    ''' <code>
    ''' Public Sub AddPages(ByVal MyNotepages As NotebookPages)
    '''  MyNotepages.Add(New Notepage)
    '''  MyNotepages.Add(New Notepage)
    ''' End Sub</code></example>
    Public Overloads Function Add(ByVal Page As Notepage) As Integer
        ' The typed Add accepts only Notepage, but ArrayList's own Add(Object) is still
        ' reachable.
        Return MyBase.Add(Page)
    End Function
#End Region
#Region " Retrieving data "
    ''' <param name="Index">The <see cref="System.Int32"/> index of the <see>Notepage</see> to get.</param>
    ''' <example>This sample show how to wrap through every layer and set the name. You need two textboxes(TextBox1 and TextBox2 for this example).
    ''' The first textbox is for the layer index and the second textbox is for the name.
    ''' <code>
    ''' Public Sub SetNotepageName(ByVal MyNotepages As NotebookPages)
    ''' Dim PageNumber As Integer = CInt(TextBox1.Text)
    ''' If PageNumber >= 0 and PageNumber <= MyNotepages.Count - 1 Then
    '''     MyNotepages(PageNumber).Name.InputType = InputTypes.TextOnly
    '''     MyNotepages(PageNumber).Name.Text = TextBox2.Text
    '''  End If
    ''' End Sub</code></example>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Notepage
        Get
            ' Casts each entry to Notepage, so an entry of another type added through an
            ' untyped ArrayList member throws InvalidCastException here. An index outside 0 to
            ' Count - 1 throws ArgumentOutOfRangeException.
            Return CType(MyBase.Item(Index), Notepage)
        End Get
    End Property
#End Region
#End Region
End Class
