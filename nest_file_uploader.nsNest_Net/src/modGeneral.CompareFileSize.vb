' Checks whether a file under sAppPath meets the minimum size recorded for it in
' modDataset.ContractSizeTable, logging and returning False when the file is smaller or the check
' throws.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Net.Mail
Imports System.Data
Imports System.Data.SqlClient
Imports nest_file_uploader.Expander
Imports OmneStreamEngine.OfficeDocumentManipulation

Module modGeneral
    ''' <summary>
    ''' Joined directly in front of each file name with no separator added, so any trailing
    ''' separator must already be part of this value.
    ''' </summary>
    Public sAppPath As String

    Public Function compare_the_file_size(ByVal filename As String) As Boolean

        Try
            Dim oRow_fx() As System.Data.DataRow

            ' Single quotes are doubled so a name such as O'Neil still forms a valid Select filter
            ' literal.
            oRow_fx = modDataset.ContractSizeTable.Select("ContractFileName='" & Replace(Trim(filename), "'", "''") & "'")

            Dim size_in_the_repo As String
            Dim size_to_be_checked As Double
            Dim size_required As Double

            If oRow_fx.Length > 0 Then
                size_required = oRow_fx(0)("FileSize")
            Else
                ' With no matching row the minimum is 0, so every file passes.
                size_required = 0
            End If

            size_in_the_repo = GetFileSize(sAppPath & filename)
            If Len(size_in_the_repo) > 2 Then

                ' Drops the last three characters of the size text before converting it, so a
                ' 7-character text keeps its first 4 characters.
                size_to_be_checked = Mid(GetFileSize(sAppPath & filename), 1, Len(size_in_the_repo) - 3)
            Else
                size_to_be_checked = 0
            End If

            ' A size equal to the minimum passes.
            If size_to_be_checked < size_required Then
                WriteLog("Size of the file " & filename & " is " & size_to_be_checked & " MB . Its less then the minimum size mentioned " & size_required & "MB", "")
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            ' Any exception is reported the same way as a file that is too small.
            WriteLog("Size check of the file " & filename & " failed: " & ex.Message, "")
            Return False
        End Try
    End Function


End Module
