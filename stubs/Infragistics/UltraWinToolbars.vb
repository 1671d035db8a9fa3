' Stand-in for a commercial Windows Forms control suite (namespace Infragistics.Win.UltraWinToolbars),
' written from the calls this code makes: a toolbars manager holding keyed root tools, toolbars of
' tool instances, and the tool kinds the designer creates. A tool placed in a toolbar or a popup is
' an instance of the manager's root tool of the same key: once both belong to the manager, the
' instance reads and writes the root's SharedProps and state, and events carry the root tool.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinToolbars

    Public Enum ToolbarStyle
        [Default]
        OfficeXP
    End Enum

    Public Enum DockedPosition
        Top
        Bottom
        Left
        Right
    End Enum

    Public Enum ToolDisplayStyle
        [Default]
        ImageOnlyOnToolbars
        TextOnlyAlways
        ImageAndText
    End Enum

    Public Enum StateButtonMenuDisplayStyle
        [Default]
        DisplayToolImage
    End Enum

    Public Enum DropDownArrowStyle
        [Default]
        SegmentedStateButton
    End Enum

    Public Enum PopupStyle
        [Default]
        Menu
    End Enum

    Public Class ToolEventArgs
        Inherits EventArgs

        Private ReadOnly _tool As ToolBase

        Public Sub New(ByVal tool As ToolBase)
            _tool = tool
        End Sub

        Public ReadOnly Property Tool As ToolBase
            Get
                Return _tool
            End Get
        End Property
    End Class

    Public Class ToolClickEventArgs
        Inherits ToolEventArgs

        Public Sub New(ByVal tool As ToolBase)
            MyBase.New(tool)
        End Sub
    End Class

    Public Class ToolDropdownEventArgs
        Inherits ToolEventArgs

        Public Sub New(ByVal tool As ToolBase)
            MyBase.New(tool)
        End Sub
    End Class

    Public Class BeforeToolDropdownEventArgs
        Inherits ToolEventArgs

        Public Sub New(ByVal tool As ToolBase)
            MyBase.New(tool)
        End Sub
    End Class

    Public Class OptionSet
        Private ReadOnly _key As String

        Public Sub New(ByVal key As String)
            _key = key
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property
    End Class

    Public Class OptionSetsCollection
        Inherits System.Collections.ObjectModel.Collection(Of OptionSet)
    End Class

    Public Class ToolAppearances
        Private _appearance As New Appearance()

        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(ByVal value As Appearance)
                _appearance = value
                ChangeNotifier.Notify(False)
            End Set
        End Property
    End Class

    ''' <summary>Settings shared by a root tool and all its instances.</summary>
    Public Class SharedProps
        Private _caption As String = ""
        Private _enabled As Boolean = True
        Private _visible As Boolean = True
        Private _width As Integer
        Private _displayStyle As ToolDisplayStyle
        Private ReadOnly _appearancesSmall As New ToolAppearances()

        Public Property Category As String = ""
        Public Property Tag As Object

        Public ReadOnly Property AppearancesSmall As ToolAppearances
            Get
                Return _appearancesSmall
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
                ChangeNotifier.Notify(True)
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                If value = _enabled Then Exit Property
                _enabled = value
                ChangeNotifier.Notify(False)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If value = _visible Then Exit Property
                _visible = value
                ChangeNotifier.Notify(True)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = value
                ChangeNotifier.Notify(True)
            End Set
        End Property

        Public Property DisplayStyle As ToolDisplayStyle
            Get
                Return _displayStyle
            End Get
            Set(ByVal value As ToolDisplayStyle)
                _displayStyle = value
                ChangeNotifier.Notify(True)
            End Set
        End Property
    End Class

    ''' <summary>Settings of one placement of a tool.</summary>
    Public Class InstanceProps
        Public Property IsFirstInGroup As Boolean
    End Class

    Public MustInherit Class ToolBase
        Private ReadOnly _key As String
        Private ReadOnly _sharedProps As New SharedProps()
        Private _instanceProps As New InstanceProps()
        Friend Owner As ToolsCollection

        Protected Sub New(ByVal key As String)
            _key = key
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property

        Public Property Tag As Object

        Public ReadOnly Property SharedProps As SharedProps
            Get
                Dim root As ToolBase = Me.RootIfInstance
                If root IsNot Nothing Then Return root.SharedProps
                Return _sharedProps
            End Get
        End Property

        Public ReadOnly Property InstanceProps As InstanceProps
            Get
                Return _instanceProps
            End Get
        End Property

        Friend ReadOnly Property Manager As UltraToolbarsManager
            Get
                If Owner Is Nothing Then Return Nothing
                Return Owner.Manager
            End Get
        End Property

        ''' <summary>The manager's tool of this key, or this tool while there is none.</summary>
        Friend ReadOnly Property Root As ToolBase
            Get
                Dim r As ToolBase = Me.RootIfInstance
                If r Is Nothing Then Return Me
                Return r
            End Get
        End Property

        ''' <summary>The manager's tool of this key when this tool is another placement of it.</summary>
        Protected ReadOnly Property RootIfInstance As ToolBase
            Get
                If Owner Is Nothing OrElse Owner.IsRootCollection Then Return Nothing
                Dim m As UltraToolbarsManager = Owner.Manager
                If m Is Nothing OrElse Not m.Tools.Exists(_key) Then Return Nothing
                Dim r As ToolBase = m.Tools(_key)
                If r Is Me Then Return Nothing
                Return r
            End Get
        End Property

        ''' <summary>A new placement of this tool, for a toolbar's AddTool.</summary>
        Friend Function CreateInstance() As ToolBase
            Dim copy As ToolBase = CType(Me.MemberwiseClone(), ToolBase)
            copy.Owner = Nothing
            copy._instanceProps = New InstanceProps()
            Return copy
        End Function

        ''' <summary>Tells the dock areas, then raises ToolValueChanged on the manager.</summary>
        Friend Sub ValueChanged()
            ChangeNotifier.Notify(False)
            If Me.Manager IsNot Nothing Then Me.Manager.OnToolValueChanged(Me)
        End Sub

        ''' <summary>Tells the dock areas, then raises ToolClick on the manager, as a change of Checked does.</summary>
        Friend Sub CheckedChanged()
            ChangeNotifier.Notify(False)
            If Me.Manager IsNot Nothing Then Me.Manager.OnToolClick(Me)
        End Sub
    End Class

    Public Class ButtonTool
        Inherits ToolBase

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub
    End Class

    ''' <summary>
    ''' A button that stays down. Setting Checked to a new value raises ToolClick; checking a tool
    ''' of an option set unchecks the manager's other tools of that set.
    ''' </summary>
    Public Class StateButtonTool
        Inherits ToolBase

        Private _checked As Boolean

        Public Sub New(ByVal key As String, ByVal optionSetKey As String)
            MyBase.New(key)
            Me.OptionSetKey = optionSetKey
        End Sub

        Public Property OptionSetKey As String
        Public Property MenuDisplayStyle As StateButtonMenuDisplayStyle

        Public Property Checked As Boolean
            Get
                Dim root As StateButtonTool = TryCast(Me.RootIfInstance, StateButtonTool)
                If root IsNot Nothing Then Return root.Checked
                Return _checked
            End Get
            Set(ByVal value As Boolean)
                Dim root As StateButtonTool = TryCast(Me.RootIfInstance, StateButtonTool)
                If root IsNot Nothing Then
                    root.Checked = value
                    Exit Property
                End If
                If value = _checked Then Exit Property
                _checked = value
                If value AndAlso Not String.IsNullOrEmpty(Me.OptionSetKey) AndAlso Me.Manager IsNot Nothing Then
                    For Each other As ToolBase In Me.Manager.Tools
                        Dim member As StateButtonTool = TryCast(other, StateButtonTool)
                        If member IsNot Nothing AndAlso member IsNot Me AndAlso member.OptionSetKey = Me.OptionSetKey Then member._checked = False
                    Next
                End If
                Me.CheckedChanged()
            End Set
        End Property
    End Class

    Public Class PopupMenuSettings
        Public Property PopupStyle As PopupStyle
    End Class

    ''' <summary>
    ''' A menu of tools. With DropDownArrowStyle SegmentedStateButton its button part is a state
    ''' button (Checked, raising ToolClick when it changes) and its arrow drops the menu.
    ''' </summary>
    Public Class PopupMenuTool
        Inherits ToolBase

        Private _checked As Boolean
        Private ReadOnly _tools As ToolsCollection
        Private ReadOnly _settings As New PopupMenuSettings()

        Public Sub New(ByVal key As String)
            MyBase.New(key)
            _tools = New ToolsCollection(Nothing, Nothing, Me)
        End Sub

        Public Property DropDownArrowStyle As DropDownArrowStyle

        Public ReadOnly Property Settings As PopupMenuSettings
            Get
                Return _settings
            End Get
        End Property

        Public ReadOnly Property Tools As ToolsCollection
            Get
                Dim root As PopupMenuTool = TryCast(Me.RootIfInstance, PopupMenuTool)
                If root IsNot Nothing Then Return root.Tools
                Return _tools
            End Get
        End Property

        Public Property Checked As Boolean
            Get
                Dim root As PopupMenuTool = TryCast(Me.RootIfInstance, PopupMenuTool)
                If root IsNot Nothing Then Return root.Checked
                Return _checked
            End Get
            Set(ByVal value As Boolean)
                Dim root As PopupMenuTool = TryCast(Me.RootIfInstance, PopupMenuTool)
                If root IsNot Nothing Then
                    root.Checked = value
                    Exit Property
                End If
                If value = _checked Then Exit Property
                _checked = value
                Me.CheckedChanged()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A drop-down list of ValueList items. Value is the selected item's DataValue; setting Value
    ''' selects the item whose DataValue equals it (or reads the same as text), else none. A change
    ''' raises ToolValueChanged.
    ''' </summary>
    Public Class ComboBoxTool
        Inherits ToolBase

        Private _valueList As ValueList
        Private _selectedIndex As Integer = -1
        Private _value As Object

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Private ReadOnly Property RootCombo As ComboBoxTool
            Get
                Return TryCast(Me.RootIfInstance, ComboBoxTool)
            End Get
        End Property

        Public Property ValueList As ValueList
            Get
                If Me.RootCombo IsNot Nothing Then Return Me.RootCombo.ValueList
                Return _valueList
            End Get
            Set(ByVal value As ValueList)
                If Me.RootCombo IsNot Nothing Then
                    Me.RootCombo.ValueList = value
                    Exit Property
                End If
                _valueList = value
                ChangeNotifier.Notify(True)
            End Set
        End Property

        Private ReadOnly Property ItemCount As Integer
            Get
                If _valueList Is Nothing Then Return 0
                Return _valueList.ValueListItems.Count
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                If Me.RootCombo IsNot Nothing Then Return Me.RootCombo.SelectedIndex
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                If Me.RootCombo IsNot Nothing Then
                    Me.RootCombo.SelectedIndex = value
                    Exit Property
                End If
                If value < -1 OrElse value >= Me.ItemCount Then Throw New ArgumentOutOfRangeException("SelectedIndex")
                If value = _selectedIndex Then Exit Property
                _selectedIndex = value
                _value = Nothing
                If value >= 0 Then _value = _valueList.ValueListItems(value).DataValue
                Me.ValueChanged()
            End Set
        End Property

        Public Property Value As Object
            Get
                If Me.RootCombo IsNot Nothing Then Return Me.RootCombo.Value
                Return _value
            End Get
            Set(ByVal value As Object)
                If Me.RootCombo IsNot Nothing Then
                    Me.RootCombo.Value = value
                    Exit Property
                End If
                Dim index As Integer = -1
                For i As Integer = 0 To Me.ItemCount - 1
                    Dim data As Object = _valueList.ValueListItems(i).DataValue
                    If Object.Equals(data, value) OrElse (data IsNot Nothing AndAlso value IsNot Nothing AndAlso data.ToString() = value.ToString()) Then
                        index = i
                        Exit For
                    End If
                Next
                If index >= 0 Then value = _valueList.ValueListItems(index).DataValue
                If index = _selectedIndex AndAlso Object.Equals(value, _value) Then Exit Property
                _selectedIndex = index
                _value = value
                Me.ValueChanged()
            End Set
        End Property
    End Class

    ''' <summary>A list of font names; a change of Value raises ToolValueChanged.</summary>
    Public Class FontListTool
        Inherits ToolBase

        Private _value As Object

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Unlike the library's font list, which offers the installed font names, this stub holds
        ''' no list at all, only a Value that takes any object.
        ''' </summary>
        Public Property Value As Object
            Get
                Dim root As FontListTool = TryCast(Me.RootIfInstance, FontListTool)
                If root IsNot Nothing Then Return root.Value
                Return _value
            End Get
            Set(ByVal value As Object)
                Dim root As FontListTool = TryCast(Me.RootIfInstance, FontListTool)
                If root IsNot Nothing Then
                    root.Value = value
                    Exit Property
                End If
                If Object.Equals(value, _value) Then Exit Property
                _value = value
                Me.ValueChanged()
            End Set
        End Property
    End Class

    ''' <summary>A colour choice; a change of SelectedColor raises ToolValueChanged.</summary>
    Public Class PopupColorPickerTool
        Inherits ToolBase

        Private _selectedColor As Color = Color.Empty

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Property SelectedColor As Color
            Get
                Dim root As PopupColorPickerTool = TryCast(Me.RootIfInstance, PopupColorPickerTool)
                If root IsNot Nothing Then Return root.SelectedColor
                Return _selectedColor
            End Get
            Set(ByVal value As Color)
                Dim root As PopupColorPickerTool = TryCast(Me.RootIfInstance, PopupColorPickerTool)
                If root IsNot Nothing Then
                    root.SelectedColor = value
                    Exit Property
                End If
                If value = _selectedColor Then Exit Property
                _selectedColor = value
                Me.ValueChanged()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Tools of a manager (the root tools, keyed: a key may be there once), of a toolbar or of a
    ''' popup menu. Keys compare without regard to case.
    ''' </summary>
    Public Class ToolsCollection
        Implements IEnumerable

        Private ReadOnly _items As New List(Of ToolBase)
        Private ReadOnly _manager As UltraToolbarsManager
        Private ReadOnly _toolbar As UltraToolbar
        Private ReadOnly _popup As PopupMenuTool

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal toolbar As UltraToolbar, ByVal popup As PopupMenuTool)
            _manager = manager
            _toolbar = toolbar
            _popup = popup
        End Sub

        Friend ReadOnly Property IsRootCollection As Boolean
            Get
                Return _manager IsNot Nothing
            End Get
        End Property

        Friend ReadOnly Property Manager As UltraToolbarsManager
            Get
                If _manager IsNot Nothing Then Return _manager
                If _toolbar IsNot Nothing Then Return _toolbar.Manager
                If _popup IsNot Nothing Then Return _popup.Manager
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ToolBase
            Get
                Return _items(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As ToolBase
            Get
                Dim index As Integer = Me.IndexOf(key)
                If index < 0 Then Throw New KeyNotFoundException("There is no tool with the key '" & key & "'.")
                Return _items(index)
            End Get
        End Property

        Private Function IndexOf(ByVal key As String) As Integer
            Return _items.FindIndex(Function(t) String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Me.IndexOf(key) >= 0
        End Function

        Public Sub Add(ByVal tool As ToolBase)
            If Me.IsRootCollection AndAlso Me.Exists(tool.Key) Then
                Throw New ArgumentException("A tool with the key '" & tool.Key & "' already exists.")
            End If
            tool.Owner = Me
            _items.Add(tool)
            ChangeNotifier.Notify(True)
        End Sub

        Public Sub AddRange(ByVal tools As ToolBase())
            For Each tool As ToolBase In tools
                Me.Add(tool)
            Next
        End Sub

        ''' <summary>Places a new instance of the manager's root tool of this key.</summary>
        Public Function AddTool(ByVal key As String) As ToolBase
            Dim m As UltraToolbarsManager = Me.Manager
            If m Is Nothing Then Throw New InvalidOperationException("The tools are not part of a toolbars manager.")
            Dim tool As ToolBase = m.Tools(key).CreateInstance()
            Me.Add(tool)
            Return tool
        End Function

        Public Sub Clear()
            For Each tool As ToolBase In _items
                tool.Owner = Nothing
            Next
            _items.Clear()
            ChangeNotifier.Notify(True)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class ToolbarSettings
        Public Property FillEntireRow As DefaultableBoolean
        Public Property PressedAppearance As Appearance
    End Class

    ''' <summary>A row of tool instances, shown by the dock area of its DockedPosition.</summary>
    Public Class UltraToolbar
        Private ReadOnly _key As String
        Private ReadOnly _tools As ToolsCollection
        Private ReadOnly _settings As New ToolbarSettings()
        Private _dockedPosition As DockedPosition = DockedPosition.Top
        Friend Manager As UltraToolbarsManager

        Public Sub New(ByVal key As String)
            _key = key
            _tools = New ToolsCollection(Nothing, Me, Nothing)
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property

        Public Property Text As String
        Public Property DockedRow As Integer
        Public Property DockedColumn As Integer
        Public Property IsMainMenuBar As Boolean

        Public Property DockedPosition As DockedPosition
            Get
                Return _dockedPosition
            End Get
            Set(ByVal value As DockedPosition)
                _dockedPosition = value
                ChangeNotifier.Notify(True)
            End Set
        End Property

        Public ReadOnly Property Settings As ToolbarSettings
            Get
                Return _settings
            End Get
        End Property

        Public ReadOnly Property Tools As ToolsCollection
            Get
                Return _tools
            End Get
        End Property
    End Class

    Public Class ToolbarsCollection
        Implements IEnumerable

        Private ReadOnly _items As New List(Of UltraToolbar)
        Private ReadOnly _manager As UltraToolbarsManager

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            _manager = manager
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraToolbar
            Get
                Return _items(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraToolbar
            Get
                Dim found As UltraToolbar = _items.Find(Function(t) String.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New KeyNotFoundException("There is no toolbar with the key '" & key & "'.")
                Return found
            End Get
        End Property

        Public Sub AddRange(ByVal toolbars As UltraToolbar())
            For Each toolbar As UltraToolbar In toolbars
                toolbar.Manager = _manager
                _items.Add(toolbar)
            Next
            ChangeNotifier.Notify(True)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' Holds the root tools, the toolbars and the option sets, and raises the tool events for
    ''' its tools and dock areas.
    ''' </summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _tools As ToolsCollection
        Private ReadOnly _toolbars As ToolbarsCollection
        Private ReadOnly _optionSets As New OptionSetsCollection()

        Public Event ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
        Public Event ToolValueChanged(ByVal sender As Object, ByVal e As ToolEventArgs)
        Public Event BeforeToolDropdown(ByVal sender As Object, ByVal e As BeforeToolDropdownEventArgs)
        Public Event AfterToolCloseup(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)

        Public Sub New(ByVal container As IContainer)
            MyBase.New()
            _tools = New ToolsCollection(Me, Nothing, Nothing)
            _toolbars = New ToolbarsCollection(Me)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property DesignerFlags As Integer
        Public Property DockWithinContainer As Control
        Public Property ShowFullMenusDelay As Integer
        Public Property Style As ToolbarStyle

        Public ReadOnly Property Tools As ToolsCollection
            Get
                Return _tools
            End Get
        End Property

        Public ReadOnly Property Toolbars As ToolbarsCollection
            Get
                Return _toolbars
            End Get
        End Property

        Public ReadOnly Property OptionSets As OptionSetsCollection
            Get
                Return _optionSets
            End Get
        End Property

        Friend Sub OnToolClick(ByVal tool As ToolBase)
            RaiseEvent ToolClick(Me, New ToolClickEventArgs(tool))
        End Sub

        Friend Sub OnToolValueChanged(ByVal tool As ToolBase)
            RaiseEvent ToolValueChanged(Me, New ToolEventArgs(tool))
        End Sub

        Friend Sub OnBeforeToolDropdown(ByVal tool As ToolBase)
            RaiseEvent BeforeToolDropdown(Me, New BeforeToolDropdownEventArgs(tool))
        End Sub

        Friend Sub OnAfterToolCloseup(ByVal tool As ToolBase)
            RaiseEvent AfterToolCloseup(Me, New ToolDropdownEventArgs(tool))
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, so each setting made between them takes
        ''' effect at once; the library's manager uses the pair to defer its handling of those
        ''' settings until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
