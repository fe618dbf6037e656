''' <summary>
''' A command bar of a command: a form created from CommandDefinition.DialogTypes like a dialog.
''' CommandHandler.CommandBar names this type.
''' </summary>
Friend Class CommandBar
    Inherits System.Windows.Forms.Form
End Class
