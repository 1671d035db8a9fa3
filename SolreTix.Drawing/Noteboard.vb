Imports System.Runtime.Serialization
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>Contains all <see>Notepage</see>s that belong to a <see>Obdalor.Drawing.Workspace</see>.
''' </summary>
''' <remarks>An advanced project has a Noteboard for each Workspace. At minimum, you might want to have a <see cref="Name">Name</see>.</remarks>
<Serializable()> Public Class Noteboard : Implements ISerializable
#Region " New "
    ''' <summary>
    ''' Pages and Name start empty, and AssociateWithWorkspace stays Nothing until set.
    ''' </summary>
    Public Sub New()
        _Pages = New NotebookPages
        _Name = New MultipleInput
    End Sub
#Region " Deserializing Constructor "
    ''' <summary>
    ''' The three keys must match the ones used in GetObjectData.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        _Name = info.GetValue("Name", GetType(MultipleInput))
        _Pages = info.GetValue("Pages", GetType(NotebookPages))
        _AssociateWithWorkspace = info.GetValue("Associate", GetType(Workspace))
    End Sub
#End Region
#End Region
#Region " Properties "
    ''' <value>The <b>Workspace</b> that the <b>Noteboard</b> belongs to.
    ''' <see cref="Obdalor.Drawing.Project.Workspaces"/>
    ''' <see cref="Obdalor.Drawing.Workspace"/></value>
    ''' <example>This sample shows how to get the first <b>Noteboard</b> in the <see cref="Notebook"/> for the current <see cref="Project">Project</see>'s first <see cref="Obdalor.Drawing.Workspace"/>.
    ''' <code>
    ''' Dim MyNoteboards As List(Of Noteboard)
    ''' Dim MyNoteboard As Noteboard
    ''' Dim MyProject As Obdalor.Project
    ''' Dim TargetWorkspace As Obdalor.Drawing.Workspace = MyProject.Workspaces(0)
    ''' For Each Noteboard As Noteboard In MyNoteboards
    '''     If Noteboard.Workspace Is TargetWorkspace Then    'Is the Noteboard associated with the TargetWorkspace?
    '''         MyNoteboard = Noteboard
    '''         Exit For
    '''     End If
    ''' Next
    ''' TextBox1.Text = MyNoteboard.Pages(0).Name.Text</code></example>
    Public Property AssociateWithWorkspace() As Workspace
        Get
            Return _AssociateWithWorkspace
        End Get
        Set(ByVal value As Workspace)
            ' Lookup in Noteboards compares this reference with Is, so it has to be the same
            ' Workspace object, not an equal one.
            _AssociateWithWorkspace = value
        End Set
    End Property
    Private _AssociateWithWorkspace As Workspace
    ''' <summary>Identifies a Noteboard.</summary>
    ReadOnly Property Name() As MultipleInput
        Get
            Return _Name
        End Get
    End Property
    Private _Name As MultipleInput
    ReadOnly Property Pages() As NotebookPages
        Get
            Return _Pages
        End Get
    End Property
    Private _Pages As NotebookPages
#End Region
#Region " Methods "
#Region " Serializer "
    Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Name", _Name, GetType(MultipleInput))
        info.AddValue("Pages", _Pages, GetType(NotebookPages))
        ' Stores the Workspace object itself, so it is serialized with the noteboard rather
        ' than as an index or name. A Nothing association is written and read back as Nothing.
        info.AddValue("Associate", _AssociateWithWorkspace, GetType(Workspace))
    End Sub
#End Region
#End Region
End Class
