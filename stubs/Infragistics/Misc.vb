' Stand-in for a commercial Windows Forms control suite (namespaces Infragistics.Win.Misc and
' Infragistics.Win.Layout), written from the calls this code makes: an expandable group box with
' its content panel, and a manager that lays a container's controls out in one row.
Imports System.ComponentModel
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.Layout

    Public Enum FlowLayoutAlignment
        Near
        Center
        Far
    End Enum

End Namespace

Namespace Infragistics.Win.Misc

    Public Enum GroupBoxBorderStyle
        [Default]
        None
        Solid
    End Enum

    Public Enum GroupBoxViewStyle
        [Default]
        Office2003
    End Enum

    Public Enum GroupBoxExpansionIndicator
        [Default]
        None
    End Enum

    ''' <summary>
    ''' A box with a header showing Text. A left click on the header toggles Expanded; collapsed it
    ''' is header-high, expanded it takes ExpandedSize. It paints through ControlUIElement.
    ''' </summary>
    Public Class UltraExpandableGroupBox
        Inherits Control
        Implements ISupportInitialize

        Private _expanded As Boolean = True
        Private _expandedSize As Size
        Private _element As UltraGroupBoxUIElement

        Public Event ExpandedStateChanging As CancelEventHandler
        Public Event ExpandedStateChanged As EventHandler

        Public Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer _
                        Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            _expandedSize = Me.Size
        End Sub

        Public Property BorderStyle As GroupBoxBorderStyle
        ''' <summary>
        ''' ViewStyle, SupportThemes, ContentAreaAppearance and HeaderAppearance are only stored in
        ''' this stub. DrawDefault never reads them and paints with fixed system colours, while
        ''' Infragistics draws the box from its view style, theme and appearances.
        ''' </summary>
        Public Property ViewStyle As GroupBoxViewStyle
        Public Property SupportThemes As Boolean = True
        Public Property ExpansionIndicator As GroupBoxExpansionIndicator
        Public Property ContentAreaAppearance As New Appearance()
        Public Property HeaderAppearance As New Appearance()

        ''' <summary>Height of the header band: the font's height plus 8.</summary>
        Friend ReadOnly Property HeaderHeight As Integer
            Get
                Return Me.Font.Height + 8
            End Get
        End Property

        Public Property ExpandedSize As Size
            Get
                Return _expandedSize
            End Get
            Set(ByVal value As Size)
                _expandedSize = value
                If _expanded Then Me.Size = value
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(ByVal value As Boolean)
                If value = _expanded Then Exit Property
                Dim e As New CancelEventArgs()
                RaiseEvent ExpandedStateChanging(Me, e)
                If e.Cancel Then Exit Property
                _expanded = value
                If value Then
                    Me.Size = _expandedSize
                Else
                    Me.Size = New Size(Me.Width, Me.HeaderHeight)
                End If
                For Each child As Control In Me.Controls
                    child.Visible = value
                Next
                Me.Invalidate()
                RaiseEvent ExpandedStateChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overridable ReadOnly Property ControlUIElement As ControlUIElementBase
            Get
                If _element Is Nothing Then _element = New UltraGroupBoxUIElement(Me)
                Return _element
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Return New Rectangle(3, Me.HeaderHeight, Math.Max(0, Me.Width - 6), Math.Max(0, Me.Height - Me.HeaderHeight - 3))
            End Get
        End Property

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            ' Expanded, the size is the expanded size; collapsed, only the width follows.
            If _expanded Then
                _expandedSize = Me.Size
            Else
                _expandedSize = New Size(Me.Width, _expandedSize.Height)
            End If
            MyBase.OnSizeChanged(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.Draw(e.Graphics)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left AndAlso e.Y < Me.HeaderHeight Then Me.Expanded = Not Me.Expanded
        End Sub

        ''' <summary>The look drawn by the default element: header band, title, indicator, border.</summary>
        Friend Sub DrawDefault(ByVal g As Graphics)
            Dim header As New Rectangle(0, 0, Math.Max(1, Me.Width), Me.HeaderHeight)
            Using brush As New Drawing2D.LinearGradientBrush(header, SystemColors.ControlLightLight, SystemColors.ControlLight, Drawing2D.LinearGradientMode.Vertical)
                g.FillRectangle(brush, header)
            End Using
            TextRenderer.DrawText(g, Me.Text, Me.Font, New Rectangle(6, 0, Me.Width - 30, Me.HeaderHeight), Me.ForeColor, _
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
            If Me.ExpansionIndicator <> GroupBoxExpansionIndicator.None Then
                Dim cx As Integer = Me.Width - 14
                Dim cy As Integer = Me.HeaderHeight \ 2
                Dim arrow As Point()
                If _expanded Then
                    arrow = New Point() {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 2)}
                Else
                    arrow = New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 2)}
                End If
                g.FillPolygon(SystemBrushes.ControlText, arrow)
            End If
            If Me.BorderStyle <> GroupBoxBorderStyle.None Then
                g.DrawRectangle(SystemPens.ControlDark, 0, 0, Me.Width - 1, Me.Height - 1)
                g.DrawLine(SystemPens.ControlDark, 0, Me.HeaderHeight - 1, Me.Width - 1, Me.HeaderHeight - 1)
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The content panel of an expandable group box (its first child).</summary>
    Public Class UltraExpandableGroupBoxPanel
        Inherits Panel
    End Class

    ''' <summary>The element a group box paints through; by default it draws the box's usual look.</summary>
    Public Class UltraGroupBoxUIElement
        Inherits ControlUIElementBase

        Private ReadOnly _groupBox As UltraExpandableGroupBox

        Public Sub New(ByVal groupBox As UltraExpandableGroupBox)
            _groupBox = groupBox
        End Sub

        Protected ReadOnly Property GroupBox As UltraExpandableGroupBox
            Get
                Return _groupBox
            End Get
        End Property

        Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
            _groupBox.DrawDefault(drawParams.Graphics)
        End Sub
    End Class

    ''' <summary>Gaps kept between the container's edges and the row.</summary>
    Public Class LayoutMargins
        Private ReadOnly _owner As UltraFlowLayoutManager
        Private _left, _right, _top, _bottom As Integer

        Friend Sub New(ByVal owner As UltraFlowLayoutManager)
            _owner = owner
        End Sub

        Public Property Left As Integer
            Get
                Return _left
            End Get
            Set(ByVal value As Integer)
                _left = value
                _owner.LayoutContainer()
            End Set
        End Property

        Public Property Right As Integer
            Get
                Return _right
            End Get
            Set(ByVal value As Integer)
                _right = value
                _owner.LayoutContainer()
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return _top
            End Get
            Set(ByVal value As Integer)
                _top = value
                _owner.LayoutContainer()
            End Set
        End Property

        Public Property Bottom As Integer
            Get
                Return _bottom
            End Get
            Set(ByVal value As Integer)
                _bottom = value
                _owner.LayoutContainer()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Lays the visible controls of ContainerControl out in one row, in their Controls order, 5
    ''' pixels apart, inside a 5-pixel padding plus Margins (as CoolMessageBox's designer
    ''' positions show: 10 pixels from the right with Margins.Right 5, 5 from the top). Far puts the
    ''' row at the right. It lays out again when a control is added or removed or changes size or visibility,
    ''' or is moved by anything else (such as the form's scaling).
    ''' </summary>
    Public Class UltraFlowLayoutManager
        Inherits Component
        Implements ISupportInitialize

        Private Const ItemGap As Integer = 5
        Private Const Padding As Integer = 5

        Private _container As Control
        Private _alignment As FlowLayoutAlignment
        Private ReadOnly _margins As LayoutMargins
        Private _initializing As Boolean
        Private _laying As Boolean

        Public Sub New(ByVal container As IContainer)
            MyBase.New()
            _margins = New LayoutMargins(Me)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Margins As LayoutMargins
            Get
                Return _margins
            End Get
        End Property

        Public Property Alignment As FlowLayoutAlignment
            Get
                Return _alignment
            End Get
            Set(ByVal value As FlowLayoutAlignment)
                _alignment = value
                Me.LayoutContainer()
            End Set
        End Property

        Public Property ContainerControl As Control
            Get
                Return _container
            End Get
            Set(ByVal value As Control)
                If _container IsNot Nothing Then
                    RemoveHandler _container.Layout, AddressOf Me.OnContainerLayout
                    RemoveHandler _container.VisibleChanged, AddressOf Me.OnChildChanged
                    RemoveHandler _container.ControlAdded, AddressOf Me.OnControlAdded
                    RemoveHandler _container.ControlRemoved, AddressOf Me.OnControlRemoved
                    For Each child As Control In _container.Controls
                        Me.Unhook(child)
                    Next
                End If
                _container = value
                If _container IsNot Nothing Then
                    AddHandler _container.Layout, AddressOf Me.OnContainerLayout
                    AddHandler _container.VisibleChanged, AddressOf Me.OnChildChanged
                    AddHandler _container.ControlAdded, AddressOf Me.OnControlAdded
                    AddHandler _container.ControlRemoved, AddressOf Me.OnControlRemoved
                    For Each child As Control In _container.Controls
                        Me.Hook(child)
                    Next
                End If
                Me.LayoutContainer()
            End Set
        End Property

        Private Sub Hook(ByVal child As Control)
            AddHandler child.SizeChanged, AddressOf Me.OnChildChanged
            AddHandler child.LocationChanged, AddressOf Me.OnChildChanged
            AddHandler child.VisibleChanged, AddressOf Me.OnChildChanged
        End Sub

        Private Sub Unhook(ByVal child As Control)
            RemoveHandler child.SizeChanged, AddressOf Me.OnChildChanged
            RemoveHandler child.LocationChanged, AddressOf Me.OnChildChanged
            RemoveHandler child.VisibleChanged, AddressOf Me.OnChildChanged
        End Sub

        Private Sub OnControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
            Me.Hook(e.Control)
            Me.LayoutContainer()
        End Sub

        Private Sub OnControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs)
            Me.Unhook(e.Control)
            Me.LayoutContainer()
        End Sub

        Private Sub OnContainerLayout(ByVal sender As Object, ByVal e As LayoutEventArgs)
            Me.LayoutContainer()
        End Sub

        Private Sub OnChildChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.LayoutContainer()
        End Sub

        ''' <summary>
        ''' A control reports itself visible only while its container is shown, so the row is laid
        ''' out when the container is visible (and again when it becomes visible).
        ''' </summary>
        Friend Sub LayoutContainer()
            If _container Is Nothing OrElse _initializing OrElse _laying OrElse Not _container.Visible Then Exit Sub
            _laying = True
            Try
                ' Every visible control goes on the one row, however wide it gets. A row wider
                ' than the area runs past its edge, and under Far it starts left of the area.
                ' Infragistics' flow layout can wrap items onto further rows.
                Dim row As New List(Of Control)
                Dim total As Integer = 0
                For Each child As Control In _container.Controls
                    If child.Visible Then
                        If row.Count > 0 Then total += ItemGap
                        total += child.Width
                        row.Add(child)
                    End If
                Next
                Dim area As Rectangle = _container.ClientRectangle
                area = New Rectangle(area.Left + Padding + _margins.Left, area.Top + Padding + _margins.Top, _
                                     area.Width - 2 * Padding - _margins.Left - _margins.Right, area.Height - 2 * Padding - _margins.Top - _margins.Bottom)
                Dim x As Integer
                Select Case _alignment
                    Case FlowLayoutAlignment.Far
                        x = area.Right - total
                    Case FlowLayoutAlignment.Center
                        x = area.Left + (area.Width - total) \ 2
                    Case Else
                        x = area.Left
                End Select
                For Each child As Control In row
                    child.Location = New Point(x, area.Top)
                    x += child.Width + ItemGap
                Next
            Finally
                _laying = False
            End Try
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Me.LayoutContainer()
        End Sub
    End Class

End Namespace
