' Base class that gives derived classes logging helpers, each tagging its message with the
' object's runtime type name and the calling function's name. Every helper replaces an empty
' message with Err.Description and writes to Trace. All except WriteDbg also write to gclsLog when
' it is set. The overloads taking iErr put the code in square brackets before the message.
Imports System.Diagnostics

Public Class clsMyClass
    Public Sub New()
    End Sub
#Region "Functions"
    Protected Function WriteDbg(ByVal sfunc As String, ByVal iErr As Integer, ByVal msg As String) As Boolean
        If (Len(msg) = 0) Then
            msg = Err.Description
        End If

        Trace.WriteLine(Me.GetType().Name & sfunc & ", [" & iErr & "] " & msg)
    End Function

    Protected Function WriteErrLog(ByVal sfunc As String, ByVal msg As String) As Boolean
        If (Len(msg) = 0) Then
            msg = Err.Description
        End If

        ' The log-file write is skipped while gclsLog is Nothing, such as before start-up creates
        ' it, but the Trace line is still written.
        If (Not gclsLog Is Nothing) Then
            gclsLog.WriteErrLog(Me.GetType().Name & ":" & sfunc, msg)
        End If
        Trace.WriteLine(Me.GetType().Name & ":" & sfunc & ", ERR:" + msg)
    End Function

    Protected Function WriteErrLog(ByVal sfunc As String, ByVal iErr As Integer, ByVal msg As String) As Boolean
        If (Len(msg) = 0) Then
            msg = Err.Description
        End If

        If (Not gclsLog Is Nothing) Then
            gclsLog.WriteErrLog(Me.GetType().Name & ":" & sfunc, "[" & iErr & "] " & msg)
        End If
        Trace.WriteLine(Me.GetType().Name & ":" & sfunc & ", [" & iErr & "] ERR:" + msg)
    End Function

    Protected Function WriteLog(ByVal sfunc As String, ByVal msg As String) As Boolean
        If (Len(msg) = 0) Then
            msg = Err.Description
        End If

        If (Not gclsLog Is Nothing) Then
            gclsLog.WriteLog(Me.GetType().Name & ":" & sfunc, msg)
        End If
        Trace.WriteLine(Me.GetType().Name & ":" & sfunc & ", " + msg)
    End Function


#End Region
End Class
