' Runs one export in a fixed order. The parser reads the input items, then the formatter is
' initialised from the output options and the parser. Node output is written next, and BOM output
' follows when the parser found assembly elements. Finally the formatter finalises the output.
' Failures are reported through ErrorText, the log and message boxes rather than by exceptions
' raised here.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.Framework
Imports VALRETIA.SolidEdge


Public Class TransferHandler
    Private logger As log4net.ILog
    Private _InParser As Framework.Interfaces.ITransferInputParser
    Private _OutConfig As Framework.Interfaces.ITransferOutputOptions
    Private _OutFomatter As Framework.Interfaces.ITransferOutputFormatter
    Private _ErrorText As String

    Public Sub New()
        ' The logger is named after the declaring type.
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        ErrorText = ""
    End Sub

    Public Property ErrorText As String
        Get
            Return _ErrorText
        End Get
        Set(value As String)
            _ErrorText = value
        End Set
    End Property


    ''' <summary>
    ''' Returns True only when node and BOM writing and finalizing all succeed. Every other path leaves the
    ''' default False and reports the reason in ErrorText, the log or a message box.
    ''' </summary>
    Public Function DoTransfer(ByVal Parser As Framework.Interfaces.ITransferInputParser,
                               ByVal OutputConfig As Framework.Interfaces.ITransferOutputOptions,
                               ByVal Formatter As Framework.Interfaces.ITransferOutputFormatter) As Boolean

        logger.Info("Start Transfer")
        _InParser = Parser
        _OutConfig = OutputConfig
        _OutFomatter = Formatter

        logger.Info("Start read input information ")

        If _InParser.ReadInputItems Then

            logger.Debug("Got input information, prepare output information ")
            Dim ResultOK As Boolean
            Dim ReadNext = MsgBoxResult.Yes

            ' Parser warnings do not stop the export on their own: the user sees them, and only
            ' Yes continues; with no warnings ReadNext stays Yes.
            If _InParser.ErrText <> "" Then
                ReadNext = MsgBox(_InParser.ErrText & vbCrLf & vbCrLf & _
                                   VALRETIATool.MyNls.GetNLString("Parse.UserYesNo", 0),
                                  MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Export ERP")

            End If
            If ReadNext = MsgBoxResult.Yes Then
                ' Clearing the accepted warnings means any later parser ErrText comes from node or
                ' BOM writing.
                _InParser.ErrText = ""
                If _OutFomatter.InitOutput(_OutConfig, _InParser) Then
                    logger.Debug("output information ready, write output file(s)")

                    ' A node failure is recorded but does not skip BOM writing; the formatter's
                    ' error text takes priority over the parser's.
                    Dim NodesOK As Boolean = _OutFomatter.WriteNodes(_InParser.TConfig, _InParser)

                    If NodesOK Then
                        logger.Debug("Write output of node file(s) ready")
                    Else
                        If _OutFomatter.ErrText <> "" Then
                            ErrorText = _OutFomatter.ErrText
                        ElseIf _InParser.ErrText <> "" Then
                            ErrorText = _InParser.ErrText
                        End If

                    End If

                    ' With no unique assembly elements there is no BOM to write, and that step
                    ' counts as successful.
                    If _InParser.UniqueAsmElementList.Count > 0 Then
                        ResultOK = _OutFomatter.WriteBom(_InParser.TConfig, _InParser)
                        If ResultOK Then
                            logger.Debug("Write output of BOM file(s) ready")
                        Else
                            If _OutFomatter.ErrText <> "" Then
                                ErrorText = _OutFomatter.ErrText
                            ElseIf _InParser.ErrText <> "" Then
                                ErrorText = _InParser.ErrText
                            End If

                        End If

                    Else
                        ResultOK = True
                        logger.Debug("No BOM Elements found")

                    End If

                    ' Finalizing runs only after both steps succeed; if either failed, control
                    ' falls through to the end with the result still False.
                    If NodesOK And ResultOK Then

                        If _OutFomatter.FinalizeOuput() Then
                            DoTransfer = True
                        Else
                            ErrorText = _OutFomatter.ErrText
                        End If
                        Exit Function

                    End If


                Else
                    logger.Error(_OutFomatter.ErrText)
                    ErrorText = _OutFomatter.ErrText
                    MsgBox(_OutFomatter.ErrText, MsgBoxStyle.Exclamation, "Export ERP")

                End If

            Else
                ' Declining sets no ErrorText here and discards the parser's warning text.
                logger.Error("Input Errors, user aborted writing to ERP files.")
                _InParser.ErrText = ""

            End If


        Else
            logger.Error("Error while reading data, no files created.")
            ErrorText = _InParser.ErrText
        End If

        logger.Info("End Transfer")


    End Function

End Class
