''' <summary>
''' What the tools of the program share.
''' </summary>
Public Module Tool_Commons
    Public g_Logging As New Logging
End Module

''' <summary>
''' The program's log. Each entry goes to the console, indented by the current depth, when its level
''' is at most LogLevel.
''' </summary>
Public Class Logging
    Public LogLevel As Integer = 4
    Private Depth As Integer

    Public Sub IndentLog()
        Depth += 1
    End Sub

    Public Sub UnindentLog()
        Depth -= 1
    End Sub

    Public Sub WriteLog(ByVal Category As String, ByVal Level As Integer, ByVal Text As String)
        If Level <= LogLevel Then
            Console.WriteLine(New String(" "c, 2 * Depth) & Category & ": " & Text)
        End If
    End Sub
End Class
