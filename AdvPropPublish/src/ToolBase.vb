''' <summary>
''' Helpers that every tool of the program uses.
''' </summary>
Public Module ToolBase
    ''' <summary>
    ''' Releases an interop object that the caller is done with. Nothing and plain .NET objects are
    ''' left alone.
    ''' </summary>
    Public Sub ReleaseCOM(ByVal obj As Object)
        If obj IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(obj) Then
            Runtime.InteropServices.Marshal.ReleaseComObject(obj)
        End If
    End Sub
End Module
