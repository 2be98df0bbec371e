''' <summary>
''' The form of the menu "Corporate Action - PS03": the PS03 upload form under this name.
''' </summary>
Public Class frmCorpAct
    Inherits frmPS03Upload
End Class
