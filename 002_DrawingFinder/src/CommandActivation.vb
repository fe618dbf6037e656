''' <summary>
''' What ToolCommands.GetActivation reports for a command (as GetUpdatedUICommand returns it):
''' ActivateCommand shows the command enabled.
''' </summary>
Friend Enum CommandActivation
    ActivateCommand = 1
End Enum
