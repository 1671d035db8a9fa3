''' <summary>A class that all <b>Obdalor</b> tools should inherit from.</summary>
''' <remarks>Uses the Undo/Redo system, Layer system, Object system, Project system, etc. Basically everything in the SollerenWriting engine all in one place.</remarks>
Public MustInherit Class DrawingTool : Inherits ToolboxItem
#Region " New "
    ''' <summary>Initializes a tool and attaches it to the specified Project.</summary>
    ''' <param name="Project">The <see>Project</see> that the tool's items will be referenced to.</param>
    Protected Sub New(ByVal Project As Project)
        MyBase.New(Project)
    End Sub
#End Region
#Region " Methods "
#Region " HierarchyCrap "
    ''' <param name="Layer">The <see>Layer</see> to add to the layer stack.</param>
    Protected Sub CreateLayer(ByVal Layer As Layer)
        ' The layer goes into its own Workspace's layer stack, which need not be the selected
        ' one, so Layer.Workspace must be set. The project is refreshed afterwards.
        Layer.Workspace.Layers.Add(Layer)
        Me.Project.Refresh(False)
    End Sub
#End Region
#End Region
End Class
