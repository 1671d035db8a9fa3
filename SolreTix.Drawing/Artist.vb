''' <summary>All core project capabilities and drawing tools accessable from a single API.</summary>
Public Class Artist
    ''' <summary>
    ''' Passes Nothing as the attached control, so the Project is built without a control.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub
    ''' <summary>
    ''' Creates the project first, with the given control, then empty Addons and ToolboxItems
    ''' collections, which stay empty until LoadTools fills them.
    ''' </summary>
    Public Sub New(ByVal AttachedControl As Control)
        _Project = New Project(AttachedControl)
        _Addons = New Addons
        _ToolboxItems = New ToolboxItems
    End Sub
    Private _Project As Project
    ReadOnly Property Project() As Project
        Get
            Return _Project
        End Get
    End Property
    Private _Addons As Addons
    ReadOnly Property Addons() As Addons
        Get
            Return _Addons
        End Get
    End Property
    Private _ToolboxItems As ToolboxItems
    ReadOnly Property ToolboxItems() As ToolboxItems
        Get
            Return _ToolboxItems
        End Get
    End Property
    ''' <summary>
    ''' Loads the directory's add-ons into Addons, then walks the whole Addons collection from 0 to
    ''' Count - 1 and adds a toolbox item for each one. Each item is bound to this Artist's Project.
    ''' The walk covers add-ons loaded by earlier calls as well as the new ones.
    ''' </summary>
    Sub LoadTools(ByVal Directory As String)
        Me.Addons.LoadDirectory(Directory)
        For Entry As Integer = 0 To Me.Addons.Count - 1
            Me.ToolboxItems.Add(Me.Addons(Entry), Me.Project)
        Next
    End Sub
    ''' <summary>
    ''' The project is reset first and refreshed afterwards, so the refresh shows the emptied
    ''' project.
    ''' </summary>
    Public Sub NewProject()
        Me.Project.Reset()
        Me.Project.Refresh(False)
    End Sub
    Public Sub SaveProject(ByVal Filename As String)
        Me.Project.Save(Filename)
    End Sub
    ''' <summary>
    ''' Saves under the project's current Filename rather than asking for a new name.
    ''' </summary>
    Public Sub SaveProject()
        Me.Project.Save(Me.Project.Filename)
    End Sub
    ''' <summary>
    ''' Passes the loaded Addons to Project.Open along with the file name.
    ''' </summary>
    Public Sub OpenProject(ByVal Filename As String)
        Me.Project.Open(Filename, Me.Addons)
    End Sub
    ''' <summary>
    ''' Same as the file overload, but the project is read from an in-memory byte array.
    ''' </summary>
    Public Sub OpenProject(ByVal Data() As Byte)
        Me.Project.Open(Data, Me.Addons)
    End Sub
    ''' <summary>
    ''' Shows the save dialog and returns on any result other than OK. With multiframe on, writes
    ''' one file named from the project name and workspace count: for a project "Sketch" with 3
    ''' workspaces saved as TIFF, the file is "Sketch (3).tif". Without multiframe, writes one file
    ''' per workspace, named after that workspace.
    ''' </summary>
    Public Sub SaveACopy()
        'Initialize some variables
        Dim Dialog As SaveACopyDialog = SaveACopyDialog.Show(Me.Project)
        Dim Codec As System.Drawing.Imaging.ImageCodecInfo
        Dim EParams As System.Drawing.Imaging.EncoderParameters
        Dim ImageFormat As Artist.FileFormatInformation
        'The dialog will check all values that it returns, so we don't need to check here.
        If Dialog.DialogResult <> DialogResult.OK Then Exit Sub
        'These are the property for the next statement.
        Dim Workspaces As Workspaces = Dialog.SelectedWorkspaces
        ' The chosen format supplies both the encoder lookup Guid and the DefaultExtension used in
        ' every file name below.
        ImageFormat = Dialog.SelectedImageFormat
        'Get a copy of the first bitmap
        Dim CopyWorkspace As Bitmap = Workspaces(0).CreateCopy
        'Setup the Multiframe settings.
        If Dialog.UseMultiframe = True Then
            ' Searches the installed GDI+ encoders for the one whose FormatID matches the chosen
            ' ImageFormat's Guid; the two are compared as strings. The loop exits early, so Codec
            ' holds the matching encoder.
            For Each Codec In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders
                If Codec.FormatID.ToString = ImageFormat.ImageFormat.Guid.ToString Then Exit For
            Next
            ' One parameter slot is enough: only the SaveFlag is set, and it is replaced
            ' between the first frame, the rest and the closing flush.
            EParams = New System.Drawing.Imaging.EncoderParameters(1)
        End If
        ' Workspaces(0) was already copied into CopyWorkspace before the loop, so entry 0 reuses
        ' that bitmap instead of making another copy.
        For Entry As Integer = 0 To Workspaces.Count - 1
            If Dialog.UseMultiframe = True Then 'If the user wants multiframe
                ' The first frame opens the file with the MultiFrame flag. The flag is then
                ' switched to FrameDimensionPage, so every later SaveAdd appends a page to that
                ' file.
                If Entry = 0 Then 'Is this the first frame?
                    'Set the encoder to save the first frame...
                    EParams.Param(0) = New System.Drawing.Imaging.EncoderParameter( _
                        System.Drawing.Imaging.Encoder.SaveFlag, System.Drawing.Imaging.EncoderValue.MultiFrame)
                    'Save the first frame...
                    CopyWorkspace.Save(IO.Path.Combine(Dialog.SelectedFolder, Me.Project.Name & " (" & Workspaces.Count & ")." & ImageFormat.DefaultExtension), Codec, EParams)
                    'Set the encoder to add the next frame...
                    EParams.Param(0) = New System.Drawing.Imaging.EncoderParameter( _
                        System.Drawing.Imaging.Encoder.SaveFlag, System.Drawing.Imaging.EncoderValue.FrameDimensionPage)
                Else 'We are adding the frame.
                    'Add the frame to the image.
                    Dim Frame As Bitmap = Workspaces(Entry).CreateCopy
                    ' Appends this frame as a new page through the bitmap that opened the file.
                    ' The frame copy is disposed right after, because the encoder has already
                    ' written it.
                    CopyWorkspace.SaveAdd(Frame, EParams)
                    Frame.Dispose()
                End If
            Else 'The user wants the file saved without multiframe.
                'Check if we are on the first frame, because it was already created
                If Entry > 0 Then CopyWorkspace.Dispose() : CopyWorkspace = Workspaces(Entry).CreateCopy
                'Save the file
                CopyWorkspace.Save(IO.Path.Combine(Dialog.SelectedFolder, Workspaces(Entry).Name & "." & ImageFormat.DefaultExtension), ImageFormat.ImageFormat)
            End If
        Next
        ' The multiframe file stays open after the loop until the Flush flag is sent through the
        ' same first bitmap.
        If Dialog.UseMultiframe = True Then
            ' A flush after the last frame finishes the multi-page file and closes it.
            EParams.Param(0) = New System.Drawing.Imaging.EncoderParameter( _
                System.Drawing.Imaging.Encoder.SaveFlag, System.Drawing.Imaging.EncoderValue.Flush)
            Try
                ' SaveAdd with only the parameters, and no image, sends the Flush to the file
                ' opened by the first Save.
                CopyWorkspace.SaveAdd(EParams)
            Catch ex As NotImplementedException
                'Mono's GDI+ writes the file whole on each save and has no flush
            End Try
        End If
        ' Releases the last copy. In multiframe mode this is the bitmap that held the file open.
        CopyWorkspace.Dispose()
    End Sub
    ''' <summary>
    ''' Appends a new Workspace created for this project to the end of the list.
    ''' </summary>
    Public Sub AddWorkspace()
        Me.Project.Workspaces.Add(New Workspace(Me.Project))
    End Sub
    ''' <summary>
    ''' After removal the selection is reset to the first workspace, so the index can't point past
    ''' the shortened list. For example, with 3 workspaces and index 2 selected, removal leaves 2
    ''' workspaces and index 0.
    ''' </summary>
    Public Sub RemoveWorkspace()
        Me.Project.Workspaces.Remove(Me.Project.SelectedWorkspace)
        Me.Project.SelectedWorkspaceIndex = 0
    End Sub
    Public Sub NextWorkspace()
        ' Stops at the last workspace and never wraps around to the first.
        If Me.Project.SelectedWorkspaceIndex < Me.Project.Workspaces.Count - 1 Then Me.Project.SelectedWorkspaceIndex += 1
    End Sub
    Public Sub PreviousWorkspace()
        ' Stops at index 0 and never wraps around to the last.
        If Me.Project.SelectedWorkspaceIndex > 0 Then Me.Project.SelectedWorkspaceIndex -= 1
    End Sub
    ''' <summary>
    ''' Moves the selected workspace by removing and reinserting it one slot lower, and the
    ''' selection follows it. For example, in [A,B,C] with C selected (2): removing C gives [A,B],
    ''' inserting at 1 gives [A,C,B], and the selection becomes 1.
    ''' </summary>
    Public Sub MoveWorkspaceLeft()
        If Me.Project.SelectedWorkspaceIndex > 0 Then
            Dim NewIndex As Integer = Me.Project.SelectedWorkspaceIndex - 1
            ' The workspace is captured before RemoveAt, while the selected index still points at
            ' it.
            Dim Workspace As Workspace = Me.Project.SelectedWorkspace
            Me.Project.Workspaces.RemoveAt(Me.Project.SelectedWorkspaceIndex)
            Me.Project.Workspaces.Insert(NewIndex, Workspace)
            Me.Project.SelectedWorkspaceIndex = NewIndex
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the left move. In [A,B,C] with A selected (0): removing A gives [B,C], inserting
    ''' at 1 gives [B,A,C], and the selection becomes 1.
    ''' </summary>
    Public Sub MoveWorkspaceRight()
        If Me.Project.SelectedWorkspaceIndex < Me.Project.Workspaces.Count - 1 Then
            Dim NewIndex As Integer = Me.Project.SelectedWorkspaceIndex + 1
            Dim Workspace As Workspace = Me.Project.SelectedWorkspace
            Me.Project.Workspaces.RemoveAt(Me.Project.SelectedWorkspaceIndex)
            Me.Project.Workspaces.Insert(NewIndex, Workspace)
            Me.Project.SelectedWorkspaceIndex = NewIndex
        End If
    End Sub
    ''' <summary>
    ''' Shows a 1-based position; index 1 of 3 workspaces gives "2 of 3". The setter discards the
    ''' value.
    ''' </summary>
    Public Property WorkspacePosition() As String
        Get
            Return CStr(Me.Project.SelectedWorkspaceIndex + 1) & " of " & CStr(Me.Project.Workspaces.Count)
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
#Region " File Formats "
    Public Structure FileFormatInformation
        Public Acronym As String
        Public Name As String
        Public DefaultExtension As String
        ''' <summary>
        ''' When no list was set, returns a new one-element array holding DefaultExtension; for GIF
        ''' this gives {"gif"}.
        ''' </summary>
        Property AcceptableExtensions() As String()
            Get
                If _AcceptableExtensions IsNot Nothing Then Return _AcceptableExtensions
                Dim DefaultExt(0) As String
                DefaultExt(0) = DefaultExtension
                Return DefaultExt
            End Get
            Set(ByVal Value As String())
                _AcceptableExtensions = Value
            End Set
        End Property
        Private _AcceptableExtensions() As String
        Public Description As String
        ''' <summary>
        ''' Among the built-in formats, only TIFF sets Default to True.
        ''' </summary>
        Public [Default] As Boolean
        ''' <summary>
        ''' Among the built-in formats, only TIFF sets SupportsMultipleFrames to True; the others
        ''' keep the structure's default of False.
        ''' </summary>
        Public SupportsMultipleFrames As Boolean
        Public ImageFormat As System.Drawing.Imaging.ImageFormat
    End Structure
    ''' <summary>
    ''' Builds a new five-entry array on every call: TIFF, JPEG, GIF, PNG and BMP at indexes 0 to 4.
    ''' Because the array is new each time, a caller that edits it changes nothing for other
    ''' callers.
    ''' </summary>
    Public Shared ReadOnly Property ImageFileFormats() As FileFormatInformation()
        Get
            ' In VB the bound 4 is the upper index, which gives 5 elements.
            Dim Informations(4) As Artist.FileFormatInformation
            Dim TIFF As Integer = 0
            Informations(TIFF).Name = "Tagged Image File Format" : Informations(TIFF).Acronym = "TIFF"
            Informations(TIFF).DefaultExtension = "tif" : Informations(TIFF).AcceptableExtensions = New String() {"tif", "tiff"}
            Informations(TIFF).Default = True : Informations(TIFF).SupportsMultipleFrames = True
            Informations(TIFF).ImageFormat = Imaging.ImageFormat.Tiff : Informations(TIFF).Description = ""
            Dim JPEG As Integer = 1
            Informations(JPEG).Name = "Joint Picture Experts Group" : Informations(JPEG).Acronym = "JPEG" : Informations(JPEG).DefaultExtension = "jpg"
            Informations(JPEG).AcceptableExtensions = New String() {"jpg", "jpeg"}
            Informations(JPEG).ImageFormat = Imaging.ImageFormat.Jpeg : Informations(JPEG).Description = ""
            Dim GIF As Integer = 2
            Informations(GIF).Name = "Graphic Interchange Format" : Informations(GIF).Acronym = "GIF" : Informations(GIF).DefaultExtension = "gif"
            ' GIF, PNG and BMP leave AcceptableExtensions unset, so each falls back to its
            ' DefaultExtension alone.
            Informations(GIF).ImageFormat = Imaging.ImageFormat.Gif : Informations(GIF).Description = ""
            Dim PNG As Integer = 3
            Informations(PNG).Name = "Portable Network Graphics" : Informations(PNG).Acronym = "PNG" : Informations(PNG).DefaultExtension = "png"
            Informations(PNG).ImageFormat = Imaging.ImageFormat.Png : Informations(PNG).Description = ""
            Dim BMP As Integer = 4
            Informations(BMP).Name = "Bitmap Image" : Informations(BMP).Acronym = "BMP" : Informations(BMP).DefaultExtension = "bmp"
            Informations(BMP).ImageFormat = Imaging.ImageFormat.Bmp : Informations(BMP).Description = ""

            Return Informations
        End Get
    End Property
#End Region
End Class
