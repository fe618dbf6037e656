' Writes timestamped, indented lines to a text file, filtered by comparing a numeric level against
' a maximum. A set of stacks of module names and levels lets nested code enter and leave logging
' scopes. StartLog resets that state and rewrites the file with a header, and each WriteLog then
' reopens the file for append, writes one line and closes it. IndentLog pushes the current module,
' level and enter level onto three stacks, and UnindentLog pops them together. Set LoggingMethod
' before LoggingFilename, because changing the method clears the file name, and set the name and
' LoggingLevelMax before calling StartLog.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections


Namespace IO
   ''' <summary>
   ''' Simple logger class
   ''' </summary>
   ''' <remarks></remarks>
   Public Class Logging
      'Determines if text level comparison
      Public Enum LogMethod As Short
         ''' <summary>
         ''' log only to db-development tool
         ''' </summary>
         ''' <remarks></remarks>
         LogDebugOnly = 0
         ''' <summary>
         ''' log to file called logging
         ''' </summary>
         ''' <remarks></remarks>
         LogToTextfile = 1
      End Enum


      '-------------------------------------------------------------------------
      ' Fields
      Private mLogMethod As LogMethod 'determines if text is logged
      ''' <summary>
      ''' A value of 0 turns writing off, because WriteLog only writes and StartLog only writes its
      ''' start header when this is above 0.
      ''' </summary>
      Private mLogLevelMax As Integer = 0 'level to log above. 0 so no logging
      ''' <summary>
      ''' This is the level used by the WriteLog overloads that take no level; IndentLog replaces it
      ''' and UnindentLog restores it.
      ''' </summary>
      Private mLogLevel As Integer = 0
      ''' <summary>
      ''' This is the level given to the last IndentLog, and UnindentLog writes its Leave line at
      ''' this level.
      ''' </summary>
      Private mLogEnterLevel As Integer 'Level du Enter
      ''' <summary>
      ''' Nesting depth from 0 to 20; the WriteLog overloads without an indent argument pass it, and
      ''' mLogIndentChar is repeated that many times at the start of the line.
      ''' </summary>
      Private mLogIndent As Short = 0
      Private mLogIndentChar As String = "  "
      Private mLogFileName As String = ""
      Private mLogModule As String = ""
      Private mLogShowIndents As Boolean = False 'should logs show Enter and Leave?
      ''' <summary>
      ''' The three stacks are pushed and popped together, so they always have the same depth as
      ''' mLogIndent.
      ''' </summary>
      Private mLogModuleStack As Stack = New Stack
      Private mLogLevelStack As Stack = New Stack
      Private mLogEnterLevelStack As Stack = New Stack


      '-------------------------------------------------------------------------
      ' Constructors
      Public Sub New()
         ' The default method writes to a text file, but the file name is still empty until
         ' LoggingFilename is set.
         mLogMethod = LogMethod.LogToTextfile
      End Sub


      ''' <summary>
      ''' Unlike the LoggingMethod setter, this constructor leaves the file name untouched, and it
      ''' is still empty here.
      ''' </summary>
      Public Sub New(ByVal LMethod As LogMethod)
         'ensures that loggin methods are 0 or 1
         If LMethod > 1 Then
            mLogMethod = LogMethod.LogToTextfile
         Else
            mLogMethod = LMethod
         End If
      End Sub

      '-------------------------------------------------------------------------

      ' properties

      ''' <summary>
      ''' used by WriteLog to determine if output is textfile ('LogMethod.LogToTestfile') 
      ''' or db-dev tool (LogMethod.LogDebugOnly)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property LoggingMethod() As LogMethod
         Get
            LoggingMethod = mLogMethod
         End Get
         Set(ByVal Value As LogMethod)
            ' Any assignment, even of the current method, clears the file name, so LoggingFilename
            ' has to be set afterwards; values outside the two members become LogToTextfile.
            Select Case Value
               Case LogMethod.LogToTextfile, LogMethod.LogDebugOnly
                  mLogMethod = Value
                  mLogFileName = ""
               Case Else
                  mLogMethod = LogMethod.LogToTextfile
                  mLogFileName = ""
            End Select
         End Set
      End Property


      ''' <summary>
      ''' Filename to which logs are written
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property LoggingFilename() As String
         Get
            LoggingFilename = mLogFileName
         End Get
         Set(ByVal Value As String)
            mLogFileName = Value
            ' Clearing the name also resets the current level to 0.
            If LoggingFilename = "" Then
               mLogLevel = 0
            End If
         End Set
      End Property


      ''' <summary>
      ''' Gibt die Anzahl des Leerzeichen zurueck....
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public ReadOnly Property LoggingIndent() As Short
         Get
            LoggingIndent = mLogIndent
         End Get
         
      End Property


      ''' <summary>
      ''' String used for one indent step
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property LoggingIndentString() As String
         Get
            LoggingIndentString = mLogIndentChar
         End Get
         Set(ByVal Value As String)
            mLogIndentChar = Value
         End Set
      End Property


      ''' <summary>
      ''' level to write text
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property LoggingLevelMax() As Integer
         Get
            LoggingLevelMax = mLogLevelMax
         End Get
         Set(ByVal Value As Integer)
            ' A negative maximum is clamped to 0, which switches logging off.
            If Value >= 0 Then
               mLogLevelMax = Value
            Else
               mLogLevelMax = 0
            End If

         End Set
      End Property


      ''' <summary>
      ''' Current level
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property LoggingLevel() As Integer
         Get
            LoggingLevel = mLogLevel
         End Get
         Set(ByVal Value As Integer)
            ' Negative levels are clamped to 0.
            If Value >= 0 Then
               mLogLevel = Value
            Else
               mLogLevel = 0
            End If

         End Set
      End Property


      ''' <summary>
      ''' Current module
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property LoggingModule() As String
         Get
            Return mLogModule
         End Get
         Set(ByVal Value As String)
            mLogModule = Value
         End Set
      End Property


      ''' <summary>
      ''' Indi that should logs show Enter and Leave?
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Property ShowIndents() As Boolean
         Get
            ShowIndents = mLogShowIndents
         End Get
         Set(ByVal Value As Boolean)
            mLogShowIndents = Value
         End Set
      End Property

      Public Sub IndentLog()
         ' Opens a nested scope that keeps the current module and level, after pushing copies of
         ' them.
         IndentLog(mLogModule, mLogLevel)
      End Sub


      Public Sub IndentLog(ByVal sNewModule As String, ByVal NewLevel As Integer)
         ' Only the first 20 levels are saved. Beyond that, the module and levels are replaced
         ' without a push and without raising mLogIndent, so the next UnindentLog restores the
         ' state saved by the twentieth IndentLog.
         If mLogIndent < 20 Then
            mLogIndent += 1S
            mLogModuleStack.Push(mLogModule)
            mLogLevelStack.Push(mLogLevel)
            mLogEnterLevelStack.Push(mLogEnterLevel)
         End If
         mLogModule = sNewModule
         mLogLevel = NewLevel
         mLogEnterLevel = NewLevel

         ' The Enter line is written at NewLevel, so it appears only when that level lies within
         ' LoggingLevelMax.
         If mLogShowIndents Then
            WriteLog("Enter " & mLogModule)
         End If
      End Sub

      Public Sub UnindentLog()
         ' At depth 0 there is nothing to pop, so extra UnindentLog calls have no effect.
         If mLogIndent > 0 Then
            If mLogShowIndents Then
               ' Resetting to the enter level makes the Leave line pass the same level filter as
               ' the matching Enter line, even if LoggingLevel was changed inside the scope.
               mLogLevel = mLogEnterLevel
               WriteLog("Leave " & mLogModule)
            End If
            mLogIndent -= 1S
            ' Each stack gives back the value that the matching IndentLog pushed.
            mLogModule = CStr(mLogModuleStack.Peek())
            mLogModuleStack.Pop()
            mLogLevel = CInt(mLogLevelStack.Peek())
            mLogLevelStack.Pop()
            mLogEnterLevel = CInt(mLogEnterLevelStack.Peek())
            mLogEnterLevelStack.Pop()
         Else
            'no mLogIndentation to be removed!!!'
         End If
      End Sub


      ''' <summary>
      ''' used to start log process. Should be called just after file is opened
      ''' </summary>
      ''' <param name="sStartString"></param>
      ''' <remarks></remarks>
      Public Sub StartLog(ByVal sStartString As String)
         Dim hFile As Integer

         ' When logging is on, the scope state is cleared, so StartLog also drops any open
         ' IndentLog scopes.
         If mLogLevelMax > 0 Then
            'zero all log circumstances '
            mLogLevel = 0
            mLogEnterLevel = 0
            mLogIndent = 0
            mLogModuleStack.Clear()
            mLogLevelStack.Clear()
            mLogEnterLevelStack.Clear()

            If mLogMethod = LogMethod.LogToTextfile Then
               Try
                  'Write start info'
                  hFile = FreeFile()
                  ' OpenMode.Output creates or truncates the file, so each StartLog begins a fresh
                  ' log; any exception while opening or writing is caught and ignored.
                  FileOpen(hFile, mLogFileName, OpenMode.Output)
                  PrintLine(hFile, TimeOfDay & ": " & "***Start Logging Level " & CStr(mLogLevelMax) & " ***")
                  PrintLine(hFile, Today)
                  PrintLine(hFile, "-------------------------------------------------------")
                  PrintLine(hFile, "--- " & sStartString)
                  PrintLine(hFile, "-------------------------------------------------------")
                  PrintLine(hFile, "")

                  FileClose(hFile)
               Catch ex As Exception
               End Try
            Else
            End If

         Else
            ' With logging off, the file is still truncated and gets a header saying logging is
            ' off, but the scope stacks are left as they are.
            If mLogMethod = LogMethod.LogToTextfile Then
               Try
                  'Write start info'
                  hFile = FreeFile()
                  FileOpen(hFile, mLogFileName, OpenMode.Output)
                  PrintLine(hFile, TimeOfDay & ": " & "***Logging OFF ***")
                  PrintLine(hFile, Today)
                  PrintLine(hFile, "-------------------------------------------------------")
                  PrintLine(hFile, "--- " & sStartString)
                  PrintLine(hFile, "-------------------------------------------------------")
                  FileClose(hFile)
               Catch ex As Exception

               End Try
            End If

         End If

      End Sub
      '-------------------------------------------------------------------------
      ' writelogs

      Public Sub WriteLog(ByVal sModule As String, ByVal nLevel As Integer, ByVal nIndent As Short, ByVal sText As String)
         Dim lFile As Integer
         ' The module given here becomes the current module, so later WriteLog calls that take no
         ' module reuse it. With LoggingLevelMax 3, levels 0 to 3 are written, while 4 and -1 are
         ' skipped.
         mLogModule = sModule

         ' Levels 0 through mLogLevelMax are written while logging is on (mLogLevelMax above 0).
         ' In LogDebugOnly mode nothing is written at all.
         If mLogLevelMax > 0 And nLevel >= 0 And nLevel <= mLogLevelMax Then
            If mLogMethod = LogMethod.LogToTextfile Then

               ' The file is opened for append and closed again for every line, so no handle stays
               ' open between calls.
               lFile = FreeFile()
               Try
                  FileOpen(lFile, mLogFileName, OpenMode.Append)
               Catch ex As Exception
                  ' A failed open only shows a message box; the print below then throws, that
                  ' exception is caught, and the line is not written.
                  MsgBox("Could not open logging file: " & mLogFileName)
               End Try
               Try
                  ' The layout is the time, a colon, the indent string repeated nIndent times,
                  ' then "(module[level]) " and the text; with depth 2 and the default two-space
                  ' string, that makes four spaces.
                  PrintLine(lFile, TimeOfDay & ":" & StrDup(CInt(nIndent), mLogIndentChar) & "(" & sModule & "[" & nLevel & "]) " & sText)
                  FileClose(lFile)
               Catch ex As Exception
               End Try

            End If

         End If

      End Sub


      Public Sub WriteLog(ByVal sModule As String, ByVal sText As String)
         ' The level and indent come from the current state, and the module passed in still
         ' becomes the current module.
         WriteLog(sModule, mLogLevel, mLogIndent, sText)
      End Sub


      Public Sub WriteLog(ByVal sModule As String, ByVal nLevel As Integer, ByVal sText As String)
         WriteLog(sModule, nLevel, mLogIndent, sText)
      End Sub

      Public Sub WriteLog(ByVal sText As String)
         ' Uses the current module, level and depth, as IndentLog and UnindentLog last set them.
         WriteLog(mLogModule, mLogLevel, mLogIndent, sText)
      End Sub


      Public Sub WriteLog(ByVal nLevel As Integer, ByVal sText As String)
         WriteLog(mLogModule, nLevel, mLogIndent, sText)
      End Sub


      '-------------------------------------------------------------------------
      ' KillLog

      Public Function KillLog() As Boolean
         ' Returns True only in LogToTextfile mode, with a non-empty name for an existing file
         ' that Kill removed; exceptions are caught and give False, and LogDebugOnly always gives
         ' False.
         Dim bDel As Boolean = False
         Select Case mLogMethod
            Case LogMethod.LogToTextfile
               Try
                  If mLogFileName <> "" Then
                     Dim fileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(mLogFileName)
                     If fileInfo.Exists Then
                        Kill(mLogFileName)
                        bDel = True
                     End If
                  End If
               Catch ex As Exception

               End Try

         End Select
         Return bDel
      End Function

   End Class
End Namespace
