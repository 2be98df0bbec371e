Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Answers the program's message boxes while a test runs: each one that opens is read (its message
''' is kept in Texts) and closed, as a user pressing its first button would.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly PRI_oTimer As Threading.Timer

    Public Sub New()
        PRI_oTimer = New Threading.Timer(AddressOf Answer, Nothing, 100, 100)
    End Sub

    Private Sub Answer(ByVal oState As Object)
        For Each oForm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If oForm.GetType().Name.Contains("MessageBox") Then
                oForm.Invoke(New MethodInvoker(Sub()
                                                   SyncLock Texts
                                                       Texts.Add(String.Join(" ", TextsOf(oForm)))
                                                   End SyncLock
                                                   oForm.Close()
                                               End Sub))
            End If
        Next
    End Sub

    Private Shared Function TextsOf(ByVal oControl As Control) As IEnumerable(Of String)
        Dim asText As New List(Of String)
        For Each oChild As Control In oControl.Controls
            asText.AddRange(TextsOf(oChild))
        Next
        asText.Add(oControl.Text)
        ' the message itself is drawn, not held by a control: take the box's own string fields too
        For Each oField As Reflection.FieldInfo In oControl.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If oField.FieldType Is GetType(String) Then asText.Add(CStr(oField.GetValue(oControl)))
        Next
        Return asText
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        PRI_oTimer.Dispose()
    End Sub
End Class
