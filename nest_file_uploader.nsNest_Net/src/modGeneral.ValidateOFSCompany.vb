' Checks uploaded rows and writes the results to the list boxes on theFileUploadForm. One routine
' takes a single pipe-delimited row and picks fields based on the exchange chosen in cmbExchange.
' It asks GetToken for a match: matched rows go to the fine list with the token appended, and
' unmatched or failing rows go to the error list. The other routine walks every row of
' File_To_DataTable and checks that its required columns are not blank. It marks failing rows in
' place and updates the module counters lValidateErrorCount and om_count, while both routines
' count a row's problems in iErrorRow.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Data.SqlClient
Imports ICSharpCode
Imports System.IO.Path
Imports System.IO.File
Imports nest_file_uploader.nsNest_Net.Excel
Imports Expander
Imports System.Web.Mail


Partial Module modGeneral

    ''' <summary>
    ''' iErrorRow is passed by reference and goes up by one per rejected row, not per problem,
    ''' because the mismatch path and the exception path each add exactly one.
    ''' </summary>
    Public Function CheckAddmrvGroups(ByVal strRow As String, ByVal iline As Integer, ByRef iErrorRow As Integer)
        Try
            Dim fileArray() As String
            ' Field positions depend on the selected exchange. A row with too few fields throws,
            ' shows a message box, and is reported in the error list.
            fileArray = Split(strRow, "|")
            Dim rowFields() As String
            Dim result As String

            ' Each exchange sends a different set of fields to GetToken's argument slots. For
            ' example, an NSEFO row "A|B|C|D|E" passes B as the second argument, A as the fourth,
            ' and C, D and E as the fifth to seventh.
            If theFileUploadForm.cmbExchange.Text = "NSE" Then
                result = GetToken(Trim(theFileUploadForm.cmbExchange.Text), Trim(fileArray(0)), Trim(fileArray(1)), "", "", 0, "", "", "", "", "", "")
            End If
            If theFileUploadForm.cmbExchange.Text = "NSEFO" Or theFileUploadForm.cmbExchange.Text = "NCDEX" Or theFileUploadForm.cmbExchange.Text = "CDS" Then
                result = GetToken(Trim(theFileUploadForm.cmbExchange.Text), Trim(fileArray(1)), "", Trim(fileArray(0)), Trim(fileArray(2)), Trim(fileArray(3)), Trim(fileArray(4)), "", "", "", "", "")
            End If
            If theFileUploadForm.cmbExchange.Text = "MCX" Then
                result = GetToken(Trim(theFileUploadForm.cmbExchange.Text), Trim(fileArray(1)), "", Trim(fileArray(0)), "", 0, "", Trim(fileArray(2)), Trim(fileArray(3)), "", "", "")
            End If

            If theFileUploadForm.cmbExchange.Text = "DGCX" Then
                result = GetToken(Trim(theFileUploadForm.cmbExchange.Text), "", "", "", Trim(fileArray(3)), Trim(fileArray(4)), Trim(fileArray(5)), "", "", Trim(fileArray(0)), Trim(fileArray(1)), "")
            End If
            ' If cmbExchange holds none of the listed exchanges, result is never assigned. VB
            ' treats a Nothing string as equal to "", so such a row is also reported as a
            ' mismatch.
            If result = "" Then
                theFileUploadForm.lstValidationError.Items.Add("Mismatch with the Contract file uploaded " & iline)
                theFileUploadForm.lstValidationError.Items.Add(strRow)
                theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                iErrorRow = iErrorRow + 1
            Else
                ' GetToken's result may be comma-separated, and only its first entry is kept, so
                ' "1234,XYZ" becomes "1234". A result with no comma is kept whole.
                rowFields = Split(result, ",")
                If UBound(rowFields) > 0 Then
                    result = rowFields(0)
                End If
                ' Accepted rows keep their original text, with the resolved value added as one
                ' more pipe-delimited field.
                theFileUploadForm.lstValidationFine.Items.Add(strRow & "|" & result)
            End If
        Catch ex As Exception
            ' The message box waits until it is dismissed. The row is then logged the same way as
            ' a mismatch, but with the exception text instead.
            MsgBox(ex.Message)
            theFileUploadForm.lstValidationError.Items.Add("Error in row " & iline & ": " & ex.Message)
            theFileUploadForm.lstValidationError.Items.Add(strRow)
            theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
            iErrorRow = iErrorRow + 1
        End Try

    End Function

    ''' <summary>
    ''' The Try wraps the whole loop, so an exception shows its message and stops validation for
    ''' every remaining row. Rows already checked keep their marks and counts.
    ''' </summary>
    Public Function Check_OFS_Add_Modify_Company(ByVal strMode As String)
        Try
            Dim lInputRows As Integer
            Dim sCompanyId As String
            lInputRows = File_To_DataTable.Rows.Count
            For p As Integer = 0 To lInputRows - 1
                ' iErrorRow is reset for each row, so the check after the column tests judges each
                ' row only on its own blank fields.
                iErrorRow = 0
                ' Column 15 supplies the label used in every message for this row. Messages
                ' therefore name the row by that value, not by its position p in the table.
                sCompanyId = File_To_DataTable.Rows(p).Item(15)
                If Trim(File_To_DataTable.Rows(p).Item(0)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Company Id field is blank in Row " & sCompanyId) 'stores value into listbox on the form
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(1)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Company Name field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(2)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Customer Reference  field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(3)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("ComplianceOfficer  field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(4)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Address 1 field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(5)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Address 2 field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(6)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("City field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(7)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Zip field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(8)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("State field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(9)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Country field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(10)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Phone field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(11)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Cell field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(12)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Email field is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If
                If Trim(File_To_DataTable.Rows(p).Item(13)) = "" Then
                    theFileUploadForm.lstValidationError.Items.Add("Web Site is blank in Row " & sCompanyId)
                    iErrorRow = iErrorRow + 1
                End If

                ' A row with one or more blank columns has column 0 overwritten with
                ' "VALIDATE_ERROR", which marks it as failed in the table itself, and its column
                ' 16 is listed below its messages. lValidateErrorCount counts failed rows, not
                ' blank fields, and om_count counts rows with no blanks.
                If iErrorRow <> 0 Then
                    File_To_DataTable.Rows(p).Item(0) = "VALIDATE_ERROR"
                    lValidateErrorCount = lValidateErrorCount + 1
                    theFileUploadForm.lstValidationError.Items.Add(File_To_DataTable.Rows(p).Item(16))
                    theFileUploadForm.lstValidationError.Items.Add("------------------------------------------")
                Else
                    om_count = om_count + 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

End Module
