''' <summary>
''' Chooses the NLS message key that describes the current data management mode: built-in, logged in
''' to Teamcenter, offline because the user is not logged in, or no management for any other mode
''' value. It returns the localized text for that key.
''' </summary>
Module ToolHelper

  Public Function GetConnectMessage(ByVal _ManagedMode As ModelInfoFactory.EManagedMode, ByVal _TCConnection As SE_Teamcenter.ETCMode, ByVal _NLS As VALRETIA.Framework.Text.NLS) As String
    Dim ConnectMessage As String = ""
    Dim NLSIndex As Integer

    Select Case _ManagedMode
      Case ModelInfoFactory.EManagedMode.BuildIn
        ConnectMessage = _NLS.GetNLString("Cmd1.MessageBiDM", NLSIndex)
      Case ModelInfoFactory.EManagedMode.TeamcenterLoggedIn
        ConnectMessage = _NLS.GetNLString("Cmd1.MessageTC", NLSIndex)
      Case ModelInfoFactory.EManagedMode.TeamcenterOffline
        ConnectMessage = _NLS.GetNLString("Cmd1.MessageUserNotLoggedIn", NLSIndex)
      Case Else
        ConnectMessage = _NLS.GetNLString("Cmd1.MessageNoManagement", NLSIndex)
    End Select

    Return ConnectMessage
  End Function
End Module
