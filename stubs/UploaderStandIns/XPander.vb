' Stand-in for the Expander library's XPander control, which is not to be had here: a panel with
' a caption bar (as high as Padding.Top) and a border; Collapse hides the content and shrinks the
' panel to its caption, and a click on the caption opens it again (or collapses it).
Imports System.Drawing
Imports System.Windows.Forms

Namespace Expander
    Public Class XPander
        Inherits Panel

        Public Property BorderColor As Color = Color.Black
        Public Property CaptionColor As Color = SystemColors.ActiveCaption
        Public Property CaptionFont As Font = Control.DefaultFont
        Public Property CaptionText As String = ""
        Public Property CaptionTextColor As Color = SystemColors.ActiveCaptionText
        Public Property CaptionTextHighlightColor As Color = SystemColors.HotTrack
        Private PRI_bHot As Boolean
        Private PRI_iOpenHeight As Integer

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public Sub Collapse()
            If PRI_iOpenHeight = 0 Then PRI_iOpenHeight = Height
            For Each oCtl As Control In Controls
                oCtl.Visible = False
            Next
            Height = Padding.Top
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            If e.Y < Padding.Top Then
                If PRI_iOpenHeight = 0 Then
                    Collapse()
                Else
                    Height = PRI_iOpenHeight
                    PRI_iOpenHeight = 0
                    For Each oCtl As Control In Controls
                        oCtl.Visible = True
                    Next
                End If
            End If
            MyBase.OnMouseClick(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim oCaption As New Rectangle(0, 0, Width, Padding.Top)
            Using oBrush As New SolidBrush(CaptionColor)
                e.Graphics.FillRectangle(oBrush, oCaption)
            End Using
            TextRenderer.DrawText(e.Graphics, CaptionText, CaptionFont, oCaption, If(PRI_bHot, CaptionTextHighlightColor, CaptionTextColor), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, BorderColor, ButtonBorderStyle.Solid)
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            PRI_bHot = True
            Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            PRI_bHot = False
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub
    End Class
End Namespace
