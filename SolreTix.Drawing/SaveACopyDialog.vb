' A modal dialog where the user picks which workspaces of a project to copy, an image format and a
' target folder. Show loads the project's thumbnails, preselects its current workspace and blocks
' until the dialog closes, after which the caller reads the public properties. The format combo is
' filled in the order of Artist.ImageFileFormats, so its index points straight into that list.
' Save rejects an empty selection and closes with OK only once a folder is chosen.
Imports Infragistics.Win.UltraWinEditors

Partial Public Class SaveACopyDialog
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The dialog is returned whatever the user did, so callers must check its DialogResult before
    ''' using the selections.
    ''' </summary>
    Public Shared Function Show(ByVal Project As Project) As SaveACopyDialog
        Dim Dialog As New SaveACopyDialog()

        Dialog.Workspaces.DisplayProject = Project
        Dialog.Workspaces.SelectWorkspaceThumbnail(Project.SelectedWorkspace, True)
        Dialog.ShowDialog()
        Return Dialog

    End Function


    Public ReadOnly Property SelectedWorkspaces() As Workspaces
        Get

            ' A new list is built on each read, mirroring the current checked state of the
            ' thumbnails.
            Dim Created As New Workspaces()
            Dim Index As Integer
            For Index = 0 To Me.Workspaces.Thumbnails.Count - 1
                If Me.Workspaces.Thumbnails(Index).Selected Then
                    ' Added as a plain list entry: Workspaces.Add would also add a noteboard to the
                    ' project's notebook on every read.
                    CType(Created, ArrayList).Add(Me.Workspaces.Thumbnails(Index).Workspace)
                End If
            Next Index
            Return Created

        End Get
    End Property


    Public SelectedFolder As String


    Public ReadOnly Property SelectedImageFormat() As Artist.FileFormatInformation
        Get
            Return Artist.ImageFileFormats(Me.comboFormats.SelectedIndex)
        End Get
    End Property


    Public ReadOnly Property UseMultiframe() As Boolean
        Get
            ' Option 0 means multiframe; option 1 is single frame.
            Return Me.optionMultipage.CheckedIndex = 0
        End Get
    End Property


    Private FormatGroupBoxBottomDistance As Integer


    Public Sub New()
        MyBase.New()

        InitializeComponent()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        ' Taken after InitializeComponent, so it is the designer's gap between the group box's
        ' client bottom and the form's bottom, kept when resizing later.
        Me.FormatGroupBoxBottomDistance = Me.Height - Me.expandFormat.ClientRectangle.Bottom

        Dim Format As Artist.FileFormatInformation
        Dim Text As String

        For Each Format In Artist.ImageFileFormats
            Text = Format.Acronym + " Image"
            If Format.Default Then Text += " (recommended)"
            Me.comboFormats.Items.Add(Text)
        Next

        ' Selecting the first entry lets the change handler set up the multipage option for that
        ' format.
        Me.comboFormats.SelectedIndex = 0

    End Sub


    Private Sub buttonSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSelectAll.Click
        Me.Workspaces.SelectAll()
    End Sub

    Private Sub buttonDeselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDeselectAll.Click
        Me.Workspaces.DeselectAll()
    End Sub

    Private Sub buttonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSave.Click

        If Me.SelectedWorkspaces.Count = 0 Then
            CoolMessageBox.ShowOKDialog("There are no workspaces selected.", _
                "You must check at least one workspace to save a copy.", "OK")
            Exit Sub
        End If

        ' The dialog is disposed below whether or not a folder was picked.
        Dim Dialog As New FolderBrowserDialog()

        If Dialog.ShowDialog() = DialogResult.OK Then
            Me.SelectedFolder = Dialog.SelectedPath
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
        Dialog.Dispose()

    End Sub

    Private Sub expandFormat_ExpandedStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles expandFormat.ExpandedStateChanged

        ' Anchoring to the top-left while the height changes keeps both controls from stretching
        ' or moving. With a 20-pixel gap and a client bottom of 300, the form becomes 320 high,
        ' and the normal anchors are then restored.
        Me.Workspaces.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Me.expandFormat.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Me.Height = Me.expandFormat.ClientRectangle.Bottom + Me.FormatGroupBoxBottomDistance
        Me.Workspaces.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        Me.expandFormat.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right

    End Sub

    Private Sub comboFormats_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboFormats.SelectedIndexChanged

        Me.optionMultipage.Enabled = Artist.ImageFileFormats(Me.comboFormats.SelectedIndex).SupportsMultipleFrames
        ' Formats without multiframe support are forced to option 1, so UseMultiframe reads False.
        If Me.optionMultipage.Enabled Then Me.optionMultipage.CheckedIndex = 0 Else Me.optionMultipage.CheckedIndex = 1

    End Sub

End Class
