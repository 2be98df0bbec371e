' Receives watch callbacks, and for update notifications reads two string fields from the message
' and passes them, joined by a comma, to the main form's fill_grid. Other message types are
' ignored, and exceptions are written to a log instead of propagating.
Option Strict Off
Option Explicit On

Imports System
Imports System.Text
Imports System.Windows.Forms

Imports com.prideren.omne.om

Imports com.prideren.omne.ose


Public Class MakerChecker
    Implements com.prideren.omne.ose.WatchCb
    Public Sub New()
    End Sub

    Public Overridable Sub notify(ByVal pOMNM As com.prideren.omne.om.OMNM, ByVal pMsgType As Integer, ByVal pWatchInfo As WatchInfo, ByVal pContext As Object) Implements com.prideren.omne.ose.WatchCb.notify
        Try
            Dim sbOmnmText As New System.Text.StringBuilder
            Select Case pMsgType
                ' Only updates are handled; all other types are ignored.
                Case OmneStreamEngine.UPDATE_CB
                    form_load_count(pOMNM)
            End Select
        Catch ex As Exception
            modGeneral.insToFile("FILE_NOTIFY", ex.Message.ToString & "[Maker_notify]", True)
        End Try
    End Sub
    Private Sub form_load_count(ByVal pOMNM As com.prideren.omne.om.OMNM)
        Try

            Dim ls_trnid As String = ""
            Dim ls_trntime As String = ""

            ' Appending "" turns a Nothing result into an empty string, so the joined value always
            ' has both parts.
            ls_trnid = pOMNM.OMgetDataString(13004, 0) & ""
            ls_trntime = pOMNM.OMgetDataString(51803, 0) & ""
            ' Invoke runs fill_grid on the thread that owns the form and blocks until it returns.
            theMDIform.Invoke(New WriteTocheckergrid(AddressOf theMDIform.fill_grid), New Object() {ls_trnid & "," & ls_trntime})
        Catch ex As Exception
            WriteLog("ERROR [" & Now & "]: " & ex.Message.ToString, "")
        End Try

    End Sub
End Class
