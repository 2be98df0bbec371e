' Receives watch callbacks and, for response-type messages, reads a message text and a user value
' from the OMNM payload. It passes the text to the maker form only when that user equals
' SourceUserId. Exceptions are written to a log rather than thrown back to the caller.
Option Strict Off
Option Explicit On
Imports System.Text
Public Class Checker_authenticate
    Implements com.prideren.omne.ose.WatchCb

    Public Overridable Sub notify(ByVal pOMNM As com.prideren.omne.om.OMNM, ByVal pMsgType As Integer, ByVal pWatchInfo As com.prideren.omne.ose.WatchInfo, ByVal pContext As Object) Implements com.prideren.omne.ose.WatchCb.notify
        Try
            Dim sbMsg As New StringBuilder
            ' Only OMNM_RSP is handled; every other message type falls through and does nothing.
            Select Case pMsgType
                Case com.prideren.omne.om.OMNMType.OMNM_RSP
                    checker_authenticate_confirm(pOMNM)
            End Select
        Catch ex As Exception
            insToFile("FILE_NOTIFY", ex.Message.ToString() & "[Checker_Authenticate.vb_notify]", True)
        End Try

    End Sub

    Private Sub checker_authenticate_confirm(ByVal pOMNM As com.prideren.omne.om.OMNM)
        Try
            Dim strMessage As String
            strMessage = pOMNM.OMgetDataString(10303, 0)
            Dim strUser As String = pOMNM.OMgetDataString(54294, 0)
            ' Responses carrying any other user are dropped without being logged.
            If strUser = SourceUserId Then
                ' Invoke runs checker_response1 on the form's thread and blocks this callback
                ' until it returns.
                theFrmMaker.Invoke(New WriteTomakergrid(AddressOf theFrmMaker.checker_response1), strMessage, strUser)

            End If

        Catch ex As Exception
            WriteLog("ERROR [" & Now() & "]: " & ex.Message.ToString, "")
        End Try

    End Sub

End Class
