' Wraps the Variables collection of a Solid Edge document so that callers can test, read, set,
' delete and create named variables and dimensions. Each public method gets SEDocument.Variables
' through late binding and looks the name up with Query (or Translate for deletion). It then
' branches on whether the match is an igDimension or an igVariable, and releases the COM wrappers
' it obtained through ReleaseCOM before returning. Exceptions are caught inside each method and
' turned into False, -1, Nothing or no action, so callers never see them.
Imports System.Reflection
Imports System.Runtime.InteropServices

Imports log4net
Imports log4net.Config

Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Imports VALRETIA.Framework.IO
Imports VALRETIA.SolidEdge.Basic.SEProperties

Namespace Model
    ''' <summary>
    ''' Only shared members can be used, because the class cannot be inherited and its constructor
    ''' is private.
    ''' </summary>
    Public NotInheritable Class SEVariables
        '--- log4net Logger
        Private Shared ReadOnly logger As ILog = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

        Private Sub New()
        End Sub

        '--- Logging singleton for Framework
        Public Shared Property Logging() As Logging

        '-----------------------------------------------------------------------------------------------------------
        '--- Test, if a variable whatever var(variables) exists
        '--- Sub Call                  : bTestVariableExists(SEDocument, "D23")
        '-----------------------------------------------------------------------------------------------------------
        Public Shared Function bTestVariableExists(ByVal SEDocument As Object, ByVal VariableName As String) As Boolean
            ' Both wrappers start as Nothing so that the ReleaseCOM calls after the Try block work
            ' even when the Try failed before assigning them.
            Dim SEVariables As Variables = Nothing
            Dim SEVarList As VariableList = Nothing

            Try
                ' SEDocument is typed Object, so Variables is resolved at run time; an object
                ' without that member throws, and the Catch then returns False.
                SEVariables = SEDocument.Variables
                '--- private dimension variable IS found if VariableName = "d23"
                SEVarList = SEVariables.Query(VariableName)

                ' Only a single match counts as existing: zero matches and several matches both
                ' return False.
                If SEVarList.Count = 1 Then
                    logger.Debug("Test VariableExists: " & VariableName)
                    bTestVariableExists = True
                Else
                    bTestVariableExists = False
                End If
            Catch ex As Exception
                bTestVariableExists = False
            End Try

            ' Release happens after the Try/Catch, so it runs on success and on failure alike.
            ReleaseCOM(SEVarList)
            ReleaseCOM(SEVariables)
        End Function

        '-----------------------------------------------------------------------------------------------------------
        '--- Return the type of dimension variable or variable
        '--- Result 2=Dimension, 1=Variable, 0=not found, -1=some Error
        '--- Sub Call                  : iRetCode = TestVariableTypeAndReturnValue(SEDocument, "myVar", dblValue)
        '-----------------------------------------------------------------------------------------------------------
        Public Shared Function TestVariableTypeAndReturnValue(ByVal SEDocument As Object, ByVal VariableName As String, ByRef VarValue As Double) As Integer
            Dim SEVariables As Variables = Nothing
            Dim SEVarList As VariableList = Nothing

            ' Stays -1 when the single match is neither a dimension nor a variable; VarValue is
            ' then left unchanged.
            TestVariableTypeAndReturnValue = -1
            Try
                SEVariables = SEDocument.Variables
                SEVarList = SEVariables.Query(VariableName)

                ' Zero matches and several ambiguous matches both fall to the 0 result below, and
                ' VarValue is not touched.
                If SEVarList.Count = 1 Then
                    If SEVarList.Item(1).Type = ObjectType.igDimension Then
                        ' Value is read late-bound from the first item of the list and converted
                        ' to Double on assignment.
                        VarValue = SEVarList.Item(1).value
                        logger.Debug("DIM Variable exists: " & VariableName & "=" & VarValue)
                        TestVariableTypeAndReturnValue = 2
                    ElseIf SEVarList.Item(1).Type = ObjectType.igVariable Then
                        VarValue = SEVarList.Item(1).value
                        logger.Debug("Variable exists: " & VariableName & "=" & VarValue)
                        TestVariableTypeAndReturnValue = 1
                    End If
                Else
                    TestVariableTypeAndReturnValue = 0
                End If
            Catch ex As Exception
                TestVariableTypeAndReturnValue = -1
            End Try

            ReleaseCOM(SEVarList)
            ReleaseCOM(SEVariables)
        End Function

        '-----------------------------------------------------------------------------------------------------------
        '--- Set Variable Dimension or Variable Value
        '--- Sub Call                  : SetVariableValue(SEDocument, "myVar", "8mm")
        '-----------------------------------------------------------------------------------------------------------
        Public Shared Sub SetVariableValue(ByVal SEDocument As Object, ByVal VariableName As String, ByVal VarValue As Double)
            Dim SEVariables As Variables = Nothing
            Dim SEVarList As VariableList = Nothing

            Try
                SEVariables = SEDocument.Variables
                SEVarList = SEVariables.Query(VariableName)

                ' The value is written only for exactly one match; several matches are logged with
                ' the same "not found" warning as none.
                If SEVarList.Count = 1 Then
                    If SEVarList.Item(1).Type = ObjectType.igDimension Then
                        ' Dimensions and variables are written the same way; a match of any other
                        ' type is silently skipped.
                        SEVarList.Item(1).value = VarValue
                        logger.Debug("DIM Variable value set: " & VariableName & "=" & VarValue)
                    ElseIf SEVarList.Item(1).Type = ObjectType.igVariable Then
                        SEVarList.Item(1).value = VarValue
                        logger.Debug("Variable value set: " & VariableName & "=" & VarValue)
                    End If
                Else
                    logger.Warn("Variable not found: " & VariableName)
                End If
            Catch ex As Exception
            End Try

            ReleaseCOM(SEVarList)
            ReleaseCOM(SEVariables)
        End Sub

        '-----------------------------------------------------------------------------------------------------------
        '--- DELETE a variable
        '--- Sub Call                  : Call DeleteVariable(SEDocument, "myVar")
        '-----------------------------------------------------------------------------------------------------------
        Public Shared Sub DeleteVariable(ByVal SEDocument As Object, ByVal VariableName As String)
            ' Translate resolves the name to a single object instead of a list, so the Nothing
            ' test below replaces the Count check used elsewhere.
            Dim oVariable As Variable = Nothing
            Dim SEVariables As Variables = Nothing

            Try
                SEVariables = SEDocument.Variables
                oVariable = SEVariables.Translate(VariableName)

                If Not oVariable Is Nothing Then
                    ' Dimensions are protected here: only a plain variable is deleted, and a
                    ' dimension only produces an info log entry.
                    If oVariable.Type = ObjectType.igDimension Then
                        logger.Info("Will not delete Dimension variable: " & VariableName)
                    ElseIf oVariable.Type = ObjectType.igVariable Then
                        logger.Debug("Variable delete: " & VariableName)
                        oVariable.Delete()
                    End If
                End If
            Catch ex As Exception
            End Try

            ' The empty Catch means a failed lookup or delete is ignored without logging; the
            ' release still runs.
            ReleaseCOM(oVariable)
            ReleaseCOM(SEVariables)
        End Sub

        '-----------------------------------------------------------------------------------------------------------
        '--- CREATE a variable
        '-----------------------------------------------------------------------------------------------------------
        Public Shared Function CreateVariable(ByVal SEDocument As Object, _
                                              ByVal VariableName As String, _
                                              ByVal UnitType As Integer, _
                                              ByVal ExposeName As String, _
                                              ByVal Comment As String, _
                                              ByVal DoCreate As Boolean) As variable
            Dim SEVariables As Variables = Nothing
            Dim oVariable As Object = Nothing
            Dim SEVariable As variable = Nothing
            Dim SEDimension As Dimension = Nothing
            Dim SEVarList As VariableList = Nothing
            ' Nothing is the result for delete mode, for a dimension match, when nothing is
            ' created and on any error; only a plain variable is returned.
            CreateVariable = Nothing

            Try
                SEVariables = SEDocument.Variables
                ' A leading "!" switches to delete mode: for "!myVar" the list is queried for
                ' "myVar", and no variable is created or exposed.
                If VariableName.StartsWith("!") = True Then
                    SEVarList = SEVariables.Query(VariableName.Substring(1))
                    ' Unlike the other methods this accepts several matches and acts only on the
                    ' first.
                    If SEVarList.Count > 0 Then
                        oVariable = SEVarList.Item(1)
                        If oVariable.Type = ObjectType.igDimension Then
                            logger.Info("Found Dimension, cannot delete: " & VariableName)
                            ' The dimension wrapper is released at once because it is neither
                            ' deleted nor returned.
                            ReleaseCOM(oVariable)
                        ElseIf oVariable.Type = ObjectType.igVariable Then
                            logger.Debug("Variable delete: " & VariableName)
                            oVariable.Delete()
                            oVariable = Nothing
                            '--- Attention: the variable is not yet deleted, only the delete command is given
                            '--- the deletion is completely processed only after an exit from this function
                        End If
                    End If
                    ReleaseCOM(SEVarList)
                Else
                    SEVarList = SEVariables.Query(VariableName)

                    ' With no match a new variable is added only when DoCreate is True, with
                    ' formula "0" and the given UnitType; otherwise the function returns Nothing.
                    If SEVarList.Count = 0 Then
                        If DoCreate = True Then
                            logger.Debug("Variable create: " & VariableName)
                            SEVariable = SEVariables.Add(VariableName, "0", UnitType)
                        End If
                    Else
                        ' The first match decides the path: a dimension goes to SEDimension and is
                        ' not returned, while a plain variable is returned to the caller.
                        oVariable = SEVarList.Item(1)
                        If oVariable.Type = ObjectType.igDimension Then
                            logger.Info("Found Dimension, no variable create: " & VariableName)
                            SEDimension = oVariable
                            SEVariable = Nothing
                        ElseIf oVariable.Type = ObjectType.igVariable Then
                            logger.Info("Variable exists: " & VariableName)
                            SEVariable = oVariable
                        End If
                    End If
                    ReleaseCOM(SEVarList)

                    If Not SEVariable Is Nothing Then
                        ' oVariable points at the same object as SEVariable, so it is cleared
                        ' instead of released; the returned variable is not released here.
                        oVariable = Nothing
                        ' An empty ExposeName removes any exposure: the name is cleared and Expose
                        ' is set to 0.
                        If ExposeName = "" Then
                            SEVariable.ExposeName = ""
                            SEVariable.Expose = 0
                            logger.Info("Do not Expose Variable: " & VariableName)
                        Else
                            ' Example: variable D23 not yet exposed, ExposeName "Length" and a
                            ' document custom property "Length": the property on
                            ' SEVariables.Parent is deleted, then D23 is exposed as "Length". An
                            ' already exposed variable skips the property check.
                            If SEVariable.Expose = 0 Then
                                If TestDocCustomPropertyExists(SEVariables.Parent, ExposeName) = True Then
                                    Call DeleteDocCustomProperty(SEVariables.Parent, ExposeName)
                                End If
                            End If
                            SEVariable.ExposeName = ExposeName
                            SEVariable.Expose = 1
                            logger.Debug("Expose Variable: " & VariableName & "--> " & ExposeName)
                        End If
                        ' The comment is written only when it differs, so an unchanged comment
                        ' causes no write.
                        If SEVariable.GetComment <> Comment Then
                            SEVariable.SetComment(Comment)
                        End If
                    ElseIf Not SEDimension Is Nothing Then
                        oVariable = Nothing
                        If ExposeName = "" Then
                            SEDimension.ExposeName = ""
                            SEDimension.Expose = 0
                            logger.Info("Do not Expose Variable: " & VariableName)
                        Else
                            '--- test if the name is protected by a custom property, and if so, delete this protection
                            If SEDimension.Expose = 0 Then
                                If TestDocCustomPropertyExists(SEDimension.Parent, ExposeName) = True Then
                                    Call DeleteDocCustomProperty(SEDimension.Parent, ExposeName)
                                End If
                            End If

                            SEDimension.ExposeName = ExposeName
                            SEDimension.Expose = 1
                            logger.Debug("Expose Variable: " & VariableName & "--> " & ExposeName)
                        End If
                        ' The dimension is released here because the function never returns it.
                        ReleaseCOM(SEDimension)
                    Else
                        ' This branch covers a match of another type, or no variable being
                        ' created; any wrapper held in oVariable is released.
                        ReleaseCOM(oVariable)
                    End If
                End If
                ' Whoever receives this variable owns its COM reference, since it is not released
                ' in this method.
                CreateVariable = SEVariable
            Catch ex As Exception
                CreateVariable = Nothing
            End Try

            ' The collection wrapper is released on every path, including after an exception.
            ReleaseCOM(SEVariables)
        End Function


        ''' <summary>
        ''' Skips Nothing and non-COM objects, so callers can pass variables that may never have
        ''' been assigned. For a COM wrapper, Marshal.ReleaseComObject lowers its reference count.
        ''' </summary>
        Private Shared Sub ReleaseCOM(ByVal this As Object)
            If Not this Is Nothing AndAlso Marshal.IsComObject(this) Then
                Marshal.ReleaseComObject(this)
            End If
        End Sub
    End Class
End Namespace
