''' <summary>
''' Helpers for a document's custom properties.
''' </summary>
Public Module SEPropertiesFunctions

    ''' <summary>
    ''' Reports whether GetDocCustomProperty found the property, so any failure along the way, such
    ''' as an object with no Properties member, reads as False; the found property is released once
    ''' the result is set.
    ''' </summary>
    Public Function TestDocCustomPropertyExists(ByVal SEDocument As Object, ByVal PropertyName As String) As Boolean
        Dim CustomProp As Object = GetDocCustomProperty(SEDocument, PropertyName)

        TestDocCustomPropertyExists = CustomProp IsNot Nothing
        ToolBase.ReleaseCOM(CustomProp)
    End Function

    Public Sub DeleteDocCustomProperty(ByVal SEDocument As Object, ByVal PropertyName As String)
        Dim CustomProp As Object = GetDocCustomProperty(SEDocument, PropertyName)

        If CustomProp IsNot Nothing Then
            Tool_Commons.g_Logging.WriteLog("PROPS", 4, "Custom property delete: " & PropertyName)
            CustomProp.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the document has no custom property of that name.
    ''' </summary>
    Private Function GetDocCustomProperty(ByVal SEDocument As Object, ByVal PropertyName As String) As Object
        Dim PropSets As Object = Nothing
        Dim CustomProps As Object = Nothing

        GetDocCustomProperty = Nothing
        ' Any exception in the chain, such as no "Custom" set or a name the set lacks, leaves the
        ' result Nothing rather than reaching the caller.
        Try
            PropSets = SEDocument.Properties
            CustomProps = PropSets.Item("Custom")
            GetDocCustomProperty = CustomProps.Item(PropertyName)
        Catch ex As Exception

        End Try

        ' Only the two sets fetched along the way are released here; the property returned belongs
        ' to the caller to release.
        ToolBase.ReleaseCOM(CustomProps)
        ToolBase.ReleaseCOM(PropSets)
    End Function
End Module
