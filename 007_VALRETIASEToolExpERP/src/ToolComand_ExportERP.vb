' Runs the ERP export as a single-pass command. InitStepDelegates registers SwitchToStep, which
' checks that global preferences were loaded and then dispatches on the active document type.
' Models are read by an SEModelParser configured from the global transfer options and written by
' TransferHandler through an OutputFormatter, using the global output options. Drafts are exported
' through the model linked to the first view of the active sheet. Results and errors are reported
' in message boxes.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.VALRETIA_SE

'Tool commands attached to the toolbar
Partial Class ToolComand_ExportERP
   'init the state machine delegates
   Public Shared Sub InitStepDelegates(ByVal StepController As CmdStepController)

      'For dialogs only
      StepController.DelSwitchFunction = AddressOf SwitchToStep


   End Sub

#Region "GUI Flow control"

   ''' <summary>
   ''' Any NewStep above zero does the whole export and returns Abort, so the step machine stops
   ''' after one pass; a step of zero or less returns Continue with nothing done. Active document
   ''' types other than assembly, part, sheet metal and draft are ignored without a message.
   ''' </summary>
   Public Shared Function SwitchToStep(ByVal StepController As CmdStepController, _
                     ByVal NewStep As Integer, ByVal AddStatusMessage As String) As CmdStepController.StateResult

      Dim retState As CmdStepController.StateResult = CmdStepController.StateResult.Continue
      Select Case NewStep

         Case Is > 0
            If Not MyOptions.HasGlobalPrefs Then
               MsgBox(MyNls.GetNLString("Preferences.NoPreferenceFile", 0) & vbCrLf & MyOptions.GlobalPrefsError)
            Else
               ' The same prompt is shown on the status bar while the export runs.
               StepController.UserPrompt = AddStatusMessage & MyNls.GetNLString("Parse.DoParse", 0)
               If SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
                  SetStatusBar(SEApplication, StepController.UserPrompt)
                  TransferSEModel(SEApplication.ActiveDocument)
               ElseIf SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Then
                  SetStatusBar(SEApplication, StepController.UserPrompt)
                  TransferSEModel(SEApplication.ActiveDocument)
               ElseIf SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
                  SetStatusBar(SEApplication, StepController.UserPrompt)
                  TransferSEModel(SEApplication.ActiveDocument)
               ElseIf SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
                  SetStatusBar(SEApplication, StepController.UserPrompt)
                  TransferSEDraft(SEApplication.ActiveDocument)
               End If
            End If
            retState = CmdStepController.StateResult.Abort

      End Select
      Return retState
   End Function

#End Region
   ''' <summary>
   ''' When the parser reports an error from the transfer options, nothing is read and the message
   ''' names the global preferences file. The shared OccElementInfo.GetOccDocuments flag is set
   ''' before the top element is built. Any other document type gets an empty OccElementInfo, which
   ''' is reported as an undefined top element when its model type is unknown.
   ''' </summary>
   Private Shared Sub TransferSEModel(ByVal Doc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
      SEModelParser.Locals = MyNls
      Dim XMLTReader As New SEModelParser(MyOptions.PrefsTransfer)
      XMLTReader.SkipNotToBOMElements = MyOptions.PrefsOutput.SkipElementsWithBOMExclude
      If XMLTReader.ErrText = "" Then
         Dim XMLTWriter As New OutputFormatter
         OccElementInfo.GetOccDocuments = True
         Dim SE As OccElementInfo = Nothing
         ' First: Get Top Document Element
         Select Case Doc.Type
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument
               SE = New OccElementInfo(CType(Doc, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument
               SE = New OccElementInfo(CType(Doc, SolidEdgePart_VALRETIA.PartDocument))
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument
               SE = New OccElementInfo(CType(Doc, SolidEdgePart_VALRETIA.SheetMetalDocument))
            Case Else
               SE = New OccElementInfo()
         End Select
         XMLTReader.TopElement = New SETransferElement(SE, XMLTReader.TConfig, XMLTReader.FormatProvider)
         If CType(XMLTReader.TopElement, SETransferElement).ModelType <> SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igUnknownDocument Then
            Dim Trhandler As New TransferHandler
            ' On success the optional ready message lists the top element's ID, the number of
            ' parsed elements and the number of unique assembly elements. On failure a message
            ' appears only when the parser left an error text.
            If Trhandler.DoTransfer(XMLTReader, MyOptions.PrefsOutput, XMLTWriter) Then
               If MyOptions.PrefsOutput.ShowReadyMessage Then _
                  MsgBox(MyNls.GetNLString("Output.TransferOK", 0, XMLTReader.TopElement.ID, XMLTReader.ElementList.Count.ToString, XMLTReader.UniqueAsmElementList.Count.ToString))
            Else
               If Not String.IsNullOrEmpty(XMLTReader.ErrText) Then _
                  MsgBox(MyNls.GetNLString("Output.TransferError", 0, XMLTReader.ErrText))
            End If
         Else
            MsgBox(MyNls.GetNLString("Output.ParserUndefinedTopElement", 0, XMLTReader.ErrText))
         End If
      Else
         MsgBox(MyNls.GetNLString("Preferences.Configuration", 0, MyOptions.GlobalPrefsFilename) & vbCrLf & XMLTReader.ErrText)
      End If

   End Sub
   ''' <summary>
   ''' Only the first drawing view of the active sheet is used. Any other error is shown in
   ''' a message; the COM references are released afterwards in reverse order of acquisition, also
   ''' after an error.
   ''' </summary>
   Private Shared Sub TransferSEDraft(ByVal Doc As SolidEdgeDraft_VALRETIA.DraftDocument)
      Dim SheetsOLeft As SolidEdgeDraft_VALRETIA.Sheet = Nothing
      Dim DVrs As SolidEdgeDraft_VALRETIA.DrawingViews = Nothing
      Dim DV As SolidEdgeDraft_VALRETIA.DrawingView = Nothing
      Dim MdlLink As SolidEdgeDraft_VALRETIA.ModelLink = Nothing
      Try
         SheetsOLeft = Doc.ActiveSheet
         DVrs = SheetsOLeft.DrawingViews
         If DVrs.Count > 0 Then
            ' The views collection is indexed from 1, so this is the first view.
            DV = DVrs.item(1)
            ' Reading ModelLink has its own handler, so a view without a usable model link leads
            ' to the no-model message rather than the generic error message.
            Try
               MdlLink = DV.ModelLink
            Catch ex As Exception
            End Try
            If MdlLink IsNot Nothing Then
               ' The draft is exported through its linked model document, so the output matches a
               ' direct export of that model.
               TransferSEModel(MdlLink.ModelDocument)
            Else
               MsgBox(MyNls.GetNLString("Parse.ErrNoModelInDraft", 0), MsgBoxStyle.Exclamation, MyNls.GetNLString("VALRETIATool.ToolName", 0))
            End If
         Else
            MsgBox(MyNls.GetNLString("Parse.ErrNoViewInDraft", 0), MsgBoxStyle.Exclamation, MyNls.GetNLString("VALRETIATool.ToolName", 0))
         End If
      Catch ex As Exception
         MsgBox(ex.Message, MsgBoxStyle.Exclamation, MyNls.GetNLString("VALRETIATool.ToolName", 0))
      End Try
      ReleaseCOM(MdlLink)
      ReleaseCOM(DV)
      ReleaseCOM(DVrs)
      ReleaseCOM(SheetsOLeft)
   End Sub



End Class
