''' <summary>
''' A panel that lets its children set their own widths, moving down rows and centering
''' each row when there are too many children to fit across the width of the panel.
''' </summary>
<System.ComponentModel.Designer(GetType(System.Windows.Forms.Design.DocumentDesigner), GetType(System.ComponentModel.Design.IRootDesigner))> _
<System.ComponentModel.DesignerCategory("UserControl")> _
Partial Public Class CenteredFlowLayoutPanel
    Inherits BasePanel

    Private suspendPaint As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Custom placement runs only for bounds changes while the panel is visible. All other
    ''' layout requests go to the base panel, so a hidden panel is not rearranged.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)

        ' Layout the children when the panel's bounds change
        If Me.Visible AndAlso levent.AffectedProperty IsNot Nothing AndAlso levent.AffectedProperty.ToLower = "bounds" Then

            Dim startY As Integer = Me.Padding.Top, _
                maxRight As Integer = 0, _
                rowHeight As Integer = 0, _
                nextControlWidth As Integer, _
                targetWidth As Integer = Me.ClientSize.Width - Me.Padding.Horizontal, _
                leftControlsOnThisLine As New List(Of Control)

            ' Hidden while the children move so that intermediate positions are not painted.
            Me.Visible = False
            For Each c As Control In MyBase.Controls
                nextControlWidth = c.Width + c.Margin.Horizontal
                ' A wrap starts a new row below the tallest control seen so far.
                If maxRight + nextControlWidth > targetWidth Then
                    startY += rowHeight

                    maxRight = 0
                    leftControlsOnThisLine.Clear()
                End If

                ' Example: targetWidth 384 and a 100-wide control with a 3+3 margin (106). The
                ' first control on a row goes to (384-106)/2 = 139. The next one shifts it
                ' left by 53 to 86 and is placed at its right edge, 186.
                Dim newLoc As New Point(Math.Max((targetWidth - nextControlWidth) / 2 + Me.Padding.Left, MoveControlsLeft(nextControlWidth / 2, leftControlsOnThisLine)), startY + c.Margin.Top)

                ' ResumeLayout(False) moves the child without running a layout pass inside it.
                c.SuspendLayout()
                c.Location = newLoc
                c.ResumeLayout(False)

                maxRight += nextControlWidth
                rowHeight = Math.Max(c.Height + c.Margin.Vertical, rowHeight)

                leftControlsOnThisLine.Add(c)
            Next

            Me.Visible = True

        Else
            MyBase.OnLayout(levent)
        End If

    End Sub

    ''' <summary>
    ''' Shifts every control already on the row to the left and returns the last one's Right, or
    ''' 0 for an empty row.
    ''' </summary>
    Private Function MoveControlsLeft(ByVal moveAmount As Integer, ByVal controls As List(Of Control)) As Integer
        Dim controlRight As Integer
        For Each c As Control In controls
            c.Left -= moveAmount
            controlRight = c.Right
        Next
        Return controlRight
    End Function

End Class
