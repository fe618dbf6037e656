Imports System.Runtime.InteropServices
Imports SolidEdgeConst = SolidEdgeFramework_VALRETIA.SolidEdgeConstants
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.SolidEdge
Imports VALRETIA.Framework

Partial Class ToolComand_ExportERP
    ' Left out (PLM_TRANSFER is never defined): these members need another transfer framework (SEFiles, a PLM transfer object, SEParser, TransferOutputFormatterXml, CmdStepListDef, CmdStepPar, VarValues) that is not part of the suite.
#If PLM_TRANSFER Then
    ''' <summary>
    ''' Shared step parameter wrapping GetERPFileName. It stays Nothing until InitStepDelegates
    ''' runs.
    ''' </summary>
    Private Shared _GetSaveFileName As CmdStepPar
    ''' <summary>
    ''' The delegate funtion to get the ERP output file full name
    ''' </summary>
    ''' <param name="Idx"></param>
    ''' <param name="CmdText"></param>
    ''' <param name="CmdList"></param>
    ''' <param name="VarVals"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Delegate Function GetSaveFileName(ByVal Idx As Integer, ByVal CmdText As String, _
                   ByVal CmdList As CmdStepListDef.tCmdStepParList, _
                   ByVal VarVals As Framework.VarValues) As String

    ''' <summary>
    ''' Shared step parameter wrapping Export_ERP. It is set together with _GetSaveFileName in
    ''' InitStepDelegates.
    ''' </summary>
    Private Shared _ExportERP As CmdStepPar
    ''' <summary>
    ''' The delegate funtion to export the ERP data
    ''' </summary>
    ''' <param name="Idx"></param>
    ''' <param name="CmdText"></param>
    ''' <param name="CmdList"></param>
    ''' <param name="VarVals"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Delegate Function ExportERP(ByVal Idx As Integer, ByVal CmdText As String, _
                   ByVal CmdList As CmdStepListDef.tCmdStepParList, _
                   ByVal VarVals As Framework.VarValues) As Boolean


    ''' <summary>
    ''' Registers both step functions as default parameters of the given controller. Call it
    ''' once per controller, before any step runs, because the shared fields are Nothing until
    ''' then.
    ''' </summary>
    Public Shared Sub InitStepDelegates(ByVal Controller As CmdStepController)
        _GetSaveFileName = New CmdStepPar(New GetSaveFileName(AddressOf GetERPFileName))
        Controller.AddDefaultPar(_GetSaveFileName)
        _ExportERP = New CmdStepPar(New ExportERP(AddressOf Export_ERP))
        Controller.AddDefaultPar(_ExportERP)
    End Sub

    ''' <summary>
    ''' Runs one export of the active document: it loads the PLM configuration, builds the
    ''' parser, the XML formatter and the output options, then hands them to TransferHandler. A
    ''' failed configuration load throws, and no file is written.
    ''' </summary>
    Private Shared Function Export_ERP(ByVal Idx As Integer, _
                             ByVal CmdText As String, _
                             ByVal CmdParList As CmdStepListDef.tCmdStepParList, _
                             ByVal VarVals As Framework.VarValues) As Boolean
        Dim SEFile As Framework.SEFiles.SEFiles
        Dim TransferObject As Framework.Interfaces
        Dim Parser As Framework.Interfaces.ITransferInputParser
        Dim Formatter As Framework.Interfaces.ITransferOutputFormatter
        Dim OutputOptions As Framework.Interfaces.ITransferOutputOptions
        Dim Transfer As VALRETIA.SETool.ExpERP.TransferHandler
        ' Release builds always use Backup. The value is cast to TransferTypes, so the two
        ' enums must keep matching numeric values.
        Dim TransJob As ToolDefs.TransferPurpose = ToolDefs.TransferPurpose.Backup
#If DEBUG Then
        ' Debug builds switch the purpose to Infa.
        TransJob = ToolDefs.TransferPurpose.Infa
#End If

        SEFile = New Framework.SEFiles.SEFiles()

        'create a PLM Transfer object to provide the transfer action
        TransferObject = New Framework.Interfaces(SEFile, CType(TransJob, Framework.Interfaces.TransferTypes), VALRETIATool.MyOptions)
        ' Project options are applied only after the PLM configuration has loaded into this
        ' transfer object.
        If TransferObject.GetPLMConfig(VALRETIATool.MyOptions.PLMProjectFile) Then
            VALRETIATool.MyOptions.SetProjectOptions(TransferObject)
        Else
            Throw New Exception("cannot create PLM Transfer object, maybe not binary compatible")
        End If

        ' The new item is initialised before the parser is built on the same transfer object.
        TransferObject.InitNewItem()


        'create parser to collect SE information  
        Parser = New VALRETIA.Framework.SETransferHelpers.SEParser(TransferObject)

        'create output formatter to generate XML files 
        Formatter = New VALRETIA.Framework.SETransferHelpers.TransferOutputFormatterXml()

        'create options container to specify the output information
        OutputOptions = New Framework.TransferOutputOptions()
        ' This uses the same function that is registered as a step parameter, so both paths
        ' produce the same output name.
        OutputOptions.FullOutFileName = GetERPFileName(Idx, CmdText, CmdParList, VarVals)

        Transfer = New VALRETIA.SETool.ExpERP.TransferHandler()
        Return Transfer.DoTransfer(Parser, OutputOptions, Formatter)
    End Function

    ''' <summary>
    ''' returns the full name of the file to be created 
    ''' </summary>
    ''' <param name="CmdText">Name of the parameter comand</param>
    ''' <param name="CmdList">List of all parameter commands</param>
    ''' <param name="VarVals">all variables of the surrounding command</param>
    ''' <returns></returns>
    Private Shared Function GetERPFileName(ByVal Idx As Integer, _
                                ByVal CmdText As String, _
                                ByVal CmdParList As CmdStepListDef.tCmdStepParList, _
                                ByVal VarVals As Framework.VarValues) As String
        ' Returns the output file name. The default is Log\CollectedData.xml below the add-in
        ' directory. If the private prefs directory exists and holds the last-name file, the
        ' first line of that file is used instead.
        Dim SaveFilName As String
        Dim NewFileName As String
        Dim XMLDirName As String

        Dim XmlFileName As String
        XMLDirName = ""
        SaveFilName = ToolBase.SEApplication.ActiveDocument.FullName

        NewFileName = ""
        XmlFileName = My.Application.Info.DirectoryPath & "\Log\CollectedData.xml"

        ' When a debugger is attached, the default file is deleted first, even if a stored
        ' name replaces it afterwards.
        If System.Diagnostics.Debugger.IsAttached Then
            If System.IO.File.Exists(XmlFileName) Then System.IO.File.Delete(XmlFileName)
        End If

        'get the path of the OutPutXML File
        If VALRETIATool.MyOptions.PrivatePrefsPath.Value <> "" Then
            ' With an empty prefs path, XMLDirName stays empty, Directory.Exists returns False
            ' and the default name is returned.
            XMLDirName = VALRETIATool.MyOptions.PrivatePrefsPath.Value
            NewFileName = XMLDirName & "\" & VALRETIATool.MyOptions.PrivatePrefsPath.Value & "-LastXMLOutFilename.txt"
        End If
        If System.IO.Directory.Exists(XMLDirName) Then
            'We now know the name of the ExpORD File see if it has changed.

            If System.IO.File.Exists(NewFileName) Then
                'read the OldName from the file.
                Using SR As System.IO.StreamReader = New System.IO.StreamReader(NewFileName)
                    ' Only the first line is read. An empty file makes ReadLine return
                    ' Nothing, and that Nothing is returned.
                    XmlFileName = SR.ReadLine()
                End Using
            End If
        End If
        Return XmlFileName
    End Function


#End If
End Class
