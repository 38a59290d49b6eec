' Draws TabStrip tabs as slanted buttons with a cut top-left corner, and draws the strip's lower
' border line with a gap under the selected tab. Each override casts the ToolStrip to TabStrip and
' the item to Tab. When a cast fails, the text, image and button-background overrides keep the
' base renderer's layout, and the border override draws nothing. Text and image placement both
' start from TabOverlap, and the text is shifted by IMG_WIDTH so it starts past the icon. All
' colors come from the renderer's ColorTable.
Imports System.Drawing.Drawing2D

Friend Class TabStripProfessionalRenderer
    Inherits System.Windows.Forms.ToolStripProfessionalRenderer

    ''' <summary>
    ''' Indices into the corner array built in OnRenderButtonBackground, in the order bottom-left,
    ''' top-left, top-right, bottom-right.
    ''' </summary>
    Private Const BOTTOM_LEFT As Integer = 0
    Private Const TOP_LEFT As Integer = 1
    Private Const TOP_RIGHT As Integer = 2
    Private Const BOTTOM_RIGHT As Integer = 3

    ''' <summary>
    ''' Room reserved for a tab's icon: OnRenderItemText shifts text right by IMG_WIDTH when the tab
    ''' has an image, and OnRenderItemImage places the icon IMG_LEFT_PADDING pixels past the
    ''' overlap.
    ''' </summary>
    Private Const IMG_WIDTH As Integer = 12
    Private Const IMG_LEFT_PADDING As Integer = 4

    Public Sub New()
        MyBase.New()
        ' Disables the base renderer's rounded edges, since tab outlines and the strip border are
        ' drawn by the overrides below.
        Me.RoundedEdges = False
    End Sub


    ''' <summary>
    ''' Rebuilds the text rectangle so text starts after the tab's overlap, its left padding and, if
    ''' present, its icon. Example: TabOverlap 10, Padding.Left 3 and an image give X = 10 + 3 + 12
    ''' = 25.
    ''' </summary>
    Protected Overrides Sub OnRenderItemText(ByVal e As System.Windows.Forms.ToolStripItemTextRenderEventArgs)
        Dim Parent As TabStrip = TryCast(e.ToolStrip, TabStrip)
        Dim Item As Tab = TryCast(e.Item, Tab)
        Dim rect As Rectangle = e.TextRectangle
        Dim flags As TextFormatFlags = e.TextFormat

        flags = e.TextFormat And Not TextFormatFlags.HorizontalCenter 'we always left-align

        If (Parent IsNot Nothing AndAlso Item IsNot Nothing) Then

            rect.X = Parent.TabOverlap + Item.Padding.Left

            If Item.Image IsNot Nothing Then
                rect.X += IMG_WIDTH
            End If

            ' The width becomes the measured string width, converted from Single to Integer,
            ' instead of the width from the base layout.
            rect.Width = e.Graphics.MeasureString(Item.Text, e.TextFont).Width

            ' A new args object is the way the adjusted rectangle reaches the base renderer.
            MyBase.OnRenderItemText(New ToolStripItemTextRenderEventArgs(e.Graphics, e.Item, e.Text, rect, e.TextColor, e.TextFont, e.TextFormat))

        Else
            MyBase.OnRenderItemText(e)
        End If

    End Sub

    ''' <summary>
    ''' Moves a tab's icon to a fixed slot at X = TabOverlap + 4 with width 12, so with TabOverlap
    ''' 10 the icon spans x 14 to 26. Y and height stay as the base layout gave them.
    ''' </summary>
    Protected Overrides Sub OnRenderItemImage(ByVal e As System.Windows.Forms.ToolStripItemImageRenderEventArgs)

        Dim Parent As TabStrip = TryCast(e.ToolStrip, TabStrip)
        Dim Item As Tab = TryCast(e.Item, Tab)

        Dim imageRect As Rectangle = e.ImageRectangle

        If Parent IsNot Nothing AndAlso Item IsNot Nothing Then

            ' An empty image rectangle is passed through unchanged. Otherwise the image sits
            ' IMG_LEFT_PADDING pixels past the tab overlap and is IMG_WIDTH wide.
            If Not imageRect.Size.IsEmpty Then
                'Item seems visible                
                imageRect.X = Parent.TabOverlap + IMG_LEFT_PADDING
                imageRect.Width = IMG_WIDTH

            End If
        End If

        ' Always delegates the drawing to the base renderer: with the adjusted rectangle for a
        ' visible tab, and with the original one otherwise.
        MyBase.OnRenderItemImage(New ToolStripItemImageRenderEventArgs(e.Graphics, e.Item, e.Image, imageRect))

    End Sub

    ''' <summary>
    ''' Fills and outlines a Tab as a trapezoid. Its left edge rises at 45 degrees because the
    ''' top-left corner sits Item.Height pixels to the right of the bottom-left corner.
    ''' </summary>
    Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        Dim bounds As Rectangle
        Dim g As Graphics
        Dim Parent As TabStrip = TryCast(e.ToolStrip, TabStrip)
        Dim Item As Tab = TryCast(e.Item, Tab)

        ' Items that are not a Tab, and hidden tabs, get the base button background.
        If Item Is Nothing OrElse Not Item.Visible Then
            MyBase.OnRenderButtonBackground(e)
            Return
        End If

        ' get the points for graphics
        Dim pos As Point = Point.Empty
        Dim stripItem As ToolStripItem = e.Item
        ' Bounds are anchored at (0,0) and sized by the item's preferred width and its current
        ' height.
        bounds = New Rectangle(pos, New Size(stripItem.GetPreferredSize(e.ToolStrip.ClientRectangle.Size).Width, e.Item.Size.Height))

        If Parent IsNot Nothing Then
            g = e.Graphics
            ' #2 Draw selected / pressed state if we're on a button.                        
            Dim points() As Point = {New Point(0, bounds.Bottom), New Point(Item.Height, bounds.Top), New Point(bounds.Right - 1, bounds.Top), New Point(bounds.Right - 1, bounds.Bottom)}
            Dim topLeftCorner As Point = points(TOP_LEFT)
            Dim topRightCorner As Point = points(TOP_RIGHT)

            ' The polygon replaces the sharp top-left corner with a chamfer. With height 20 and
            ' preferred width 80, the corners are (0,20), (20,0), (79,0), (79,20), and the polygon
            ' runs (0,20), (18,2), (22,0), (79,0), (79,20).
            Dim polygon() As Point = {points(BOTTOM_LEFT), New Point(topLeftCorner.X - 2, topLeftCorner.Y + 2), New Point(topLeftCorner.X + 2, topLeftCorner.Y), New Point(topRightCorner.X, topRightCorner.Y), New Point(points(BOTTOM_RIGHT).X, points(BOTTOM_RIGHT).Y)}

            Dim grad_rect As Rectangle = bounds

            ' An unselected tab uses the menu strip gradient reversed, with End at the top and
            ' Begin at the bottom. A tab that is selected but not checked uses the selected-button
            ' gradient instead.
            Dim topColor As Color = Me.ColorTable.MenuStripGradientEnd
            Dim bottomColor As Color = Me.ColorTable.MenuStripGradientBegin

            If Item.Selected And Not Item.Checked Then
                topColor = Me.ColorTable.ButtonSelectedGradientBegin
                bottomColor = Me.ColorTable.ButtonSelectedGradientEnd
            End If

            ' The brush spans the whole bounds rectangle, so the gradient covers the full tab
            ' height even where the polygon leaves the corner unfilled.
            Using b As New LinearGradientBrush(grad_rect, topColor, bottomColor, LinearGradientMode.Vertical)
                g.FillPolygon(b, polygon)
            End Using

            ' Outlines are drawn after the fill so they stay on top, and most border strokes get a
            ' GripLight stroke one pixel inside them.
            Using border As New Pen(Me.ColorTable.ButtonSelectedBorder), hilight As New Pen(Me.ColorTable.GripLight)
                ' side
                Dim p1 As Point = points(BOTTOM_LEFT)
                Dim p2 As Point = topLeftCorner
                p2.Offset(-2, 2)
                ' With the example corners, the side runs from (0,20) to (18,2), and its highlight
                ' runs from (1,20) to (19,2).
                g.DrawLine(border, p1, p2)
                p1.Offset(1, 0)
                p2.Offset(1, 0)
                g.DrawLine(hilight, p1, p2)

                ' top-left rounded corner
                p1 = topLeftCorner
                p1.Offset(0, 1)
                p2 = p1
                p2.X += 1
                ' Two-pixel strokes step around the chamfer. With top-left at (20,0), they land at
                ' (20,1)-(21,1) and (18,2)-(19,2) in border color, then at (20,2)-(21,2) and
                ' (18,3)-(19,3) in highlight color.
                g.DrawLine(border, p1, p2)

                p1.Offset(-2, 1)
                p2.Offset(-2, 1)
                g.DrawLine(border, p1, p2)

                p1.Offset(2, 0)
                p2.Offset(2, 0)
                g.DrawLine(hilight, p1, p2)

                p1.Offset(-2, 1)
                p2.Offset(-2, 1)
                g.DrawLine(hilight, p1, p2)


                ' top
                p1 = topLeftCorner
                p2 = topRightCorner
                p1.Offset(2, 0)
                p2.Offset(-2, 0)
                ' The top edge stops 2 pixels short of both corners, (22,0) to (77,0) in the
                ' example, and its highlight lies on row 1.
                g.DrawLine(border, p1, p2)
                p1.Offset(0, 1)
                p2.Offset(0, 1)
                g.DrawLine(hilight, p1, p2)

                ' right
                p1 = New Point(topRightCorner.X, topRightCorner.Y + 2)
                p2 = points(BOTTOM_RIGHT)

                ' The right edge starts 2 pixels below the top-right corner, (79,2) to (79,20) in
                ' the example.
                g.DrawLine(border, p1, p2)

                ' fix the stair-step by erasing the bottom-left pixel on the border and
                ' then recoloring the gradient background.
                Using bg As Brush = New SolidBrush(border.Color)
                    ' In the example this pixel is (78,1).
                    g.FillRectangle(bg, p1.X - 1, p1.Y - 1, 1, 1)
                End Using

                ' recolor the little gutter we just made next to the menu.
                Using pressedhilight As Pen = New Pen(Me.ColorTable.ButtonPressedHighlight), bg As Brush = New SolidBrush(pressedhilight.Color)
                    ' Shifting one column left puts the pressed-highlight line at x 78, from
                    ' (78,2) to (78,20), and the single pixel at (77,1).
                    p1.Offset(-1, 0)
                    p2.Offset(-1, 0)

                    g.DrawLine(pressedhilight, p1, p2)
                    g.FillRectangle(bg, p1.X - 1, p1.Y - 1, 1, 1)
                End Using
            End Using

            points(BOTTOM_LEFT).Offset(1, 0)
            points(TOP_LEFT).Offset(1, 0)
        Else
            MyBase.OnRenderButtonBackground(e)
        End If

    End Sub

    ''' <summary>
    ''' Draws a border line near the strip's bottom, with a GripLight line one row below it. When a
    ''' selected tab is available, the line is split so that nothing is drawn beneath that tab.
    ''' </summary>
    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        ' first, figure out where the gutter points are relative to the menu.
        Dim topRight As Point
        Dim topLeft As Point
        Dim bottomLeft As Point
        Dim bottomRight As Point
        Dim bufferPadding As Rectangle
        Dim g As Graphics

        Dim Parent As TabStrip = TryCast(e.ToolStrip, TabStrip)
        Using border As New Pen(Me.ColorTable.ButtonSelectedBorder), hilight As New Pen(Me.ColorTable.GripLight)
            If Parent IsNot Nothing Then

                Dim selectedTab As Tab = Parent.SelectedTab
                Dim clientBounds As Rectangle = Parent.ClientRectangle
                Dim pageBounds As Rectangle = Parent.DisplayRectangle
                g = e.Graphics
                ' Without an available selected tab, the line spans the full width at
                ' DisplayRectangle.Bottom.
                If selectedTab Is Nothing OrElse Not selectedTab.Available Then

                    'the top border
                    g.DrawLine(border, New Point(0, pageBounds.Bottom), New Point(Parent.Width, pageBounds.Bottom))

                    g.DrawLine(hilight, New Point(0, pageBounds.Bottom + 1), New Point(Parent.Width, pageBounds.Bottom + 1))
                Else

                    ' #2 top of the area above the tab button (one pixel above the render box)
                    bufferPadding = selectedTab.Bounds

                    ' All four points share the tab's bottom y. The left segment runs from x 0 to
                    ' the tab's left edge, and the right segment runs from the tab's right edge
                    ' minus 1 to the client right. Example: a tab spanning x 30 to 110 with bottom
                    ' 22 and client right 300 gives (0,22)-(30,22) and (109,22)-(300,22).
                    bottomLeft = New Point(0, selectedTab.Bounds.Bottom)
                    topLeft = New Point(selectedTab.Bounds.Left, selectedTab.Bounds.Bottom)
                    topRight = New Point(selectedTab.Bounds.Right - 1, selectedTab.Bounds.Bottom)
                    bottomRight = New Point(clientBounds.Right, selectedTab.Bounds.Bottom)

                    'limit the right to the left edge of the right static item's bounds
                    Dim itemBounds As Rectangle = Parent.StaticItemBounds
                    ' When a static item starts left of that right edge, the right segment starts
                    ' at the item's X instead. With the item at x 100, it becomes
                    ' (100,22)-(300,22).
                    If Not itemBounds.IsEmpty AndAlso topRight.X > itemBounds.X Then
                        topRight.X = itemBounds.X
                    End If

                    ' draw top strip behind menu.
                    g.DrawLine(border, bottomLeft, topLeft)
                    g.DrawLine(border, topRight, bottomRight)

                    ' now draw the hilight
                    topLeft.Offset(0, 1)
                    bottomLeft.Offset(0, 1)
                    topRight.Offset(0, 1)
                    bottomRight.Offset(0, 1)
                    g.DrawLine(hilight, bottomLeft, topLeft)
                    g.DrawLine(hilight, topRight, bottomRight)

                End If


            End If
        End Using
    End Sub


End Class
