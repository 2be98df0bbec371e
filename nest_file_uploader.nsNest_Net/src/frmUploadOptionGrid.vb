''' <summary>
''' Shows each upload option with a per-option count in a two-column grid and loads the user list
''' into a combo box. Save joins the counts into a comma-separated string and sends that same string
''' for every user in ArrFUUser. The counts come from the shared UploaderRolescount string, matched
''' to UploaderOptionList by position.
''' </summary>
Public Class frmUploadOptionGrid

    Private Sub frmUploadOptionGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim row As String()

        DataGridView1.ColumnCount = UploaderOptionList.Count

        ' This overrides the count set on the line above, so the grid always ends up with exactly
        ' two columns.
        DataGridView1.ColumnCount = 2
        DataGridView1.Columns(0).Name = "Header"

        DataGridView1.Columns(0).MinimumWidth = 250
        DataGridView1.Columns(0).ReadOnly = True
        DataGridView1.Columns(1).Name = "Count"
        Dim max As Integer = UploaderOptionList.Count

        Dim ArrStr() As String = Split(UploaderRolescount, ",")

        ' Counts are used only when the string splits into at least two parts. Otherwise every
        ' option is shown with a count of 0.
        If UBound(ArrStr) > 0 Then
            For i As Integer = 0 To max - 1

                ' When there are fewer counts than options, ArrStr(i) throws and that option's row
                ' is quietly skipped.
                Try
                    row = New String() {UploaderOptionList(i), ArrStr(i)}
                    DataGridView1.Rows.Add(row)
                Catch ex As Exception

                End Try
            Next
        Else
            For i As Integer = 0 To max - 1

                row = New String() {UploaderOptionList(i), 0}
                DataGridView1.Rows.Add(row)
            Next
        End If

        boolAllUsers = False
        ArrFUUser.Clear()
        omGetAllUsersFU(Trim(SourceUserId))
        ' Waits with DoEvents until boolAllUsers turns True before reading ArrFUUser.
        Do While boolAllUsers = False : Application.DoEvents() : Loop

        cmbUser.Items.Clear()


        For i As Integer = 0 To ArrFUUser.Count - 1
            cmbUser.Items.Add(ArrFUUser(i))
        Next


    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub cmbUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUser.SelectedIndexChanged

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strCount As String

        ' Leaves out the last grid row. Each value is prefixed with a comma, so counts 5 and 10
        ' give ",5,10".
        For i As Integer = 0 To DataGridView1.RowCount - 2
            strCount = strCount & "," & DataGridView1(1, i).Value
        Next
        ' Drops the leading comma, so ",5,10" becomes "5,10".
        strCount = Mid(strCount, 2, Len(strCount))

        For i As Integer = 0 To ArrFUUser.Count - 1
            ReqUploadCountSetting(ArrFUUser(i), strCount)
        Next

        WriteLog("Uploader Max row Count for updated", "")
    End Sub
End Class
