''' <summary>
''' Exercises the form's File and Help menus end to end: each test starts a fresh Form1 holding the
''' sample frame (3 nodes, 2 elements, 1 material, 2 supports, 1 load), clicks a menu item, and lets
''' Answering fill in each modal file dialog and message box in the order they appear. Files are
''' written to and read from a per-instance temporary folder, and the results are checked as grid
''' row counts, cell values, the drawing scale, dialog messages or exact file lines.
''' </summary>
Public Class MenuTests
    ''' <summary>
    ''' xUnit builds a new class instance for every test, so each test gets its own random folder
    ''' and file names cannot collide.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    <Fact>
    Sub NewEmptiesAllGridsOnlyWhenConfirmed()
        Using f = Start()
            ' Answering "No" to the confirmation must leave the sample rows untouched.
            Answering(Sub() f.新規作成ToolStripMenuItem.PerformClick(), Press("No"))
            Assert.Equal({3, 2, 1, 2, 1}, Counts(f))
            Answering(Sub() f.新規作成ToolStripMenuItem.PerformClick(), Press("Yes"))
            Assert.Equal({0, 0, 0, 0, 0}, Counts(f))
        End Using
    End Sub

    <Fact>
    Sub SaveWritesTheSampleAsCsv()
        Dim file = Path.Combine(dir, "frame.csv")
        Using f = Start()
            ' Choose fills the save dialog and presses Save, then Press dismisses the completion
            ' message. Both answers must be used, or Answering fails.
            Answering(Sub() f.書き出しToolStripMenuItem.PerformClick(), Choose(file, "Save"), Press("OK"))
        End Using
        ' Expected layout: a counts line, then one line per node, element, material, support and
        ' load row, then a note line naming the file.
        Assert.Equal({"3,2,1,2,1", "1,0,0", "2,1000,1000", "3,2000,0", "1,1,2,1", "2,2,3,1", "1,205000,100,833.333",
                      "1,1,0,1,0,1,0", "3,1,0,1,0,0,0", "2,200,0,0", "Rm2DData (frame.csv)"}, System.IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Sub LoadFillsTheGridsAndFitsABeamOnOneLine()
        Dim file = Path.Combine(dir, "beam.csv")
        ' A one-support beam: three nodes on y = 0 spanning 6000, with the last line as the note.
        System.IO.File.WriteAllLines(file, {"3,2,1,1,1", "1,0,0", "2,3000,0", "3,6000,0", "1,1,2,1", "2,2,3,1",
                                            "1,205000,100,833.333", "1,1,0,1,0,1,0", "2,0,-100,0", "beam note"})
        Using f = Start()
            Dim said = Answering(Sub() f.読み込みToolStripMenuItem.PerformClick(), Choose(file, "Open"), Press("OK"))
            ' said(0) is the open dialog's title, so said(1) is the message box shown after
            ' loading.
            Assert.Equal("注釈: beam note", said(1))
            Assert.Equal({3, 2, 1, 1, 1}, Counts(f))
            ' Loaded cells hold the CSV text, so the third node's x is the string "6000", not a
            ' number.
            Assert.Equal("6000", f.dgvNodes(1, 2).Value)
            Assert.Equal("-100", f.dgvLoads(2, 0).Value)
            ' With every node at y = 0, only the 6000 span sets the fit: 538 / 6000 ≈ 0.0897.
            Assert.Equal(538.0 / 6000, Field(f, "scaleFactor"), 4)
        End Using
    End Sub

    <Fact>
    Sub FemExportWritesTheInputFileWithPrescribedDisplacements()
        Dim file = Path.Combine(dir, "frame.dat")
        Using f = Start()
            ' Column 2 is support 1's first prescribed value and column 6 its third. Both reappear
            ' verbatim in the exported support line.
            f.dgvSupports(2, 0).Value = 2.5
            f.dgvSupports(6, 0).Value = 0.0012
            Dim said = Answering(Sub() f.出力ToolStripMenuItem.PerformClick(), Choose(file, "Save"), Press("OK"))
            Assert.Equal("FEMデータ書き込み完了：" & file, said(1))
            ' A blank coordinate must make the export report failure instead of writing the file.
            f.dgvNodes(1, 2).Value = ""
            said = Answering(Sub() f.出力ToolStripMenuItem.PerformClick(), Choose(Path.Combine(dir, "blank.dat"), "Save"), Press("OK"))
            Assert.StartsWith("FEMデータ書き込み失敗：", said(1))
        End Using
        ' Coordinates and material values are written in scientific notation with five decimals,
        ' and counts and flags stay integers.
        Assert.Equal({"3,  2,  1,  2,  1", "1,  0.00000e+00,  0.00000e+00", "2,  1.00000e+03,  1.00000e+03", "3,  2.00000e+03,  0.00000e+00",
                      "1,  1,  2,  1", "2,  2,  3,  1", "1,  2.05000e+05,  1.00000e+02,  8.33333e+02",
                      "1,  1,  2.5,  1,  0.0,  1,  0.0012", "3,  1,  0.0,  1,  0.0,  0,  0.0",
                      "2,  2.00000e+02,  0.00000e+00, 0.00000e+00", "Rm2D Data( frame.dat )"}, System.IO.File.ReadAllLines(file))
    End Sub

    <Fact>
    Sub VersionNamesTheProgram()
        Using f = Start()
            Dim said = Answering(Sub() f.VersionToolStripMenuItem1.PerformClick(), Press("OK"))
            Assert.StartsWith("平面ラーメン用データ生成プログラム Ver. 1.00", said(0))
        End Using
    End Sub

    <Fact>
    Sub CopyAndPasteBlocksOfCells()
        Using f = Start()
            f.dgvNodes.ClearSelection()
            f.dgvNodes(1, 1).Selected = True
            f.dgvNodes(2, 1).Selected = True
            ' Calls the form's handler directly with the grid as sender. The copied block is
            ' tab-separated, and Trim drops the trailing line break.
            Raise(f, "dgv_KeyDown_CopyPaste", f.dgvNodes, New KeyEventArgs(Keys.Control Or Keys.C))
            Assert.Equal("1000" & vbTab & "1000", Clipboard.GetText().Trim())
            Clipboard.SetText("7" & vbTab & "8" & vbTab & "9" & vbCrLf)
            f.dgvMaterials.CurrentCell = f.dgvMaterials(2, 0)
            ' Goes through the grid's own KeyDown event, so the handler must also be wired to the
            ' materials grid.
            Raise(f.dgvMaterials, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            ' Pasting starts at the current cell (column 2): columns 0 and 1 keep their values,
            ' and columns 2 and 3 take 7 and 8.
            Assert.Equal({"1", "205000", "7", "8"}, Enumerable.Range(0, 4).Select(Function(c) CStr(f.dgvMaterials(c, 0).Value)))
        End Using
    End Sub
End Class
