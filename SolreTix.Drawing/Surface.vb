' Shows the project's selected workspace in a child control that sizes and places itself inside
' its parent according to a magnification mode. Setting the mode or the magnification runs
' Reposition. Reposition gets a matrix from the selected workspace, takes the workspace's scaled
' size as the control's size and applies the matrix to the Artist's toolbox items. It then centres
' the control or pins it at the parent's origin. Refresh and every resize of the control or its
' parent also go through Reposition.
Option Strict On
Imports System.Drawing.Drawing2D
Imports Microsoft.Ink

Public Class Surface : Inherits Control

#Region " Variables + Enums "
    ''' <summary>
    ''' Tracks Parent from ParentChanged; declared WithEvents so that the parent's Resize also
    ''' reaches Resized.
    ''' </summary>
    Private WithEvents ParentControl As Control
    Private _Artist As Artist
    ''' <summary>
    ''' Left at zero, the mode starts as WholeWorkspace.
    ''' </summary>
    Private _MagnificationMode As MagnificationModes
    ''' <summary>
    ''' Read by Reposition only in Custom mode, where it scales both axes equally; starts at 1.
    ''' </summary>
    Private _Magnification As Single
    Private _Scrollbars As Boolean

    ''' <summary>
    ''' Only Custom and WorkspaceWidth let a scrollable parent scroll (see DoScrollbars); the other
    ''' modes never do.
    ''' </summary>
    Enum MagnificationModes As Integer
        Custom = -1
        WholeWorkspace = 0
        WorkspaceWidth = 1
        TwoPerPage = 2
        FourPerPage = 3
    End Enum

#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        ' With these three styles all painting goes through an off-screen buffer without a
        ' separate background erase, which keeps the frequent repositioning from flickering.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        Me.BackColor = Color.White

        _Artist = New Artist(Me)
        _Magnification = 1
    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property Artist As Artist
        Get
            Return _Artist
        End Get
    End Property

    Public ReadOnly Property Project As Project
        Get
            Return Artist.Project
        End Get
    End Property

    Public Property MagnificationMode As MagnificationModes
        Get
            Return _MagnificationMode
        End Get
        Set(ByVal value As MagnificationModes)
            ' Scrolling depends on the mode, so DoScrollbars runs after the relayout.
            _MagnificationMode = value
            Reposition()
            DoScrollbars()
        End Set
    End Property

    Public Property Magnification As Single
        Get
            Return _Magnification
        End Get
        Set(ByVal value As Single)
            _Magnification = value
            Reposition()
        End Set
    End Property

    Public Property Scrollbars As Boolean
        Get
            Return _Scrollbars
        End Get
        Set(ByVal value As Boolean)
            ' The parent check runs only once a parent exists; before that any value is accepted.
            ' DoScrollbars decides from the mode alone.
            If value = True AndAlso ParentControl IsNot Nothing AndAlso Not TypeOf ParentControl Is ScrollableControl Then Throw New NotSupportedException("This surface control must be a child of a control deriving from 'ScrollableControl' in order to enable scrolling.")

            _Scrollbars = value
            DoScrollbars()
        End Set
    End Property
#End Region

#Region " Methods "
    Public Sub Reposition()
        ' Without a form or parent there is nothing to fit against; while minimized the last
        ' layout is kept.
        If Me.FindForm Is Nothing Or Me.ParentControl Is Nothing Then Exit Sub
        If Me.FindForm.WindowState = FormWindowState.Minimized Then Exit Sub

        Dim m As Matrix
        ' With no workspaces nothing is resized or moved, and SelectedWorkspace is never read.
        If Project.Workspaces.Count > 0 Then
            Dim ParentSize As Size = Me.ParentControl.Size

            Select Case Me.MagnificationMode
                Case MagnificationModes.WholeWorkspace
                    m = Project.SelectedWorkspace.ScaleToFit(ParentSize)
                Case MagnificationModes.WorkspaceWidth
                    m = Project.SelectedWorkspace.ScaleToWidth(ParentSize.Width)
                Case MagnificationModes.Custom
                    m = Project.SelectedWorkspace.ScaleTransform(Magnification, Magnification)
                Case Else
                    ' The modes with no layout of their own keep the workspace's current scale.
                    m = Project.SelectedWorkspace.Transformed
            End Select

            ' Setting Size here raises Resize, which comes back through Resized to Refresh and
            ' Reposition. The second pass sets the same size, so no further Resize follows.
            Me.Size = Project.SelectedWorkspace.ScaledSize
            Artist.ToolboxItems.Transform(m)
            ' WorkspaceWidth pins the control at the top-left so that extra height scrolls
            ' downward; every other listed mode centres it.
            Select Case Me.MagnificationMode
                Case MagnificationModes.Custom, MagnificationModes.WholeWorkspace, MagnificationModes.TwoPerPage, MagnificationModes.FourPerPage
                    Me.PositionToCenter()
                Case MagnificationModes.WorkspaceWidth
                    Me.Location = Point.Empty
            End Select

        End If
    End Sub

    Public Sub PositionToCenter()
        ' Example: a parent of 800×600 and a surface of 400×300 give (200, 150). A surface 1000
        ' wide in an 800-wide parent gets X = -100. CInt rounds halves to even, so 400.5 - 200
        ' gives 200.
        Me.Location = New Point(CInt(Me.ParentControl.Size.Width / 2 - Me.Width / 2), CInt(Me.ParentControl.Size.Height / 2 - Me.Height / 2))
    End Sub

    Private Sub Resized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize, ParentControl.Resize
        Me.Refresh()
    End Sub

    Private Sub Surface_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ParentChanged
        ' Parent is Nothing after removal; DoScrollbars then does nothing.
        Me.ParentControl = Me.Parent
        Me.DoScrollbars()
    End Sub

    Private Sub DoScrollbars()
        Dim Scroll As Boolean = False
        If Me.ParentControl IsNot Nothing AndAlso TypeOf Me.ParentControl Is ScrollableControl Then

            Select Case Me.MagnificationMode
                Case MagnificationModes.Custom, MagnificationModes.WorkspaceWidth
                    Scroll = True
            End Select

            ' Other modes set AutoScroll to False explicitly, so switching away from a scrolling
            ' mode removes the scrollbars.
            CType(Me.ParentControl, ScrollableControl).AutoScroll = Scroll
        End If
    End Sub

    Public Overrides Sub Refresh()
        ' Repositioning first means the repaint uses the new size and location.
        Me.Reposition()
        MyBase.Refresh()
    End Sub
#End Region


End Class
