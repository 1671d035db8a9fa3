' Stand-in for a commercial Windows Forms control suite (namespace Infragistics.Win), written from
' the calls this code makes: appearances, value lists, the enums the designers set, and the UI
' element a control paints through.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum Alpha
        [Default]
        Transparent
        UseAlphaLevel
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        None
    End Enum

    ''' <summary>Tells the toolbar dock areas that something they show has changed.</summary>
    Friend NotInheritable Class ChangeNotifier
        ''' <summary>Counts changes of what is shown where (tools added, shown or hidden).</summary>
        Friend Shared StructureVersion As Integer
        Friend Shared Event Changed As EventHandler

        Friend Shared Sub Notify(ByVal layoutChanged As Boolean)
            If layoutChanged Then StructureVersion += 1
            RaiseEvent Changed(Nothing, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Look settings. Image and the back colours are read back; the rest is kept only.</summary>
    Public Class Appearance
        Private _image As Object
        Private _backColor As Color = Color.Empty
        Private _backColor2 As Color = Color.Empty

        Public Property AlphaLevel As Short
        Public Property BackColorAlpha As Alpha
        Public Property BorderAlpha As Alpha
        Public Property BackColorDisabled As Color = Color.Empty
        Public Property BackColorDisabled2 As Color = Color.Empty
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderColor3DBase As Color = Color.Empty

        Public Property Image As Object
            Get
                Return _image
            End Get
            Set(ByVal value As Object)
                _image = value
                ChangeNotifier.Notify(False)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
                ChangeNotifier.Notify(False)
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return _backColor2
            End Get
            Set(ByVal value As Color)
                _backColor2 = value
                ChangeNotifier.Notify(False)
            End Set
        End Property
    End Class

    Public Class ValueListItem
        Public Property DataValue As Object
        Public Property DisplayText As String
    End Class

    ''' <summary>Items of a value list or option set; tells its owner when it changes.</summary>
    Public Class ValueListItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ValueListItem)

        Friend Event Changed As EventHandler

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ValueListItem)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As ValueListItem)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ValueList
        Private ReadOnly _items As New ValueListItemsCollection()

        Public Sub New(ByVal id As Integer)
        End Sub

        Public Property DropDownListMinWidth As Integer

        Public ReadOnly Property ValueListItems As ValueListItemsCollection
            Get
                Return _items
            End Get
        End Property
    End Class

    ''' <summary>What a UI element is given to draw with.</summary>
    Public Structure UIElementDrawParams
        Private ReadOnly _graphics As Graphics

        Friend Sub New(ByVal graphics As Graphics)
            _graphics = graphics
        End Sub

        Public ReadOnly Property Graphics As Graphics
            Get
                Return _graphics
            End Get
        End Property
    End Structure

    ''' <summary>The element a control paints through; DrawChildElements draws its content.</summary>
    Public Class ControlUIElementBase

        ''' <summary>Called from the control's OnPaint with the paint graphics.</summary>
        Friend Sub Draw(ByVal graphics As Graphics)
            Dim drawParams As New UIElementDrawParams(graphics)
            Me.DrawChildElements(drawParams)
        End Sub

        Protected Overridable Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
        End Sub
    End Class

End Namespace
