''' <summary>
''' What ToolCommands.GetActivation and GetUpdatedUICommand report for a command: 1 shows it
''' enabled (as the other tools report), 0 greyed out, -1 hides it (commands locked).
''' </summary>
Friend Enum CmdStatus
    NotVisible = -1
    Disabled = 0
    Enabled = 1
End Enum

''' <summary>
''' The tool's commands by index into ToolCommands.CommandInfos.
''' </summary>
Friend Enum CmdInfo
    ExportERP = ToolBase.CommandId.ExpToFiles
End Enum
