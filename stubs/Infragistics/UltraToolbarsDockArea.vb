' Stand-in for a commercial Windows Forms control suite (namespace Infragistics.Win.UltraWinToolbars),
' written from the calls this code makes: the dock area that shows a manager's toolbars on one
' side of a form, with plain Windows Forms buttons, lists and menus.

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' Docks to its DockedPosition and shows the toolbars of ToolbarsManager docked there, one row
    ''' per DockedRow ordered by DockedColumn. A button's click is the tool's click: a state button
    ''' toggles Checked (one of an option set is only checked), a segmented popup toggles Checked
    ''' and drops its menu from the arrow beside it, another popup drops its menu, a colour picker
    ''' asks for a colour, and any other tool raises ToolClick. Lists set the tool's value.
    ''' </summary>
    Public Class UltraToolbarsDockArea
        Inherits Control

        Private Const RowThickness As Integer = 26
        Private Const ButtonSize As Integer = 24

        Private Class Shown
            Public Control As Control
            Public Tool As ToolBase
            Public MenuBar As Boolean
            Public IsArrow As Boolean
        End Class

        Private _manager As UltraToolbarsManager
        Private _dockedPosition As DockedPosition = DockedPosition.Top
        Private _builtVersion As Integer = -1
        Private ReadOnly _shown As New List(Of Shown)
        Private ReadOnly _menu As New ContextMenuStrip()
        Private _menuTool As ToolBase
        Private _syncing As Boolean

        Public Sub New()
            MyBase.New()
            Me.Dock = DockStyle.Top
            AddHandler ChangeNotifier.Changed, AddressOf Me.OnToolsChanged
            AddHandler _menu.Closed, AddressOf Me.OnMenuClosed
        End Sub

        Public Property ToolbarsManager As UltraToolbarsManager
            Get
                Return _manager
            End Get
            Set(ByVal value As UltraToolbarsManager)
                _manager = value
                _builtVersion = -1
                Me.Sync()
            End Set
        End Property

        Public Property DockedPosition As DockedPosition
            Get
                Return _dockedPosition
            End Get
            Set(ByVal value As DockedPosition)
                _dockedPosition = value
                Select Case value
                    Case DockedPosition.Left : Me.Dock = DockStyle.Left
                    Case DockedPosition.Right : Me.Dock = DockStyle.Right
                    Case DockedPosition.Bottom : Me.Dock = DockStyle.Bottom
                    Case Else : Me.Dock = DockStyle.Top
                End Select
                _builtVersion = -1
                Me.Sync()
            End Set
        End Property

        Private ReadOnly Property Vertical As Boolean
            Get
                Return _dockedPosition = DockedPosition.Left OrElse _dockedPosition = DockedPosition.Right
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                RemoveHandler ChangeNotifier.Changed, AddressOf Me.OnToolsChanged
                _menu.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub OnToolsChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.Sync()
        End Sub

        Private Sub Sync()
            If _manager Is Nothing OrElse _syncing OrElse Me.IsDisposed Then Exit Sub
            _syncing = True
            Try
                If _builtVersion <> ChangeNotifier.StructureVersion Then Me.Rebuild()
                Me.ShowStates()
            Finally
                _syncing = False
            End Try
        End Sub

#Region " Building "

        Private Shared Function ImageOf(ByVal tool As ToolBase) As Image
            Return TryCast(tool.SharedProps.AppearancesSmall.Appearance.Image, Image)
        End Function

        Private Shared Function CaptionOf(ByVal tool As ToolBase) As String
            If String.IsNullOrEmpty(tool.SharedProps.Caption) Then Return tool.Key
            Return tool.SharedProps.Caption
        End Function

        Private Shared Function ShowsImage(ByVal tool As ToolBase, ByVal menuBar As Boolean) As Boolean
            Return Not menuBar AndAlso tool.SharedProps.DisplayStyle <> ToolDisplayStyle.TextOnlyAlways AndAlso ImageOf(tool) IsNot Nothing
        End Function

        Private Shared Function ShowsText(ByVal tool As ToolBase, ByVal menuBar As Boolean) As Boolean
            Return Not ShowsImage(tool, menuBar) OrElse tool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
        End Function

        Private Shared Function IsSegmented(ByVal tool As ToolBase) As Boolean
            Return TypeOf tool Is PopupMenuTool AndAlso CType(tool, PopupMenuTool).DropDownArrowStyle = DropDownArrowStyle.SegmentedStateButton
        End Function

        Private Sub Rebuild()
            _builtVersion = ChangeNotifier.StructureVersion
            Me.SuspendLayout()
            For Each item As Shown In _shown
                item.Control.Dispose()
            Next
            _shown.Clear()
            Me.Controls.Clear()

            Dim bars As New List(Of UltraToolbar)
            For Each bar As UltraToolbar In _manager.Toolbars
                If bar.DockedPosition = _dockedPosition Then bars.Add(bar)
            Next
            bars.Sort(Function(a, b) If(a.DockedRow <> b.DockedRow, a.DockedRow.CompareTo(b.DockedRow), a.DockedColumn.CompareTo(b.DockedColumn)))

            Dim rows As Integer = 0
            Dim lastRow As Integer = Integer.MinValue
            Dim along As Integer = 0
            For Each bar As UltraToolbar In bars
                If rows = 0 OrElse bar.DockedRow <> lastRow Then
                    rows += 1
                    lastRow = bar.DockedRow
                    along = 2
                Else
                    along += 8
                End If
                For Each tool As ToolBase In bar.Tools
                    Dim root As ToolBase = tool.Root
                    If Not root.SharedProps.Visible Then Continue For
                    If tool.InstanceProps.IsFirstInGroup Then along += 6
                    For Each c As Control In Me.CreateControls(root, bar.IsMainMenuBar)
                        If Me.Vertical Then
                            c.Location = New Point((rows - 1) * RowThickness + 1, along)
                            along += c.Height + 1
                        Else
                            c.Location = New Point(along, (rows - 1) * RowThickness + (RowThickness - c.Height) \ 2)
                            along += c.Width + 1
                        End If
                        Me.Controls.Add(c)
                    Next
                Next
            Next
            If Me.Vertical Then Me.Width = rows * RowThickness Else Me.Height = rows * RowThickness
            Me.ResumeLayout()
        End Sub

        Private Function Track(ByVal c As Control, ByVal tool As ToolBase, ByVal menuBar As Boolean, ByVal isArrow As Boolean) As Control
            _shown.Add(New Shown With {.Control = c, .Tool = tool, .MenuBar = menuBar, .IsArrow = isArrow})
            Return c
        End Function

        Private Function CreateControls(ByVal tool As ToolBase, ByVal menuBar As Boolean) As List(Of Control)
            Dim made As New List(Of Control)
            If TypeOf tool Is ComboBoxTool OrElse TypeOf tool Is FontListTool Then
                Dim combo As New ComboBox()
                combo.DropDownStyle = ComboBoxStyle.DropDownList
                If TypeOf tool Is FontListTool Then
                    combo.Width = If(tool.SharedProps.Width > 0, tool.SharedProps.Width, 130)
                    For Each family As FontFamily In FontFamily.Families
                        combo.Items.Add(family.Name)
                    Next
                Else
                    combo.Width = If(tool.SharedProps.Width > 0, tool.SharedProps.Width, 60)
                    Dim list As ValueList = CType(tool, ComboBoxTool).ValueList
                    If list IsNot Nothing Then
                        For Each item As ValueListItem In list.ValueListItems
                            combo.Items.Add(item.DisplayText)
                        Next
                    End If
                End If
                AddHandler combo.SelectedIndexChanged, AddressOf Me.OnComboChanged
                AddHandler combo.DropDown, AddressOf Me.OnComboDropDown
                AddHandler combo.DropDownClosed, AddressOf Me.OnComboDropDownClosed
                made.Add(Me.Track(combo, tool, menuBar, False))
                Return made
            End If

            Dim face As ButtonBase
            If TypeOf tool Is StateButtonTool OrElse IsSegmented(tool) Then
                Dim box As New CheckBox()
                box.Appearance = System.Windows.Forms.Appearance.Button
                box.AutoCheck = False
                face = box
            Else
                face = New Button()
            End If
            face.FlatStyle = FlatStyle.Flat
            face.FlatAppearance.BorderColor = SystemColors.ControlDark
            If menuBar Then face.FlatAppearance.BorderSize = 0
            face.TextImageRelation = TextImageRelation.ImageBeforeText
            face.TextAlign = ContentAlignment.MiddleCenter
            face.Size = New Size(ButtonSize, ButtonSize)
            If ShowsText(tool, menuBar) Then
                Dim width As Integer = TextRenderer.MeasureText(CaptionOf(tool), Me.Font).Width + If(ShowsImage(tool, menuBar), 30, 14)
                ' A vertical bar keeps its buttons square, so a caption shows there only if it fits.
                If Not Me.Vertical OrElse width <= ButtonSize Then
                    face.Text = CaptionOf(tool)
                    If Not Me.Vertical Then face.Width = width
                End If
            End If
            AddHandler face.Click, AddressOf Me.OnButtonClick
            made.Add(Me.Track(face, tool, menuBar, False))

            If IsSegmented(tool) Then
                Dim arrow As New Button()
                arrow.FlatStyle = FlatStyle.Flat
                arrow.FlatAppearance.BorderColor = SystemColors.ControlDark
                arrow.Size = New Size(12, ButtonSize)
                arrow.Image = ArrowImage
                AddHandler arrow.Click, AddressOf Me.OnButtonClick
                made.Add(Me.Track(arrow, tool, menuBar, True))
            End If
            Return made
        End Function

        Private Shared _arrowImage As Bitmap

        Private Shared ReadOnly Property ArrowImage As Bitmap
            Get
                If _arrowImage Is Nothing Then
                    _arrowImage = New Bitmap(7, 4)
                    Using g As Graphics = Graphics.FromImage(_arrowImage)
                        g.FillPolygon(Brushes.Black, New Point() {New Point(0, 0), New Point(7, 0), New Point(3, 4)})
                    End Using
                End If
                Return _arrowImage
            End Get
        End Property

        ''' <summary>Shows each tool's current Enabled, Checked, image, colour and list selection.</summary>
        Private Sub ShowStates()
            For Each item As Shown In _shown
                Dim tool As ToolBase = item.Tool
                item.Control.Enabled = tool.SharedProps.Enabled
                If item.IsArrow Then Continue For

                Dim combo As ComboBox = TryCast(item.Control, ComboBox)
                If combo IsNot Nothing Then
                    Dim index As Integer
                    If TypeOf tool Is ComboBoxTool Then
                        index = CType(tool, ComboBoxTool).SelectedIndex
                    Else
                        Dim name As Object = CType(tool, FontListTool).Value
                        index = If(name Is Nothing, -1, combo.Items.IndexOf(CStr(name)))
                    End If
                    If index < combo.Items.Count AndAlso combo.SelectedIndex <> index Then combo.SelectedIndex = index
                    Continue For
                End If

                Dim face As ButtonBase = CType(item.Control, ButtonBase)
                If ShowsImage(tool, item.MenuBar) Then
                    Dim image As Image = ImageOf(tool)
                    If face.Image IsNot image Then face.Image = image
                End If
                Dim back As Color = tool.SharedProps.AppearancesSmall.Appearance.BackColor2
                If back.IsEmpty Then back = tool.SharedProps.AppearancesSmall.Appearance.BackColor
                If Not back.IsEmpty AndAlso face.BackColor <> back Then face.BackColor = back
                Dim box As CheckBox = TryCast(face, CheckBox)
                If box Is Nothing Then Continue For
                ' A checked tool shows a dark frame, over its colour if it has one.
                Dim checkedBack As Color = If(back.IsEmpty, SystemColors.ControlLight, back)
                If box.FlatAppearance.CheckedBackColor <> checkedBack Then box.FlatAppearance.CheckedBackColor = checkedBack
                If box.Checked <> IsChecked(tool) Then
                    box.Checked = IsChecked(tool)
                    box.FlatAppearance.BorderColor = If(box.Checked, SystemColors.ControlText, SystemColors.ControlDark)
                    box.FlatAppearance.BorderSize = If(box.Checked, 2, 1)
                End If
            Next
        End Sub

        Private Shared Function IsChecked(ByVal tool As ToolBase) As Boolean
            If TypeOf tool Is StateButtonTool Then Return CType(tool, StateButtonTool).Checked
            If TypeOf tool Is PopupMenuTool Then Return CType(tool, PopupMenuTool).Checked
            Return False
        End Function

#End Region

#Region " Clicks "

        Private Function ShownOf(ByVal c As Control) As Shown
            Return _shown.Find(Function(s) s.Control Is c)
        End Function

        Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim item As Shown = Me.ShownOf(CType(sender, Control))
            If item Is Nothing Then Exit Sub
            If item.IsArrow Then
                Me.ShowMenu(CType(item.Tool, PopupMenuTool), item.Control)
            Else
                Me.ClickTool(item.Tool, item.Control)
            End If
        End Sub

        ''' <summary>Does what a user's click on the tool does.</summary>
        Private Sub ClickTool(ByVal tool As ToolBase, ByVal at As Control)
            If TypeOf tool Is StateButtonTool Then
                Dim state As StateButtonTool = CType(tool, StateButtonTool)
                If String.IsNullOrEmpty(state.OptionSetKey) Then
                    state.Checked = Not state.Checked
                ElseIf state.Checked Then
                    _manager.OnToolClick(state)
                Else
                    state.Checked = True
                End If
            ElseIf IsSegmented(tool) Then
                Dim popup As PopupMenuTool = CType(tool, PopupMenuTool)
                popup.Checked = Not popup.Checked
            ElseIf TypeOf tool Is PopupMenuTool Then
                Me.ShowMenu(CType(tool, PopupMenuTool), at)
            ElseIf TypeOf tool Is PopupColorPickerTool Then
                Dim picker As PopupColorPickerTool = CType(tool, PopupColorPickerTool)
                _manager.OnBeforeToolDropdown(picker)
                ' The stub asks for the colour through the modal system ColorDialog, where
                ' Infragistics drops a colour palette down from the tool itself.
                Using dialog As New ColorDialog()
                    dialog.Color = picker.SelectedColor
                    If dialog.ShowDialog(Me.FindForm()) = DialogResult.OK Then picker.SelectedColor = dialog.Color
                End Using
                _manager.OnAfterToolCloseup(picker)
            Else
                _manager.OnToolClick(tool)
            End If
        End Sub

        Private Sub ShowMenu(ByVal popup As PopupMenuTool, ByVal at As Control)
            _manager.OnBeforeToolDropdown(popup)
            _menuTool = popup
            _menu.Items.Clear()
            For Each placed As ToolBase In popup.Tools
                Dim tool As ToolBase = placed.Root
                If Not tool.SharedProps.Visible Then Continue For
                If placed.InstanceProps.IsFirstInGroup AndAlso _menu.Items.Count > 0 Then _menu.Items.Add(New ToolStripSeparator())
                Dim item As New ToolStripMenuItem(CaptionOf(tool), ImageOf(tool))
                item.Enabled = tool.SharedProps.Enabled
                item.Checked = IsChecked(tool)
                item.Tag = tool
                AddHandler item.Click, AddressOf Me.OnMenuItemClick
                _menu.Items.Add(item)
            Next
            _menu.Show(at, New Point(0, at.Height))
        End Sub

        Private Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Me.ClickTool(CType(CType(sender, ToolStripItem).Tag, ToolBase), Me)
        End Sub

        Private Sub OnMenuClosed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs)
            If _menuTool Is Nothing Then Exit Sub
            Dim closed As ToolBase = _menuTool
            _menuTool = Nothing
            _manager.OnAfterToolCloseup(closed)
        End Sub

        Private Sub OnComboChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _syncing Then Exit Sub
            Dim combo As ComboBox = CType(sender, ComboBox)
            Dim tool As ToolBase = Me.ShownOf(combo).Tool
            If TypeOf tool Is ComboBoxTool Then
                CType(tool, ComboBoxTool).SelectedIndex = combo.SelectedIndex
            Else
                CType(tool, FontListTool).Value = combo.SelectedItem
            End If
        End Sub

        Private Sub OnComboDropDown(ByVal sender As Object, ByVal e As EventArgs)
            _manager.OnBeforeToolDropdown(Me.ShownOf(CType(sender, Control)).Tool)
        End Sub

        Private Sub OnComboDropDownClosed(ByVal sender As Object, ByVal e As EventArgs)
            _manager.OnAfterToolCloseup(Me.ShownOf(CType(sender, Control)).Tool)
        End Sub

#End Region

    End Class

End Namespace
