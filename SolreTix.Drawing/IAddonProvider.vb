''' <summary>
''' Names an add-on library and lists the toolbox item types it supplies.
''' </summary>
Public Interface IAddonProvider

    ReadOnly Property Name() As String

    ReadOnly Property Description() As String

    ReadOnly Property ToolboxItems() As Type()

End Interface
