' Declares two Sub delegate types that pass a string, one also a user string.
Imports Expander.Compatibility

Imports System.reflection
Imports Microsoft.Office.Interop.Excel

Public Delegate Sub WriteTocheckergrid(ByVal StringForText As String)
Public Delegate Sub WriteTomakergrid(ByVal StringForText As String, ByVal StringUser As String)
