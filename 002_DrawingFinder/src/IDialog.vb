Friend Interface IDialog

  Class DialogDisplayInformation
    Friend Property Left As Integer
    Friend Property Top As Integer
    Friend Property Width As Integer
    Friend Property Height As Integer
    ''' <summary>
    ''' Both flags start False, so a new instance is not floating and does not disable bringing the
    ''' form to the top.
    ''' </summary>
    Friend Property DialogFloating() As Boolean = False
    Friend Property DisableFormToTop() As Boolean = False
  End Class

  Sub SetDialogInfo(ByVal CHandler As CommandHandler, ByVal DInfo As DialogDisplayInformation)
  Function GetDialogInfo(ByVal CHandler As CommandHandler) As DialogDisplayInformation
  Sub UpdateFormDisplay()

End Interface
