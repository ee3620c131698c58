' Reads, deletes, creates and exposes named variables in a document's Variables collection, and
' logs each step in an indented block. Every routine follows the same pattern: get
' SEDocument.Variables, look the name up with Query or Translate, and branch on the item's Type
' code. Items with code 1984425411 are handled as plain variables, and items with code 488188096
' follow the branch the log calls a dimension. Errors are caught inside each routine and become a
' False, -1 or Nothing result, or are ignored. Each COM reference is released before the routine
' returns.
Imports SolidEdgeFramework_PBU
Imports SolidEdgeFrameworkSupport_PBU
Imports SolidEdgeConstants_PBU

Public Module SEVariablesFunctions

#Region "Function bTestVariableExists"
    ''' <summary>
    ''' Returns True only when Query gives exactly one match. With no match, several matches or any
    ''' exception, it returns False, which is the Boolean default.
    ''' </summary>
    Public Function bTestVariableExists(ByRef SEDocument As Object, ByRef VariableName As String) As Boolean

        Dim CustomVars As Variables = Nothing
        Dim VarList As VariableList = Nothing

        ' IndentLog here and UnindentLog at the end are paired, so nested calls leave the log
        ' indentation balanced.
        Tool_Commons.g_Logging.IndentLog()
        Try
            CustomVars = SEDocument.Variables

            'Look up the variable
            VarList = CustomVars.Query(VariableName)

            If VarList.Count = 1 Then
                Tool_Commons.g_Logging.WriteLog("VARS", 4, "Test VariableExists: " & VariableName)
                bTestVariableExists = True
            End If

        Catch ex As Exception

        End Try

        Tool_Commons.g_Logging.UnindentLog()
        ToolBase.ReleaseCOM(VarList)
        ToolBase.ReleaseCOM(CustomVars)
    End Function
#End Region

#Region "Function TestVariableTypeAndReturnValue"
    ''' <summary>
    ''' Gives 2 for the dimension type code, 1 for the plain variable code, 0 when the match count
    ''' is not exactly one, and -1 on an exception. If the single match has some other type, the
    ''' result stays at the Integer default of 0. VarValue is written only in the 1 and 2 cases.
    ''' </summary>
    Public Function TestVariableTypeAndReturnValue(ByRef SEDocument As Object, ByRef VariableName As String, ByRef VarValue As Double) As Integer

        Dim CustomVars As Variables = Nothing
        Dim VarList As VariableList = Nothing

        Tool_Commons.g_Logging.IndentLog()
        Try
            CustomVars = SEDocument.Variables

            'Look up the variable
            VarList = CustomVars.Query(VariableName)

            If VarList.Count = 1 Then

                ' Item is 1-based, so Item(1) is the single match confirmed by the count check
                ' above.
                If VarList.Item(1).Type = CType(488188096, SolidEdgeConstants_PBU.ObjectType) Then
                    VarValue = VarList.Item(1).value
                    Tool_Commons.g_Logging.WriteLog("VARS", 4, "DIM Variable exists: " & VariableName & "=" & VarValue)
                    TestVariableTypeAndReturnValue = 2
                ElseIf VarList.Item(1).Type = CType(1984425411, SolidEdgeConstants_PBU.ObjectType) Then
                    VarValue = VarList.Item(1).value
                    Tool_Commons.g_Logging.WriteLog("VARS", 4, "Variable exists: " & VariableName & "=" & VarValue)
                    TestVariableTypeAndReturnValue = 1
                End If
            Else
                TestVariableTypeAndReturnValue = 0
            End If
        Catch ex As Exception
            TestVariableTypeAndReturnValue = -1
        End Try

        Tool_Commons.g_Logging.UnindentLog()
        ToolBase.ReleaseCOM(VarList)
        ToolBase.ReleaseCOM(CustomVars)
    End Function
#End Region

#Region "Sub DeleteVariable"
    ''' <summary>
    ''' Errors are swallowed, so a missing name or a failed Delete leaves the document unchanged
    ''' without telling the caller.
    ''' </summary>
    Public Sub DeleteVariable(ByRef SEDocument As Object, VariableName As String)

        Dim CustomVar As Variable = Nothing
        Dim CustomVars As Variables = Nothing

        Tool_Commons.g_Logging.IndentLog()
        Try
            CustomVars = SEDocument.Variables

            'Try to translate the variable
            CustomVar = CustomVars.Translate(VariableName)
            ' Only the plain variable type code is deleted. Dimension-type items are logged and
            ' kept, and items of any other type are silently ignored.
            If CustomVar IsNot Nothing Then
                If CustomVar.Type = 488188096 Then
                    Tool_Commons.g_Logging.WriteLog("VARS", 4, "will not delete Dimenstion variable: " & VariableName)
                ElseIf CustomVar.Type = 1984425411 Then
                    Tool_Commons.g_Logging.WriteLog("VARS", 4, "Variable delete: " & VariableName)
                    CustomVar.Delete()
                End If
            End If

        Catch ex As Exception

        End Try

        ToolBase.ReleaseCOM(CustomVar)
        ToolBase.ReleaseCOM(CustomVars)

        Tool_Commons.g_Logging.UnindentLog()
    End Sub
#End Region

#Region "Function CreateVariable"
    ''' <summary>
    ''' A leading "!" means delete rather than create: "!Length" queries "Length", deletes its first
    ''' match if that match is a plain variable, and returns Nothing. Otherwise the variable is
    ''' found or, when DoCreate is set, added. Its exposure and comment are then synced, and it is
    ''' returned to the caller, who then holds the COM reference.
    ''' </summary>
    Public Function CreateVariable(ByRef SEDocument As Object, ByRef VariableName As String, ByRef UnitType As Integer, ByRef ExposeName As String, ByRef Comment As String, ByRef DoCreate As Boolean) As Variable
        Dim FoundVariable As Variable = Nothing
        Dim FoundDimension As Dimension = Nothing
        Dim e As Exception
        Dim CustomVars As Variables = Nothing
        Dim VarList As VariableList = Nothing
        Dim VarItem As Object = Nothing

        Tool_Commons.g_Logging.IndentLog()
        CreateVariable = Nothing
        Try
            CustomVars = SEDocument.Variables

            If VariableName.StartsWith("!") Then
                VarList = CustomVars.Query(VariableName.Substring(1))
                ' Unlike the lookup below, any number of matches is accepted here, and only the
                ' first one is acted on.
                If VarList.Count > 0 Then
                    VarItem = VarList.Item(1)

                    If VarItem.Type = CType(488188096, SolidEdgeConstants_PBU.ObjectType) Then
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Found Dimension, not delete: " & VariableName)
                        ToolBase.ReleaseCOM(VarItem)
                    ElseIf VarItem.Type = CType(1984425411, SolidEdgeConstants_PBU.ObjectType) Then
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Variable delete: " & VariableName)
                        VarItem.Delete()
                        ' The deleted item is dropped rather than released, so the catch block
                        ' will not touch it.
                        VarItem = Nothing
                    End If
                End If
                ToolBase.ReleaseCOM(VarList)
            Else
                'Look up the variable
                VarList = CustomVars.Query(VariableName)

                If VarList.Count = 0 Then
                    If DoCreate Then
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Variable create: " & VariableName)
                        'Variable does not exists: CReate one: and set it to 0.
                        FoundVariable = CustomVars.Add(VariableName, "0", UnitType)
                    End If
                Else
                    VarItem = VarList.Item(1)

                    If VarItem.Type = CType(488188096, SolidEdgeConstants_PBU.ObjectType) Then
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Found Dimension, no variable create: " & VariableName)
                        ' A dimension match is configured for exposure below but never returned,
                        ' so callers get Nothing for dimensions.
                        FoundDimension = VarItem
                        FoundVariable = Nothing
                    ElseIf VarItem.Type = CType(1984425411, SolidEdgeConstants_PBU.ObjectType) Then
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Variable exists: " & VariableName)
                        FoundVariable = VarItem
                    End If
                End If
                ToolBase.ReleaseCOM(VarList)
                ' Clearing VarList after the release keeps the catch block from releasing it a
                ' second time.
                VarList = Nothing

                If FoundVariable IsNot Nothing Then

                    ' VarItem and FoundVariable can point at the same object, so VarItem is
                    ' cleared to prevent a double release in the catch block.
                    VarItem = Nothing
                    'check exposure for variable
                    If ExposeName = "" Then
                        FoundVariable.ExposeName = ""
                        FoundVariable.Expose = 0
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Do not Expose Variable: " & VariableName)
                    Else
                        ' A custom property with the target name is deleted from the parent only
                        ' when the item is not yet exposed. An item that is already exposed is
                        ' renamed without that check.
                        If FoundVariable.Expose = 0 Then
                            If TestDocCustomPropertyExists(CustomVars.Parent, ExposeName) Then
                                DeleteDocCustomProperty(CustomVars.Parent, ExposeName)
                            End If
                        End If
                        FoundVariable.ExposeName = ExposeName
                        FoundVariable.Expose = 1
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Expose Variable: " & VariableName & "--> " & ExposeName)
                    End If

                    'check comment for variable
                    If FoundVariable.GetComment <> Comment Then
                        FoundVariable.SetComment(Comment)
                    End If

                ElseIf FoundDimension IsNot Nothing Then

                    VarItem = Nothing
                    ' This repeats the variable's exposure logic, but the property check runs
                    ' against the dimension's own Parent instead of the Variables collection's
                    ' Parent.
                    If ExposeName = "" Then
                        FoundDimension.ExposeName = ""
                        FoundDimension.Expose = 0
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Do not Expose Variable: " & VariableName)
                    Else
                        If FoundDimension.Expose = 0 Then
                            If TestDocCustomPropertyExists(FoundDimension.Parent, ExposeName) Then
                                DeleteDocCustomProperty(FoundDimension.Parent, ExposeName)
                            End If
                        End If
                        FoundDimension.ExposeName = ExposeName
                        FoundDimension.Expose = 1
                        Tool_Commons.g_Logging.WriteLog("VARS", 4, "Expose Variable: " & VariableName & "--> " & ExposeName)
                    End If
                    ToolBase.ReleaseCOM(FoundDimension)
                Else
                    ' Reached when a match exists but has neither type code, so the result is
                    ' Nothing.
                    ToolBase.ReleaseCOM(VarItem)
                End If

            End If
            CreateVariable = FoundVariable
        Catch e
            ' Any failure, including a failed create or expose, returns Nothing and releases what
            ' was found or created.
            CreateVariable = Nothing
            ToolBase.ReleaseCOM(VarList)
            ToolBase.ReleaseCOM(VarItem)
            ToolBase.ReleaseCOM(FoundVariable)
            ToolBase.ReleaseCOM(FoundDimension)
        End Try

        ' CustomVars is released after the Try in both the success and failure paths.
        ToolBase.ReleaseCOM(CustomVars)

        Tool_Commons.g_Logging.UnindentLog()
    End Function
#End Region
End Module
