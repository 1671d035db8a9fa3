' Lets a toolbox item hand out its own Infragistics toolbars manager.
Imports Infragistics.Win.UltraWinToolbars

Public Interface IToolbarsProvider
    ReadOnly Property ToolbarsManager() As UltraToolbarsManager
End Interface
