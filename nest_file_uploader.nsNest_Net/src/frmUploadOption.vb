''' <summary>
''' Lets an operator choose a user and edit that user's upload options as a checked list, then send
''' them back as a role string. The string holds an enable flag, a "|", and one "1" or "0" per
''' option in list order. Choosing a user in the combo box fetches and decodes that string. Save
''' rebuilds it from the checkboxes. Each request sets shared lists, strings and flags, and every
''' step waits on its flag before it reads the result.
''' </summary>
Public Class frmUploadOption

    Private Sub frmUploadOption_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is reset before the request so that a True left over from an earlier request
        ' cannot end the wait at once.
        boolAllUsers = False
        ArrFUUser.Clear()
        omGetAllUsersFU(Trim(SourceUserId))
        ' Blocks here while still pumping window messages, and goes on only once boolAllUsers
        ' turns True and ArrFUUser holds the user list.
        Do While boolAllUsers = False : Application.DoEvents() : Loop

        cmbUser.Items.Clear()


        For i As Integer = 0 To ArrFUUser.Count - 1
            cmbUser.Items.Add(ArrFUUser(i))
        Next

    End Sub


    Private Sub LoadOptions()
        Try

            Dim file As System.IO.StreamReader
            Dim FileName As String

            Dim Count As Integer = 0
            ' A missing file shows a message and returns, so the checklist is left as it was.
            If System.IO.File.Exists(sAppPath & "UploadOption.txt") = True Then
                file = System.IO.File.OpenText(sAppPath & "UploadOption.txt")

            Else : MsgBox("UploadOption.txt File does not exists", MsgBoxStyle.OkOnly, "Nest_File_Uploader") : Exit Sub
            End If

            FileName = file.ReadLine()

            Do Until FileName Is Nothing
                ' Each line is expected as "name|flag". Flag 1 adds the name checked and any other
                ' flag adds it unchecked, so "Upload|1" gives a checked "Upload" item.
                Dim ArrStr() As String = Split(FileName, "|")
                If ArrStr(1) = 1 Then
                    chkListMenuOption.Items.Add(ArrStr(0), True)
                Else
                    chkListMenuOption.Items.Add(ArrStr(0), False)
                End If
                FileName = file.ReadLine()

            Loop
            file.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strRoles As String
        Dim StrItem As String
        ' Builds one character per list item in display order. For example, checked, unchecked,
        ' checked gives "101".
        For Count As Integer = 0 To chkListMenuOption.Items.Count - 1
            StrItem = chkListMenuOption.Items(Count)
            If chkListMenuOption.GetItemChecked(Count) = True Then
                strRoles = strRoles & "1"

            Else
                strRoles = strRoles & "0"

            End If

        Next
        '--------------------checking enabling/disabling option
        If chkOpt.Checked = True Then
            ' Puts the enable flag in front of the bits, so with chkOpt ticked "101" becomes
            ' "1|101", the same layout that cmbUser_SelectedIndexChanged splits apart.
            strRoles = "1" & "|" & strRoles

        ElseIf chkOpt.Checked = False Then
            strRoles = "0" & "|" & strRoles

        End If

        ' After the prefix is added strRoles is never blank, so in practice only an empty user
        ' name stops the send.
        If Trim(cmbUser.Text) <> "" And Trim(strRoles) <> "" Then
            ReqDealerUploaderRoles(cmbUser.Text, strRoles)
            WriteLog("Uploader Roles for " & cmbUser.Text & " updated", "")
        End If


    End Sub

    Private Sub chkALL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkALL.CheckedChanged
        If chkALL.Checked = True Then
            For Count As Integer = 0 To chkListMenuOption.Items.Count - 1
                chkListMenuOption.SetItemChecked(Count, True)
            Next
        Else
            For Count As Integer = 0 To chkListMenuOption.Items.Count - 1
                chkListMenuOption.SetItemChecked(Count, False)
            Next

        End If
    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub


    Private Sub cmbUser_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUser.LostFocus

    End Sub

    Private Sub cmbUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUser.SelectedIndexChanged
        ' Clearing the result and the flag first means the wait below ends only on a fresh reply
        ' for this user.
        UploaderRoles1 = ""
        boolUploaderRoles = False

        If cmbUser.SelectedIndex >= 0 Then
            omGetUserRoledetail(Trim(cmbUser.Text))

            ' Waits until boolUploaderRoles turns True, meaning UploaderRoles1 holds this user's
            ' role string.
            Do While boolUploaderRoles = False
            Loop

        End If
        chkOpt.Checked = False
        '------------------checking whether upload options are enabled or disabled
        Dim ArrStr() As String = Split(UploaderRoles1, "|")

        ' This runs only when the string contains a "|". For "1|10" chkOpt is ticked and
        ' UploaderRoles1 becomes "10". With no "|" the whole string is used as the bits and chkOpt
        ' stays unticked.
        If UBound(ArrStr) > 0 Then
            If ArrStr(0) = 1 Then
                chkOpt.Checked = True
            Else
                chkOpt.Checked = False
            End If
            UploaderRoles1 = ArrStr(1)

        End If

        '-----------------listing the upload options
        Dim Max As Integer = UploaderOptionList.Count
        chkListMenuOption.Items.Clear()
        ' Rebuilds the list from UploaderOptionList with every item unchecked, so options that
        ' have no matching bit stay unchecked.
        For count1 As Integer = 1 To Max
            chkListMenuOption.Items.Add(UploaderOptionList(count1 - 1), False)
        Next

        Dim MaxLen As Integer = Len(UploaderRoles1)

        ' Bits beyond the number of options are ignored. With 3 options and "10110" only "101" is
        ' applied.
        If Len(UploaderRoles1) > Max Then
            MaxLen = Max
        End If

        ' Character n of the bits sets item n-1. For "10" with 3 options, item 0 is checked, item
        ' 1 is unchecked and item 2 stays unchecked.
        For Count As Integer = 1 To MaxLen
            If Mid(UploaderRoles1, Count, 1) = 1 Then
                chkListMenuOption.SetItemChecked(Count - 1, True)
            ElseIf Mid(UploaderRoles1, Count, 1) = 0 Then
                chkListMenuOption.SetItemChecked(Count - 1, False)
            End If
        Next

    End Sub
    '--------------------------get the user's role
    Private Sub btn_report_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_report.Click
        Try
            ' Resets the detail flag and clears ArrFUUser before the report request, then waits
            ' with DoEvents until boolAllUsersDetail turns True.
            boolAllUsersDetail = False
            ArrFUUser.Clear()
            omGetAllUsersReportFU(Trim(SourceUserId))
            Do While boolAllUsersDetail = False : Application.DoEvents() : Loop


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
