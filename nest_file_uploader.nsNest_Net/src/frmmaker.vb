''' <summary>
''' Runs a maker-checker approval: Authenticate sends the user id, file type, count and limit with
''' an action word through Req_maker and marks the request pending. A checker reply arrives through
''' checker_response1, and only an "Approve" reply reveals Continue. The shared boolmaker holds the
''' outcome: empty while pending, then "Continue" or "Cancel".
''' </summary>
Public Class frmmaker

    Private Sub frmmaker_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A close without Continue or Cancel is still recorded as "Cancel".
        If boolmaker = "" Then
            boolmaker = "Cancel"
        End If
    End Sub

    Private Sub frmmaker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        boolmaker = ""
        lbl_status.Text = ""
        btn_authenticate.Enabled = True
        btn_continue.Visible = False
        ' Keeps this form instance in a shared variable.
        thefrmmaker = Me
    End Sub

    Private Sub btn_authenticate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_authenticate.Click
        Try
            Dim str_str As String
            ' Fields are comma-separated, e.g. "u1,csv,10,500,Authenticate", so a comma typed into
            ' a text box adds an extra field.
            str_str = SourceUserId & "," & txtfiletype.Text & "," & txtcount.Text & "," & txtlimit.Text & ",Authenticate"
            Req_maker(str_str)
            boolmaker = ""
            lbl_status.Text = "Authenticate Pending"
            ' Disabled until the form reloads, which blocks duplicate requests.
            btn_authenticate.Enabled = False
            WriteLog("Send to Checker " & str_str, "")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Try
            Dim str_str As String
            str_str = SourceUserId & "," & txtfiletype.Text & "," & txtcount.Text & "," & txtlimit.Text & ",Cancel"
            Req_maker(str_str)
            ' Set before Close so the FormClosed handler keeps "Cancel".
            boolmaker = "Cancel"
            WriteLog("Checker Approval Canceled by  " & SourceUserId, "")
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub checker_response1(ByVal str_comment As String, ByVal str_userid As String)
        Try
            lbl_status.Text = str_comment
            ' Any reply is shown as status, but only the exact text "Approve" reveals Continue.
            If str_comment = "Approve" Then
                btn_continue.Visible = True
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btn_continue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_continue.Click
        boolmaker = "Continue"
        Me.Close()
    End Sub
End Class
