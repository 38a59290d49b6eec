' Draws a group-box style frame with its caption around any control. RenderControlFrame uses the
' themed renderer when the application renders with visual styles. Otherwise it paints a two-tone
' etched border by hand: it draws the caption first, then clips the caption area out so the border
' line stops on either side of the text. Both paths follow the control's Enabled and RightToLeft
' settings, and hidePrefix hides the ampersand hotkey underline.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms.ComponentModel.Com2Interop

Imports System.Windows.Forms.VisualStyles
Imports System.Windows.Forms.ControlPaint

Public Class FrameRenderer

#Region " Public Interface "

    Public Shared Sub RenderControlFrame(ByVal g As Graphics, ByVal control As Control, Optional ByVal hidePrefix As Boolean = False)

        If System.Windows.Forms.Application.RenderWithVisualStyles Then
            Call DrawFrameWithVisualStyles(g, control, hidePrefix)
        Else
            Call DrawFrameTheHardWay(g, control, hidePrefix)
        End If

    End Sub

#End Region

#Region " Private Tools "

    Private Shared Sub DrawFrameWithVisualStyles(ByVal g As Graphics, ByVal control As Control, ByVal hidePrefix As Boolean)

        Dim flags As TextFormatFlags

        ' A disabled caption uses a darkened copy of the darker of BackColor and
        ' SystemColors.Control.
        Dim color As System.Drawing.Color = If(control.Enabled, control.ForeColor, ControlPaint.Dark(GetDarkestColor(control.BackColor, SystemColors.Control)))

        ' PreserveGraphicsClipping and PreserveGraphicsTranslateTransform make the caption respect
        ' any clip or offset the caller already set on g, and WordBreak lets a long caption wrap.
        flags = TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak Or _
                TextFormatFlags.PreserveGraphicsClipping Or _
                TextFormatFlags.PreserveGraphicsTranslateTransform

        If hidePrefix Then
            flags = flags Or TextFormatFlags.HidePrefix
        End If

        If control.RightToLeft = RightToLeft.Yes Then
            flags = flags Or TextFormatFlags.Right Or TextFormatFlags.RightToLeft
        End If

        ' The state argument selects the disabled theme part when the control is disabled.
        GroupBoxRenderer.DrawGroupBox(g, control.ClientRectangle, control.Text, control.Font, color, flags, If(control.Enabled, GroupBoxState.Normal, GroupBoxState.Disabled))

    End Sub

    Private Shared Sub DrawFrameTheHardWay _
    (ByVal g As Graphics, ByVal control As Control, ByVal hidePrefix As Boolean)

        Dim rect As Rectangle = control.ClientRectangle

        ' Both colours come from the first non-transparent BackColor up the parent chain: the
        ' border pens are derived from it, and a disabled caption is embossed against it.
        Dim focusBorderColor As Color = GetNonTransparentBackColor(control)
        Dim vbBackColor As Color = GetNonTransparentBackColor(control)

        ' The top border runs through the middle of the caption line. Example: a Font.Height of 13
        ' gives CInt(6.5), which rounds to even, so 6.
        Dim controlTopOffset As Integer = CInt(rect.Top + control.Font.Height / 2)
        Dim controlLeftOffset As Integer = 8

        Dim textRect As Rectangle
        If String.IsNullOrEmpty(control.Text) Then
            textRect = Rectangle.Empty
        Else
            textRect = rect
            Using foreBrush As New SolidBrush(control.ForeColor)
                Using format As New StringFormat
                    format.HotkeyPrefix = If(hidePrefix, Drawing.Text.HotkeyPrefix.Hide, Drawing.Text.HotkeyPrefix.Show)
                    If control.RightToLeft = RightToLeft.Yes Then
                        format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionRightToLeft
                    End If
                    format.Trimming = StringTrimming.Word

                    ' Measuring with rect.Width as the layout width wraps the caption to the
                    ' frame, and Size.Ceiling rounds the float size up so no text is cut off.
                    Dim textSize As Size = Size.Ceiling(g.MeasureString(control.Text, control.Font, rect.Width, format))
                    textRect.Width = textSize.Width
                    textRect.Height = textSize.Height

                    ' Example: with a 200-pixel client width and a 50-pixel caption, right-to-left
                    ' places the text at X = 200 - 50 - 8 = 142.
                    If control.RightToLeft = RightToLeft.Yes Then
                        textRect.X = rect.Right - textRect.Width - controlLeftOffset
                    Else
                        textRect.X += controlLeftOffset
                    End If

                    If control.Enabled Then
                        g.DrawString(control.Text, control.Font, foreBrush, textRect, format)
                    Else
                        ControlPaint.DrawStringDisabled(g, control.Text, control.Font, vbBackColor, textRect, format)
                    End If

                    ' Widening the caption box by one pixel on each side leaves a small gap
                    ' between the text and the border ends.
                    If textRect.Width > 0 Then
                        textRect.Inflate(1, 0)
                    End If
                End Using
            End Using
        End If

        Using lightBorder As New Pen(GetLightBorderColor(focusBorderColor))
            Using darkBorder As New Pen(GetDarkBorderColor(focusBorderColor))
                Dim oldClip As Region = g.Clip
                ' With a caption, the clip becomes the client area minus the caption box, so the
                ' top line is interrupted under the text. With no caption, textRect is empty and
                ' the border is drawn unbroken.
                If textRect.Width > 0 AndAlso textRect.Height > 0 Then
                    Using textRegion As New Region(rect)
                        textRegion.Exclude(textRect)
                        g.SetClip(textRegion, CombineMode.Replace)
                    End Using
                End If

                ' The dark rectangle is drawn over the light one, shifted one pixel up and left,
                ' which gives the etched two-line edge.
                Dim borderRect As Rectangle = Rectangle.FromLTRB(rect.Left + 1, controlTopOffset, rect.Width - 1, rect.Bottom - 1)
                g.DrawRectangle(lightBorder, borderRect)
                borderRect.Offset(-1, -1)
                g.DrawRectangle(darkBorder, borderRect)

                ' Restoring the saved clip keeps the caller's clip intact for later painting.
                g.SetClip(oldClip, CombineMode.Replace)
                oldClip.Dispose()

            End Using
        End Using

    End Sub

    Private Shared Function GetDarkBorderColor(ByVal baseColor As Color) As Color
        Return Dark(baseColor, 0)
    End Function

    Private Shared Function GetLightBorderColor(ByVal baseColor As Color) As Color
        Return Light(baseColor, 1)
    End Function

    ''' <summary>
    ''' Walks up the parents until it finds a BackColor with nonzero alpha. If every ancestor is
    ''' fully transparent, it uses SystemColors.Control; partly transparent colours are taken as
    ''' they are.
    ''' </summary>
    Private Shared Function GetNonTransparentBackColor(ByVal control As Control) As Color

        Dim parentControl As Control = control
        Dim color As Color = control.BackColor
        Do While color.A = 0 AndAlso parentControl IsNot Nothing
            parentControl = parentControl.Parent
            If parentControl IsNot Nothing Then
                color = parentControl.BackColor
            End If
        Loop

        If color.A = 0 Then
            color = SystemColors.Control
        End If

        Return color

    End Function

    ''' <summary>
    ''' Compares HSB brightness; on a tie the first colour wins.
    ''' </summary>
    Private Shared Function GetDarkestColor(ByVal color1 As System.Drawing.Color, ByVal color2 As System.Drawing.Color) As System.Drawing.Color

        If color1.GetBrightness() <= color2.GetBrightness Then
            Return color1
        End If

        Return color2
    End Function

#End Region

End Class
