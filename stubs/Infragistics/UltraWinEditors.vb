' Stand-in for a commercial Windows Forms control suite (namespace Infragistics.Win.UltraWinEditors),
' written from the calls this code makes: an option set shown as a column of radio buttons.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' Shows Items as radio buttons, one under another, ItemSpacingVertical apart. CheckedIndex is
    ''' the checked item (-1 for none); disabling the control greys the buttons.
    ''' </summary>
    Public Class UltraOptionSet
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _items As New ValueListItemsCollection()
        Private _checkedIndex As Integer = -1
        Private _itemSpacingVertical As Integer
        Private _syncing As Boolean

        Public Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            AddHandler _items.Changed, AddressOf Me.OnItemsChanged
        End Sub

        ''' <summary>
        ''' Appearance, ItemAppearance and BorderStyle are only stored here; the buttons are plain
        ''' RadioButton controls that never read them, whereas the library paints the set with these
        ''' settings.
        ''' </summary>
        Public Property Appearance As New Appearance()
        Public Property ItemAppearance As New Appearance()
        Public Property BorderStyle As UIElementBorderStyle

        Public ReadOnly Property Items As ValueListItemsCollection
            Get
                Return _items
            End Get
        End Property

        Public Property ItemSpacingVertical As Integer
            Get
                Return _itemSpacingVertical
            End Get
            Set(ByVal value As Integer)
                _itemSpacingVertical = value
                Me.PlaceButtons()
            End Set
        End Property

        Public Property CheckedIndex As Integer
            Get
                Return _checkedIndex
            End Get
            Set(ByVal value As Integer)
                _checkedIndex = value
                Me.ShowChecked()
            End Set
        End Property

        Private Sub OnItemsChanged(ByVal sender As Object, ByVal e As EventArgs)
            For Each old As Control In New ArrayList(Me.Controls)
                old.Dispose()
            Next
            Me.Controls.Clear()
            For index As Integer = 0 To _items.Count - 1
                Dim button As New RadioButton()
                button.Text = _items(index).DisplayText
                button.Tag = index
                AddHandler button.CheckedChanged, AddressOf Me.OnButtonCheckedChanged
                Me.Controls.Add(button)
            Next
            Me.PlaceButtons()
            Me.ShowChecked()
        End Sub

        Private Sub PlaceButtons()
            Dim y As Integer = 0
            For Each button As Control In Me.Controls
                button.Bounds = New Rectangle(0, y, Me.ClientSize.Width, Me.Font.Height + 4)
                y += button.Height + _itemSpacingVertical
            Next
        End Sub

        Private Sub ShowChecked()
            _syncing = True
            Try
                For Each button As RadioButton In Me.Controls
                    button.Checked = CInt(button.Tag) = _checkedIndex
                Next
            Finally
                _syncing = False
            End Try
        End Sub

        Private Sub OnButtonCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim button As RadioButton = CType(sender, RadioButton)
            ' A user's click only records the index; this stub raises no change event, while the
            ' library's option set raises ValueChanged when its checked item changes.
            If Not _syncing AndAlso button.Checked Then _checkedIndex = CInt(button.Tag)
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            Me.PlaceButtons()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
