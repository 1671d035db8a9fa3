''' <summary>
''' A surface showing the selected workspace, a browser of all workspaces, and the line tool.
''' The project is kept in the TIFF file named on the command line: opened at start when it
''' exists, saved and opened again with the button.
''' </summary>
Public Class Program : Inherits Form
    Private ReadOnly Surface As New Surface
    Private ReadOnly Browser As New WorkspaceBrowser
    Private ReadOnly File As String

    Public Sub New(ByVal File As String)
        Me.File = File
        Text = "SolreTix.Drawing example - " & IO.Path.GetFileName(File)
        ClientSize = New Size(840, 544)
        Dim Page As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.Gray}
        Page.Controls.Add(Surface)
        Browser.Dock = DockStyle.Left
        Browser.Width = 160
        Browser.ThumbnailSize = New Size(128, 96)
        Dim SaveButton As New Button With {.Dock = DockStyle.Top, .Text = "Save to " & IO.Path.GetFileName(File) & " and open it again"}
        Controls.Add(Page)
        Controls.Add(Browser)
        Controls.Add(SaveButton)

        Dim Artist As Artist = Surface.Artist
        ' The line layers saved in the project come from this program, its add-on.
        Artist.Addons.Add(GetType(LineTool).Assembly)
        If IO.File.Exists(File) Then
            Artist.OpenProject(File)
        Else
            Artist.AddWorkspace()
            Artist.AddWorkspace()
            Artist.Project.Workspaces(1).BackgroundStyle = Workspace.BackgroundStyles.Lined
        End If
        Artist.Project.Tool = New LineTool(Artist.Project)
        Surface.MagnificationMode = Surface.MagnificationModes.Custom
        Browser.DisplayProject = Artist.Project
        AddHandler Artist.Project.MouseUp, Sub(e) Browser.CreateThumbnailInfo(True, True)
        AddHandler Browser.SelectedThumbnailChanged,
            Sub(Thumbnail)
                If Thumbnail.Selected Then Artist.Project.SelectedWorkspaceIndex = Artist.Project.Workspaces.IndexOf(Thumbnail.Workspace)
            End Sub
        AddHandler SaveButton.Click,
            Sub()
                Artist.SaveProject(File)
                Artist.OpenProject(File)
                Browser.DisplayProject = Artist.Project
            End Sub
    End Sub

    <STAThread()>
    Public Shared Sub Main(ByVal Args As String())
        Application.Run(New Program(If(Args.Length > 0, Args(0), "Drawing.tif")))
    End Sub
End Class
