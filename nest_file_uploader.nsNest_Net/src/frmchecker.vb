''' <summary>
''' Lets a checker approve or reject the selected row of a grid of maker entries. Loading publishes
''' the form through the shared `thefrmchecker` and `boolchecker_form`, and closing clears the flag.
''' Approve removes every `makerTable` row that matches the grid's user id and file name, then sends
''' the decision through `Req_checker` and logs it. Reject logs first, then deletes the `makerTable`
''' row at the grid row's index, then sends the decision.
''' </summary>
Public Class frmchecker

    Private Sub frmchecker_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clearing the shared flag tells other code this form is no longer open.
        boolchecker_form = False
        MyBase.Dispose()
    End Sub

    Private Sub frmchecker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        thefrmchecker = Me
        boolchecker_form = True
    End Sub

    Function load_details(ByVal struserid As String, ByVal strheader As String, ByVal rowcount As Integer, ByVal row_limit As Integer)
        Try
            ' The column names come from the argument values, so the integers `rowcount` and
            ' `row_limit` become names as text; for example, 5 becomes "5".
            DataGridView1.ColumnCount = 4
            DataGridView1.Columns(0).Name = struserid
            DataGridView1.Columns(1).Name = strheader
            DataGridView1.Columns(2).Name = rowcount
            DataGridView1.Columns(3).Name = row_limit
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.Columns(3).ReadOnly = True
            DataGridView1.ReadOnly = True
        Catch Exp As Exception
            MsgBox(Exp.Message)
        End Try
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            With DataGridView1
                ' Acts on the row of the current cell. With no cell selected, the failure is shown
                ' by the `MsgBox` below.
                Dim clickindex As Integer = .CurrentCell.RowIndex
                Dim struserid, strfilename, strfiledestination As String
                boolmaker_checker = "Approve"
                ' A null user id ends the click with no request and no log.
                If IsDBNull(.Item(0, clickindex).Value) = True Then Exit Sub
                struserid = .Item(0, clickindex).Value
                strfilename = .Item(1, clickindex).Value
                ' The destination is read from column index 4, a fifth column beyond the four that
                ' `load_details` sets up.
                strfiledestination = .Item(4, clickindex).Value

                ' Walking backwards keeps `RemoveAt` from shifting rows not yet checked, so every
                ' matching row is removed. Only the grid values are trimmed.
                For i As Integer = (makerTable.Rows.Count - 1) To 0 Step -1
                    If IsDBNull(makerTable.Rows(i).Item("UserId")) = True Then GoTo n
                    If makerTable.Rows(i).Item("UserId") = Trim(struserid) And makerTable.Rows(i).Item("FileName") = Trim(strfilename) Then makerTable.Rows.RemoveAt(i)
n:              Next

                Req_checker("Approve", struserid, strfiledestination)
                WriteLog(struserid + "," + strfilename + ": Approved", "")
            End With

        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            With DataGridView1
                Dim clickindex As Integer = .CurrentCell.RowIndex
                Dim struserid, strfiledestination As String
                boolmaker_checker = "Reject"
                struserid = .Item(0, clickindex).Value
                strfiledestination = .Item(4, clickindex).Value
                WriteLog(struserid + "," & .Item(1, clickindex).Value & ": Rejected", "")
                ' The row is picked by grid index, not by user id or file name.
                makerTable.Rows(clickindex).Delete()
                Req_checker("Reject", struserid, strfiledestination)
            End With

        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub
End Class
