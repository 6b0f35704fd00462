' Writes two text files in the executable's folder: error.log, which gets one timestamped entry
' appended per call, and srv.bat, which is replaced on each call. On Error Resume Next lets any
' file failure pass unnoticed.
Imports System
Imports System.IO
Imports System.Windows.Forms

Public Class clsLogging

    Public Sub WriteErrorLog(ByVal errMsg As String)
        On Error Resume Next
        Dim streamError As StreamWriter
        Dim strError As String = Application.StartupPath & "\error.log"

        streamError = File.AppendText(strError)
        ' The extra vbCrLf leaves a blank line after each entry.
        streamError.WriteLine(Now() & ": " & errMsg & vbCrLf)
        streamError.Close()
        On Error GoTo 0
    End Sub

    Public Sub CreateBatchFile(ByVal strComd As String)
        On Error Resume Next
        Dim streamWText As StreamWriter
        Dim strTextLog As String

        strTextLog = Application.StartupPath & "\srv.bat"
        streamWText = File.CreateText(strTextLog)
        streamWText.WriteLine(strComd & vbCrLf)
        streamWText.Close()
        On Error GoTo 0
    End Sub

End Class
