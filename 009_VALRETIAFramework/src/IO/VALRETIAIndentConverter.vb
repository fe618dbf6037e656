Option Explicit On
Option Infer Off
Option Strict On

Imports System.IO
Imports log4net.Core
Imports log4net.Layout.Pattern
Imports log4net.Util

Namespace IO
    ''' <summary>
    ''' Converter for a custom indent which can be used with log4net
    ''' </summary>
    ''' <remarks>Adds an indent to the log message</remarks>
   Public Class VALRETIAIndentConverter
      Inherits PatternLayoutConverter

      ''' <summary>
      ''' Defines the character that is used for indent default is a space
      ''' </summary>
      ''' <value>character</value>
      ''' <returns>character</returns>
      ''' <remarks></remarks>
      Public Shared Property IndentChar As Char = " "c
    ''' <summary>
    ''' Defines the indent value for every log event
    ''' </summary>
    ''' <value>IndentValue</value>
    ''' <returns>Indentvalue</returns>
    ''' <remarks></remarks>
      Public Shared Property Indent As UInt32 = 0
      ''' <summary>
      ''' This method will be called by PatternLayoutConverter
      ''' </summary>
      ''' <param name="writer">textwriter</param>
      ''' <param name="loggingEvent">loggingEvent</param>
      ''' <remarks></remarks>
      Protected Overrides Sub Convert(ByVal writer As TextWriter, ByVal loggingEvent As LoggingEvent)
         ' Indent and IndentChar are shared, so every layout using this converter writes the same
         ' indent. The loop bound is read once, so a change during this call takes effect at the
         ' next event. An Indent of 0 writes nothing.
         For idx As Integer = 1 To CInt(Indent)
            writer.Write(IndentChar)
         Next
   End Sub
   ''' <summary>
   ''' Writes the same indent for any state object, whether or not it is a LoggingEvent.
   ''' </summary>
   Protected Overrides Sub Convert(ByVal writer As TextWriter, ByVal state As Object)
      For idx As Integer = 1 To CInt(Indent)
         writer.Write(IndentChar)
      Next
  End Sub
 
    End Class

End Namespace
