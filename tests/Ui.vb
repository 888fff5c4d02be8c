<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: starts the real Form1, reaches its private members, and answers the modal
''' dialogs that its menus open.
''' </summary>
Friend Module Ui
    Function Start() As Form1
        Dim f As New Form1()
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Function Field(f As Form1, name As String) As Single
        Return CSng(GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>Calls a protected or private method, as On&lt;Event&gt; raises a control's event.</summary>
    Sub Raise(target As Object, name As String, ParamArray args() As Object)
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Sub

    ''' <summary>The rows of the five grids, less their new-row placeholders.</summary>
    Function Counts(f As Form1) As Integer()
        Return {f.dgvNodes, f.dgvElements, f.dgvMaterials, f.dgvSupports, f.dgvLoads}.Select(Function(g) g.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow)).ToArray()
    End Function

    ''' <summary>
    ''' Runs action. A timer ticking inside each modal loop hands every new dialog to the next
    ''' answer in turn. Returns the message of each message box, or the title of a file dialog.
    ''' </summary>
    Function Answering(action As Action, ParamArray answers() As Action(Of Form)) As List(Of String)
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim seen As New HashSet(Of Form)
        Dim said As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each dlg In Application.OpenForms.Cast(Of Form)().ToList()
                        If dlg.Modal AndAlso pending.Count > 0 AndAlso seen.Add(dlg) Then
                            Dim text = dlg.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                            said.Add(If(text Is Nothing, dlg.Text, CStr(text.GetValue(dlg))))
                            pending.Dequeue()(dlg)
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Assert.Empty(pending)
        Return said
    End Function

    Function Press(button As String) As Action(Of Form)
        Return Sub(dlg) dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
    End Function

    ''' <summary>Types path into a file dialog's file-name box and presses button.</summary>
    Function Choose(path As String, button As String) As Action(Of Form)
        Return Sub(dlg)
                   dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                   Press(button)(dlg)
               End Sub
    End Function

    Function Painted(f As Form1) As Bitmap
        Dim bmp As New Bitmap(f.PictureBox1.Width, f.PictureBox1.Height)
        f.PictureBox1.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
        Return bmp
    End Function

    ''' <summary>The screen point of model point (x, y), as Paint maps it.</summary>
    Function ToScreen(f As Form1, x As Single, y As Single) As PointF
        Return New PointF(x * Field(f, "scaleFactor") + Field(f, "offsetX"), -y * Field(f, "scaleFactor") + Field(f, "offsetY"))
    End Function

    ''' <summary>Whether a pixel within 2 of p has the colour that test looks for.</summary>
    Function Seen(bmp As Bitmap, p As PointF, test As Func(Of Color, Boolean)) As Boolean
        For dx = -2 To 2
            For dy = -2 To 2
                If test(bmp.GetPixel(CInt(p.X) + dx, CInt(p.Y) + dy)) Then Return True
            Next
        Next
        Return False
    End Function
End Module
