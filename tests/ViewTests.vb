''' <summary>
''' Checks how Form1 maps model coordinates to the picture box and redraws it. Tests edit node
''' cells, paint into a bitmap and look for coloured pixels near ToScreen points, and raise mouse
''' events directly. Assertions read the private scaleFactor, offsetX and offsetY fields that
''' ToScreen uses.
''' </summary>
Public Class ViewTests
    <Fact>
    Sub EndingANodeEditRefitsTheView()
        Using f = Start()
            f.dgvNodes.CurrentCell = f.dgvNodes(1, 2)
            f.dgvNodes.BeginEdit(False)
            ' Typing through the editing control and EndEdit goes through the grid's edit-ending
            ' path, which refits the view to 538 / 4000.
            f.dgvNodes.EditingControl.Text = "4000"
            f.dgvNodes.EndEdit()
            Assert.Equal(538.0 / 4000, Field(f, "scaleFactor"), 4)
            f.dgvNodes(2, 2).Value = "0" ' text, as a loaded CSV holds it
            f.dgvNodes.CurrentCell = f.dgvNodes(2, 2)
            f.dgvNodes.BeginEdit(False)
            f.dgvNodes.EditingControl.Text = ""
            f.dgvNodes.EndEdit()
            ' With node 3's y blank, the expected fit becomes the box height less 40 over node 2's
            ' rise of 1000. Painting afterwards must not throw.
            Assert.Equal((f.PictureBox1.Height - 40) / 1000.0, Field(f, "scaleFactor"), 4)
            Painted(f).Dispose()
        End Using
    End Sub

    <Fact>
    Sub PaintDrawsMembersLoadArrowsAndSupports()
        Using f = Start(), bmp = Painted(f)
            ' (250, 250) lies on member 1, which runs from node 1 (0, 0) to node 2 (1000, 1000).
            Assert.True(Seen(bmp, ToScreen(f, 250, 250), Function(c) c.B > 150 AndAlso c.R < 100 AndAlso c.G < 100), "member 1")
            Assert.True(Seen(bmp, PointF.Add(ToScreen(f, 1000, 1000), New SizeF(30, 0)), Function(c) c.R > 150 AndAlso c.G < 100 AndAlso c.B < 100), "load at node 2")
            Assert.True(Seen(bmp, PointF.Add(ToScreen(f, 0, 0), New SizeF(0, 16.8F)), Function(c) c.G > c.R + 50 AndAlso c.G > c.B + 50), "support at node 1")
        End Using
    End Sub

    <Fact>
    Sub SupportSymbolsFindTheirNodeByNumberNotByRow()
        Using f = Start()
            f.dgvNodes.Rows.RemoveAt(1)
            ' Node 2 now sits in the last row, so node 3 moves to row 1 while support 2 still
            ' names node 3.
            f.dgvNodes.Rows.Add(2, 1000.0, 1000.0)
            Using bmp = Painted(f)
                Assert.True(Seen(bmp, PointF.Add(ToScreen(f, 2000, 0), New SizeF(0, 16.8F)), Function(c) c.G > c.R + 50 AndAlso c.G > c.B + 50))
            End Using
        End Using
    End Sub

    <Fact>
    Sub DraggingWithTheLeftButtonPans()
        Using f = Start()
            Dim x0 = Field(f, "offsetX"), y0 = Field(f, "offsetY")
            Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
            Raise(f.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 130, 80, 0))
            Raise(f.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 130, 80, 0))
            ' A move with no button after release must not pan further.
            Raise(f.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 200, 200, 0))
            ' The drag from (100, 100) to (130, 80) shifts the offsets by +30 and -20.
            Assert.Equal({x0 + 30, y0 - 20}, {Field(f, "offsetX"), Field(f, "offsetY")})
        End Using
    End Sub

    <Fact>
    Sub WheelZoomsAboutThePointUnderTheCursor()
        Using f = Start()
            ' Clicking gives the picture box focus so the wheel reaches it.
            Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 100, 200, 0))
            Raise(f.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 100, 200, 0))
            Assert.True(f.PictureBox1.Focused, "the wheel goes to the focused control")
            Dim s = Field(f, "scaleFactor")
            ' Inverts ToScreen to find the model point under the cursor at (100, 200).
            Dim mx = (100 - Field(f, "offsetX")) / s, my = (Field(f, "offsetY") - 200) / s
            Raise(f.PictureBox1, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 200, 120))
            ' One notch up multiplies the scale by 1.1, for example 0.269 to 0.2959, with the
            ' offsets adjusted to keep that point fixed.
            Assert.Equal(s * 1.1, Field(f, "scaleFactor"), 4)
            Assert.Equal(100, ToScreen(f, mx, my).X, 2)
            Assert.Equal(200, ToScreen(f, mx, my).Y, 2)
            Raise(f.PictureBox1, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 200, -120))
            ' One notch down multiplies by 0.9, giving about 0.2663 in that example.
            Assert.Equal(s * 1.1 * 0.9, Field(f, "scaleFactor"), 4)
        End Using
    End Sub

    <Fact>
    Sub RedrawPaintsAtOnce()
        Using f = Start()
            Dim paints = 0
            AddHandler f.PictureBox1.Paint, Sub() paints += 1
            f.再描画ToolStripMenuItem1.PerformClick()
            ' Exactly one Paint has run before PerformClick returns, so the redraw happens
            ' immediately, not on a later message.
            Assert.Equal(1, paints)
        End Using
    End Sub
End Class
