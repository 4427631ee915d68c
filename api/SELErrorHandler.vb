Option Strict On
Option Explicit On

''' <summary>
''' Tells the user of errors, warnings and information in message boxes, and writes errors to
''' the trace. A message class and number, where given, are shown below the text.
''' </summary>
Public Class SELErrorHandler

    Private Const cERROR_CAPTION As String = "Error"
    Private Const cWARNING_CAPTION As String = "Warning"
    Private Const cINFORMATION_CAPTION As String = "Information"

    Public Shared Sub ShowError(ByVal iMessage As String, Optional ByVal iMsgClass As String = "", Optional ByVal iMsgNumber As String = "")
        MessageBox.Show(ToMessageText(iMessage, iMsgClass, iMsgNumber), cERROR_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Shared Sub ShowWarning(ByVal iMessage As String, Optional ByVal iMsgClass As String = "", Optional ByVal iMsgNumber As String = "")
        MessageBox.Show(ToMessageText(iMessage, iMsgClass, iMsgNumber), cWARNING_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared Sub ShowInformation(ByVal iMessage As String)
        MessageBox.Show(iMessage, cINFORMATION_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>Writes "class.method: text" to the trace.</summary>
    Public Shared Sub LogError(ByVal iClassName As String, ByVal iMethodName As String, ByVal iText As String)
        System.Diagnostics.Trace.TraceError(iClassName & "." & iMethodName & ": " & iText)
    End Sub

    ''' <summary>
    ''' The text, followed by a line "(class number)" when either is given. Example: "No value",
    ''' "RSR_EXCEL_RUNTIME", "129" give "No value" and "(RSR_EXCEL_RUNTIME 129)".
    ''' </summary>
    Friend Shared Function ToMessageText(ByVal iMessage As String, ByVal iMsgClass As String, ByVal iMsgNumber As String) As String
        Dim lReference As String = (iMsgClass & " " & iMsgNumber).Trim()
        If lReference = "" Then
            Return iMessage
        End If
        Return iMessage & Environment.NewLine & "(" & lReference & ")"
    End Function

End Class
