''' <summary>
''' Holds a plane-frame model in five grids (nodes, elements, materials, supports, loads), draws it
''' in PictureBox1, and moves it to and from files. Paint rebuilds its lookups from the grids on
''' every repaint and reads cells by column index, so the column order set in InitDataGrids is a
''' contract for every method here. scaleFactor, offsetX and offsetY form the shared view transform:
''' CenterModel sets it to fit the model, and the mouse handlers pan and zoom it. Any grid change
''' only invalidates the picture box. ExportToCSV and ImportFromCSV round-trip the grids through one
''' CSV layout, and ExportFEMData writes the same tables as a fixed-format .dat file.
''' </summary>
Public Class Form1
    ' 節点入力数
    Dim np As Integer
    ' 要素入力数
    Dim ne As Integer
    ' 材料入力数
    Dim nm As Integer
    ' 拘束節点数
    Dim nfix As Integer
    ' 荷重節点数
    Dim nload As Integer
    ' 節点座標
    Dim xx() As Double
    Dim yy() As Double
    ' 要素節点
    Dim ii() As Integer
    Dim jj() As Integer
    ' 拘束節点
    Dim ifix() As Integer
    ' 荷重節点
    Dim tf() As Double
    ' 縦弾性係数データ
    Dim ee() As Double
    ' 断面積データ
    Dim aa() As Double
    Dim ai() As Double

    ''' <summary>
    ''' View transform shared by CenterModel, Paint and the mouse handlers: scaleFactor is pixels
    ''' per model unit, and (offsetX, offsetY) is the screen pixel where model (0, 0) lands. A point
    ''' maps as sx = x*scaleFactor + offsetX and sy = -y*scaleFactor + offsetY, so model Y points up
    ''' on screen.
    ''' </summary>
    Private scaleFactor As Single = 1.0F
    Private offsetX As Single = 0
    Private offsetY As Single = 0
    ''' <summary>
    ''' isDragging is set only by a left-button press and cleared on any button release. lastMouse
    ''' holds the previous pointer position, so each move shifts the view by just the step since the
    ''' last event.
    ''' </summary>
    Private isDragging As Boolean = False
    Private lastMouse As Point

    ''' <summary>
    ''' The grids must have columns before the sample rows are added, and CenterModel needs those
    ''' node rows to fit the view, so these three calls must stay in this order.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitDataGrids()
        LoadSampleData()
        CenterModel()
    End Sub

    ''' <summary>
    ''' The column order created here is what every other method reads by index, for example node X
    ''' and Y at cells 1 and 2, or the element material at cell 3. Reordering or inserting columns
    ''' would break Paint and both exports.
    ''' </summary>
    Private Sub InitDataGrids()
        'dgvNodes 節点テーブル作成
        dgvNodes.Columns.Add("Node", "節点番号")
        dgvNodes.Columns.Add("X", "X座標")
        dgvNodes.Columns.Add("Y", "Y座標")
        For Each col As DataGridViewColumn In dgvNodes.Columns
            col.Width = 60
        Next

        'dgvElement 要素テーブル作成
        dgvElements.Columns.Add("Elem", "要素番号")
        dgvElements.Columns.Add("Ni", "節点i")
        dgvElements.Columns.Add("Nj", "節点j")
        dgvElements.Columns.Add("Mat", "材料番号")
        For Each col As DataGridViewColumn In dgvElements.Columns
            col.Width = 60
        Next

        'dgvMaterials 材料データテーブル作成
        dgvMaterials.Columns.Add("MatNo", "材料番号")
        dgvMaterials.Columns.Add("E", "縦弾性係数")
        dgvMaterials.Columns.Add("A", "断面積")
        dgvMaterials.Columns.Add("I", "断面2次モーメント")
        For Each col As DataGridViewColumn In dgvMaterials.Columns
            col.Width = 60
        Next

        'dgvSupports 拘束節点データ
        dgvSupports.Columns.Add("Node", "節点番号")
        dgvSupports.Columns.Add("Fx", "X拘束")
        dgvSupports.Columns.Add("Ux", "X拘束量")
        dgvSupports.Columns.Add("Fy", "Y拘束")
        dgvSupports.Columns.Add("Uy", "Y拘束量")
        dgvSupports.Columns.Add("Fth", "θ拘束")
        dgvSupports.Columns.Add("Uth", "θ拘束量")
        For Each col As DataGridViewColumn In dgvSupports.Columns
            col.Width = 60
        Next

        'dgvLoads 荷重データ作成
        dgvLoads.Columns.Add("Node", "節点番号")
        dgvLoads.Columns.Add("Px", "X荷重")
        dgvLoads.Columns.Add("Py", "Y荷重")
        dgvLoads.Columns.Add("M", "モーメント")
        For Each col As DataGridViewColumn In dgvLoads.Columns
            col.Width = 60
        Next
    End Sub

    ''' <summary>
    ''' Fills the grids with a two-member frame: node 2 is the apex between nodes 1 and 3, both
    ''' members use material 1, node 1 has all three flags set, node 3 has X and Y set but not θ,
    ''' and node 2 carries a load of 200 in X.
    ''' </summary>
    Private Sub LoadSampleData()
        ' サンプル データ入力 
        ' 節点データ
        dgvNodes.Rows.Add(New Object() {1, 0.0, 0.0})
        dgvNodes.Rows.Add(New Object() {2, 1000.0, 1000.0})
        dgvNodes.Rows.Add(New Object() {3, 2000.0, 0.0})
        ' 要素データ 
        dgvElements.Rows.Add(New Object() {1, 1, 2, 1})
        dgvElements.Rows.Add(New Object() {2, 2, 3, 1})
        ' 材料データ
        dgvMaterials.Rows.Add(New Object() {1, 205000.0, 100, 833.333})
        ' 拘束データ
        dgvSupports.Rows.Add(New Object() {1, 1, 0.0, 1, 0.0, 1, 0.0})
        dgvSupports.Rows.Add(New Object() {3, 1, 0.0, 1, 0.0, 0, 0.0})
        ' 荷重データ
        dgvLoads.Rows.Add(New Object() {2, 200.0, 0.0, 0})

    End Sub
    ''' <summary>
    ''' Fits every node into the picture box at one common scale and centres the model's bounding
    ''' box. It resets any pan or zoom, so it is called after load, import and node edits. It
    ''' returns early, leaving the view unchanged, when there are no nodes or no extent to fit.
    ''' </summary>
    Private Sub CenterModel()
        If dgvNodes.Rows.Count = 0 Then Return

        ' 外接長方形計算
        Dim minX As Single = Single.MaxValue
        Dim maxX As Single = Single.MinValue
        Dim minY As Single = Single.MaxValue
        Dim maxY As Single = Single.MinValue

        For Each row As DataGridViewRow In dgvNodes.Rows
            If row.IsNewRow Then Continue For
            ' Rows whose X or Y is empty or not numeric are left out, as Paint leaves them out.
            Dim x, y As Single
            If Not Single.TryParse(Convert.ToString(row.Cells(1).Value), x) OrElse
                Not Single.TryParse(Convert.ToString(row.Cells(2).Value), y) Then Continue For
            minX = Math.Min(minX, x)
            maxX = Math.Max(maxX, x)
            minY = Math.Min(minY, y)
            maxY = Math.Max(maxY, y)
        Next

        ' 幅と高さ
        Dim modelWidth As Single = maxX - minX
        Dim modelHeight As Single = maxY - minY

        ' Also catches a table with no real rows: min stays above max, so the width is negative. A
        ' single node returns too. A frame on one horizontal or vertical line is fitted by its
        ' length: the zero side's scale is infinite, and Math.Min takes the other one.
        If modelWidth <= 0 AndAlso modelHeight <= 0 Then Return

        ' 余白を考慮
        Dim margin As Single = 40
        ' The 40-pixel margin is taken from the full size, so about 20 pixels are left on each
        ' side. Example: with the sample nodes (width 2000, height 1000) in an 840 by 540 box,
        ' scaleX = 800/2000 = 0.4 and scaleY = 500/1000 = 0.5, so the smaller scale, 0.4, is used.
        Dim scaleX = (PictureBox1.Width - margin) / modelWidth
        Dim scaleY = (PictureBox1.Height - margin) / modelHeight
        scaleFactor = Math.Min(scaleX, scaleY) ' 比を崩さずに収める

        ' オフセット計算（Y反転してから中央に）
        Dim centerX = (minX + maxX) / 2
        Dim centerY = (minY + maxY) / 2

        ' The offsets are chosen so the box centre lands on the control's centre. Y adds instead
        ' of subtracting because of the flip. Continuing the example, the centre (1000, 500) gives
        ' offsetX = 420 - 400 = 20 and offsetY = 270 + 200 = 470. Node (0, 0) then lands at (20,
        ' 470) and node (1000, 1000) at (420, 70).
        offsetX = CSng(PictureBox1.Width / 2 - centerX * scaleFactor)
        offsetY = CSng(PictureBox1.Height / 2 + centerY * scaleFactor)

        PictureBox1.Invalidate()
    End Sub


    ''' <summary>
    ''' Draws in two passes. Members, nodes and load arrows are drawn in model coordinates under the
    ''' view transform. Labels and support symbols are drawn in pixels after the state is restored,
    ''' so text is not mirrored and symbol sizes do not change with zoom.
    ''' </summary>
    Private Sub PictureBox1_Paint(sender As Object, e As PaintEventArgs) Handles PictureBox1.Paint
        Dim g = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' 原点とスケーリング（Y軸反転対応）
        Dim state = g.Save()
        g.TranslateTransform(offsetX, offsetY)
        g.ScaleTransform(scaleFactor, -scaleFactor)

        ' 節点座標辞書（Node → 座標）
        Dim nodeMap As New Dictionary(Of Integer, DataGridViewRow)
        For Each row As DataGridViewRow In dgvNodes.Rows
            If row.IsNewRow Then Continue For
            Dim nodeId As Integer
            If Integer.TryParse(Convert.ToString(row.Cells(0).Value), nodeId) Then
                nodeMap(nodeId) = row
            End If
        Next
        Dim elemMap As New Dictionary(Of Integer, DataGridViewRow)
        For Each row As DataGridViewRow In dgvElements.Rows
            If row.IsNewRow Then Continue For
            Dim elemID As Integer
            If Integer.TryParse(Convert.ToString(row.Cells(0).Value), elemID) Then
                elemMap(elemID) = row
            End If
        Next
        Dim suppMap As New Dictionary(Of Integer, DataGridViewRow)
        For Each row As DataGridViewRow In dgvSupports.Rows
            If row.IsNewRow Then Continue For
            Dim nodeId As Integer
            If Integer.TryParse(Convert.ToString(row.Cells(0).Value), nodeId) Then
                suppMap(nodeId) = row
            End If
        Next
        Dim loadMap As New Dictionary(Of Integer, DataGridViewRow)
        For Each row As DataGridViewRow In dgvLoads.Rows
            If row.IsNewRow Then Continue For
            Dim nodeId As Integer
            If Integer.TryParse(Convert.ToString(row.Cells(0).Value), nodeId) Then
                loadMap(nodeId) = row
            End If
        Next

        ' Pen, Brush 作成
        Using pen = New Pen(Color.Blue, 2 / scaleFactor),
              brushNode = New SolidBrush(Color.Black)

            ' 要素（部材）を描画
            For Each kvp In elemMap
                Dim row As DataGridViewRow = kvp.Value
                Dim node1 As Integer
                Dim node2 As Integer
                If Integer.TryParse(Convert.ToString(row.Cells(1).Value), node1) AndAlso
                    Integer.TryParse(Convert.ToString(row.Cells(2).Value), node2) AndAlso
                    nodeMap.ContainsKey(node1) AndAlso
                    nodeMap.ContainsKey(node2) Then

                    Dim p1 As DataGridViewRow = nodeMap(node1)
                    Dim p2 As DataGridViewRow = nodeMap(node2)
                    Dim x1, y1, x2, y2 As Single
                    If Single.TryParse(Convert.ToString(p1.Cells(1).Value), x1) AndAlso
                        Single.TryParse(Convert.ToString(p1.Cells(2).Value), y1) AndAlso
                        Single.TryParse(Convert.ToString(p2.Cells(1).Value), x2) AndAlso
                        Single.TryParse(Convert.ToString(p2.Cells(2).Value), y2) Then
                        g.DrawLine(pen, x1, y1, x2, y2)
                    End If
                End If
            Next

            ' 節点を描画（丸い節点）
            For Each kvp In nodeMap
                Dim row As DataGridViewRow = kvp.Value
                Dim x, y As Single
                If Single.TryParse(Convert.ToString(row.Cells(1).Value), x) AndAlso
                    Single.TryParse(Convert.ToString(row.Cells(2).Value), y) Then
                    ' Like the pen width, the radius is divided by the scale, so each node is a
                    ' dot about 8 pixels across at every zoom.
                    Dim r = 4 / scaleFactor
                    g.FillEllipse(brushNode, x - r, y - r, 2 * r, 2 * r)
                End If
            Next
            ' The largest load magnitude sets the arrow scale. A force cell that does not parse
            ' leaves its component at 0, and the moment column is never drawn.
            Dim maxForce As Double = 0
            For Each kvp In loadMap
                Dim row As DataGridViewRow = kvp.Value
                Dim px, py As Double
                Double.TryParse(Convert.ToString(row.Cells(1).Value), px)
                Double.TryParse(Convert.ToString(row.Cells(2).Value), py)
                Dim force = Math.Sqrt(px * px + py * py)
                If force > maxForce Then maxForce = force
            Next
            Using penLoad = New Pen(Color.Red, 2 / scaleFactor)
                penLoad.CustomEndCap = New Drawing2D.AdjustableArrowCap(6, 8, True)
                If maxForce > 0 Then
                    ' 最大荷重から矢印長さのスケール算出
                    Dim maxLenPixels As Single = PictureBox1.ClientSize.Width * 0.1F / scaleFactor
                    Dim arrowScale As Single = maxLenPixels / CSng(maxForce)
                    For Each kvp In loadMap
                        Dim nodeId = kvp.Key
                        If nodeMap.ContainsKey(nodeId) Then
                            Dim row = nodeMap(nodeId)
                            Dim x, y As Single
                            If Single.TryParse(Convert.ToString(row.Cells(1).Value), x) AndAlso
                                Single.TryParse(Convert.ToString(row.Cells(2).Value), y) Then
                                ' The arrow is drawn in model coordinates from the node along (Px,
                                ' Py), so a positive Py points up on screen. A load whose node
                                ' number has no node row is not drawn.
                                Dim px As Single = 0, py As Single = 0
                                Single.TryParse(Convert.ToString(kvp.Value.Cells(1).Value), px)
                                Single.TryParse(Convert.ToString(kvp.Value.Cells(2).Value), py)
                                px *= arrowScale
                                py *= arrowScale
                                g.DrawLine(penLoad, x, y, x + px, y + py)
                            End If
                        End If
                    Next
                End If

            End Using
        End Using

        ' Restore original Graphics state before drawing numbers (so they aren't flipped)
        g.Restore(state)

        ' 要素番号・節点番号表示
        Using fontNode = New Font("Tahoma", 12, FontStyle.Bold, GraphicsUnit.Pixel),
          fontElem = New Font("Tahoma", 11, FontStyle.Regular, GraphicsUnit.Pixel)
            Using brushElem = New SolidBrush(Color.Blue),
            brushElemBg = New SolidBrush(Color.White),
            penElemBg = New Pen(Color.Black, 1.2F)
                ' 要素中央に番号（白丸付き）
                For Each kvp In elemMap
                    Dim row As DataGridViewRow = kvp.Value
                    Dim elemID = Convert.ToString(row.Cells(0).Value)
                    Dim ni, nj As Integer
                    If Integer.TryParse(Convert.ToString(row.Cells(1).Value), ni) AndAlso
       Integer.TryParse(Convert.ToString(row.Cells(2).Value), nj) AndAlso
       nodeMap.ContainsKey(ni) AndAlso nodeMap.ContainsKey(nj) Then

                        Dim n1 = nodeMap(ni)
                        Dim n2 = nodeMap(nj)
                        Dim x1, y1, x2, y2 As Single
                        If Single.TryParse(Convert.ToString(n1.Cells(1).Value), x1) AndAlso
           Single.TryParse(Convert.ToString(n1.Cells(2).Value), y1) AndAlso
           Single.TryParse(Convert.ToString(n2.Cells(1).Value), x2) AndAlso
           Single.TryParse(Convert.ToString(n2.Cells(2).Value), y2) Then

                            ' スクリーン座標へ変換
                            Dim sx1 = x1 * scaleFactor + offsetX
                            Dim sy1 = -y1 * scaleFactor + offsetY  ' Y反転
                            Dim sx2 = x2 * scaleFactor + offsetX
                            Dim sy2 = -y2 * scaleFactor + offsetY

                            Dim mx = (sx1 + sx2) / 2
                            Dim my = (sy1 + sy2) / 2

                            ' テキストサイズから楕円の大きさを決定（少し余白を持たせる）
                            Dim textSize = g.MeasureString(elemID, fontElem)
                            ' The label circle is the text's larger side plus 6 pixels, and never
                            ' smaller than 18. A one-digit number gets the 18-pixel floor, and
                            ' only longer numbers widen it.
                            Dim diameter = Math.Max(18.0F, Math.Max(textSize.Width, textSize.Height) + 6)
                            Dim rectE = New RectangleF(mx - diameter / 2, my - diameter / 2, diameter, diameter)

                            g.FillEllipse(brushElemBg, rectE)
                            g.DrawEllipse(penElemBg, rectE)

                            ' テキストを描画（中心揃え）
                            Using sf As New StringFormat With {
                                .Alignment = StringAlignment.Center,
                                .LineAlignment = StringAlignment.Center
                            }
                                g.DrawString(elemID, fontElem, brushElem, rectE, sf)
                            End Using
                        End If
                    End If
                Next

                ' 節点番号を左下に表示
                For Each kvp In nodeMap
                    ' Node numbers are drawn 8 pixels right of and below the node's pixel
                    ' position. The text is the raw cell content, so it is drawn even if it was
                    ' not a valid integer when nodeMap was built.
                    Dim nodeId As String = Convert.ToString(kvp.Value.Cells(0).Value)
                    Dim x, y As Single
                    If Single.TryParse(Convert.ToString(kvp.Value.Cells(1).Value), x) AndAlso
                        Single.TryParse(Convert.ToString(kvp.Value.Cells(2).Value), y) Then
                        Dim sxNode = x * scaleFactor + offsetX
                        Dim syNode = -y * scaleFactor + offsetY
                        g.DrawString(nodeId, fontNode, Brushes.DarkGreen, sxNode + 8, syNode + 8)
                    End If
                Next

                ' === 拘束節点の描画 ===
                Dim supportSize As Single = 14
                For Each supRow As DataGridViewRow In dgvSupports.Rows
                    If supRow.IsNewRow Then Continue For
                    Dim nodeId As Integer = 0
                    Dim nx, ny As Single
                    If Integer.TryParse(Convert.ToString(supRow.Cells(0).Value), nodeId) Then
                        If nodeMap.ContainsKey(nodeId) AndAlso
                            Single.TryParse(Convert.ToString(nodeMap(nodeId).Cells(1).Value), nx) AndAlso
                            Single.TryParse(Convert.ToString(nodeMap(nodeId).Cells(2).Value), ny) Then
                            Dim sx As Single = nx * scaleFactor + offsetX
                            Dim sy As Single = -ny * scaleFactor + offsetY

                            ' A flag counts as set only when its cell text is "1" or "true" in any
                            ' letter case. An empty cell counts as not set.
                            Dim fxFlag As Boolean = (Convert.ToString(supRow.Cells(1).Value) = "1" OrElse Convert.ToString(supRow.Cells(1).Value).ToLower() = "true")
                            Dim fyFlag As Boolean = (Convert.ToString(supRow.Cells(3).Value) = "1" OrElse Convert.ToString(supRow.Cells(3).Value).ToLower() = "true")
                            Dim fthFlag As Boolean = (Convert.ToString(supRow.Cells(5).Value) = "1" OrElse Convert.ToString(supRow.Cells(5).Value).ToLower() = "true")

                            ' --- X方向拘束: 節点の左側に三角形 ---
                            If fxFlag Then
                                ' With supportSize 14, the X triangle's tip is 2.8 pixels left of
                                ' the node and its base is 16.8 pixels left, spanning 8.4 pixels
                                ' above and below. The Y triangle below is the same shape turned
                                ' to point up at the node.
                                Dim pFx As New PointF(sx - supportSize * 0.2F, sy)
                                Dim pUp As New PointF(sx - supportSize * 1.2F, sy - supportSize * 0.6F)
                                Dim pDown As New PointF(sx - supportSize * 1.2F, sy + supportSize * 0.6F)
                                g.DrawPolygon(Pens.Green, New PointF() {pFx, pUp, pDown})
                            End If

                            ' --- Y方向拘束: 節点の下に三角形 ---
                            If fyFlag Then
                                Dim pY As New PointF(sx, sy + supportSize * 0.2F) ' 先端側
                                Dim pDownL As New PointF(sx - supportSize * 0.6F, sy + supportSize * 1.2F)
                                Dim pDownR As New PointF(sx + supportSize * 0.6F, sy + supportSize * 1.2F)
                                g.DrawPolygon(Pens.Green, New PointF() {pY, pDownL, pDownR})
                            End If

                            ' --- 回転自由: 四角形を描く ---
                            If fxFlag AndAlso fyFlag AndAlso Not fthFlag Then
                                Dim s As Single = supportSize * 0.9F
                                g.DrawRectangle(Pens.Green, sx - s / 2, sy - s / 2, s, s)
                            End If

                            ' --- 回転拘束(完全): 円を描く ---
                            If fxFlag AndAlso fyFlag AndAlso fthFlag Then
                                Using pCircle As New Pen(Color.Black, 1.2F)
                                    g.DrawEllipse(pCircle, sx - supportSize / 2, sy - supportSize / 2, supportSize, supportSize)
                                End Using
                            End If

                        End If
                    End If
                Next

            End Using


        End Using


    End Sub


    ''' <summary>
    ''' Only the left button starts a pan. The grab position is stored so the first move measures
    ''' its step from the press point.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDown
        PictureBox1.Focus()
        If e.Button = MouseButtons.Left Then
            isDragging = True
            lastMouse = e.Location
        End If
    End Sub

    ''' <summary>
    ''' The offsets are in screen pixels, so the pointer's pixel step is added to them directly and
    ''' the model follows the cursor one to one.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
        If isDragging Then
            offsetX += e.X - lastMouse.X
            offsetY += e.Y - lastMouse.Y
            lastMouse = e.Location
            PictureBox1.Invalidate()
        End If
    End Sub

    Private Sub PictureBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseUp
        isDragging = False
    End Sub

    ''' <summary>
    ''' Zooms about the cursor. The point under the pointer is found before scaling, and the offsets
    ''' are then solved so that the same point stays there. Example: offsetX 100, scale 2 and mouse
    ''' X 300 give worldX 100. Zooming in makes the scale 2.2, so offsetX becomes 300 - 220 = 80,
    ''' and 100*2.2 + 80 is 300 again.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseWheel
        Dim mouseScreenX As Single = e.X
        Dim mouseScreenY As Single = e.Y

        ' マウスの位置に応じたスケール変化前の座標
        Dim worldX = (mouseScreenX - offsetX) / scaleFactor
        Dim worldY = (mouseScreenY - offsetY) / scaleFactor

        ' スケール変更
        Dim zoom As Single = If(e.Delta > 0, 1.1F, 0.9F)
        scaleFactor *= zoom

        ' 拡大縮小後にマウス位置が変わらないようオフセット調整
        offsetX = mouseScreenX - worldX * scaleFactor
        offsetY = mouseScreenY - worldY * scaleFactor

        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' Any edit in any grid only requests a repaint. Paint rereads every grid, so no other state
    ''' has to be kept in sync.
    ''' </summary>
    Private Sub dgv_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) _
    Handles dgvNodes.CellValueChanged, dgvElements.CellValueChanged,
            dgvMaterials.CellValueChanged, dgvSupports.CellValueChanged, dgvLoads.CellValueChanged

        PictureBox1.Invalidate()
    End Sub

    Private Sub dgv_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) _
        Handles dgvNodes.RowsRemoved, dgvElements.RowsRemoved, dgvMaterials.RowsRemoved,
                dgvSupports.RowsRemoved, dgvLoads.RowsRemoved

        PictureBox1.Invalidate()
    End Sub

    Private Sub dgv_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) _
        Handles dgvNodes.RowsAdded, dgvElements.RowsAdded, dgvMaterials.RowsAdded,
                dgvSupports.RowsAdded, dgvLoads.RowsAdded

        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' The completion message appears only when the dialog is confirmed. An exception from
    ''' ExportToCSV ends the handler before the message is shown.
    ''' </summary>
    Private Sub 書き出しToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 書き出しToolStripMenuItem.Click

        Dim sfd As New SaveFileDialog()
        sfd.Filter = "CSVファイル|*.csv"
        sfd.FileName = "fem_output.csv"
        If sfd.ShowDialog() = DialogResult.OK Then
            ExportToCSV(sfd.FileName)
            MessageBox.Show("出力完了しました。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Writes the CSV layout that ImportFromCSV reads: a line of five row counts, then each table's
    ''' rows in grid order, then a trailing note line. The counts skip the grid's new-row
    ''' placeholder, so they match the rows written below.
    ''' </summary>
    Private Sub ExportToCSV(filename As String)
        Using sw As New System.IO.StreamWriter(filename, False, System.Text.Encoding.UTF8)

            ' サイズ行を書く
            Dim nNode = dgvNodes.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
            Dim nElem = dgvElements.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
            Dim nMat = dgvMaterials.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
            Dim nSup = dgvSupports.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
            Dim nLoad = dgvLoads.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()

            ' The order of these counts must match the order of the blocks written below, because
            ' the importer uses them to know how many lines belong to each table.
            sw.WriteLine($"{nNode},{nElem},{nMat},{nSup},{nLoad}")

            ' 節点
            For Each row As DataGridViewRow In dgvNodes.Rows
                If row.IsNewRow Then Continue For
                sw.WriteLine($"{row.Cells(0).Value},{row.Cells(1).Value},{row.Cells(2).Value}")
            Next

            ' 要素
            For Each row As DataGridViewRow In dgvElements.Rows
                If row.IsNewRow Then Continue For
                sw.WriteLine($"{row.Cells(0).Value},{row.Cells(1).Value},{row.Cells(2).Value},{row.Cells(3).Value}")
            Next

            ' 材料
            For Each row As DataGridViewRow In dgvMaterials.Rows
                If row.IsNewRow Then Continue For
                sw.WriteLine($"{row.Cells(0).Value},{row.Cells(1).Value},{row.Cells(2).Value},{row.Cells(3).Value}")
            Next

            ' 拘束
            For Each row As DataGridViewRow In dgvSupports.Rows
                If row.IsNewRow Then Continue For
                sw.WriteLine($"{row.Cells(0).Value},{row.Cells(1).Value},{row.Cells(2).Value},{row.Cells(3).Value},{row.Cells(4).Value},{row.Cells(5).Value},{row.Cells(6).Value}")
            Next

            ' 荷重
            If nLoad > 0 Then
                For Each row As DataGridViewRow In dgvLoads.Rows
                    If row.IsNewRow Then Continue For
                    Dim node = CInt(row.Cells(0).Value)
                    ' Unlike the other blocks, load forces and moment are checked before they are
                    ' written: any non-numeric cell becomes 0.
                    Dim px = If(IsNumeric(row.Cells(1).Value), CDbl(row.Cells(1).Value), 0.0)
                    Dim py = If(IsNumeric(row.Cells(2).Value), CDbl(row.Cells(2).Value), 0.0)
                    Dim m = If(IsNumeric(row.Cells(3).Value), CDbl(row.Cells(3).Value), 0.0)
                    sw.WriteLine($"{node},{px},{py},{m}")
                Next
            End If

            ' 最後に注釈行
            Dim shortName As String = System.IO.Path.GetFileName(filename)
            sw.WriteLine($"Rm2DData ({shortName})")

        End Using
    End Sub

    ''' <summary>
    ''' Replaces the grid contents with a file in the ExportToCSV layout, reading strictly line by
    ''' line. The first line's counts decide how many following lines each table takes, and fields
    ''' are split on plain commas.
    ''' </summary>
    Private Sub ImportFromCSV(filename As String)
        Dim lines = System.IO.File.ReadAllLines(filename, System.Text.Encoding.UTF8)
        If lines.Length = 0 Then Return

        Dim idx = 0

        ' サイズ行読み取り
        Dim sizeLine = lines(idx).Split(","c)
        Dim nNode = CInt(sizeLine(0))
        Dim nElem = CInt(sizeLine(1))
        Dim nMat = CInt(sizeLine(2))
        Dim nSup = CInt(sizeLine(3))
        Dim nLoad = CInt(sizeLine(4))
        idx += 1

        ' グリッド初期化
        dgvNodes.Rows.Clear()
        dgvElements.Rows.Clear()
        dgvMaterials.Rows.Clear()
        dgvSupports.Rows.Clear()
        dgvLoads.Rows.Clear()

        ' 節点追加
        For i = 0 To nNode - 1
            Dim parts = lines(idx).Split(","c)
            dgvNodes.Rows.Add(parts(0), parts(1), parts(2))
            idx += 1
        Next

        ' 要素追加
        For i = 0 To nElem - 1
            Dim parts = lines(idx).Split(","c)
            dgvElements.Rows.Add(parts(0), parts(1), parts(2), parts(3))
            idx += 1
        Next

        ' 材料追加
        For i = 0 To nMat - 1
            Dim parts = lines(idx).Split(","c)
            dgvMaterials.Rows.Add(parts(0), parts(1), parts(2), parts(3))
            idx += 1
        Next

        ' 拘束追加
        For i = 0 To nSup - 1
            Dim parts = lines(idx).Split(","c)
            dgvSupports.Rows.Add(parts(0), parts(1), parts(2), parts(3), parts(4), parts(5), parts(6))
            idx += 1
        Next

        ' 荷重追加
        If nLoad > 0 Then
            For i = 0 To nLoad - 1
                Dim parts = lines(idx).Split(","c)
                dgvLoads.Rows.Add(parts(0), parts(1), parts(2), parts(3))
                idx += 1
            Next
        End If

        ' 処理完了後に注釈行があれば表示
        If idx < lines.Length Then
            Dim commentLine = lines(idx)
            MessageBox.Show($"注釈: {commentLine}", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Refits the view to the imported nodes. This discards any pan or zoom from the previous
        ' model.
        CenterModel()
        PictureBox1.Invalidate()
    End Sub

    Private Sub 読み込みToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 読み込みToolStripMenuItem.Click
        Dim ofd As New OpenFileDialog()
        ofd.Filter = "CSVファイル|*.csv"
        If ofd.ShowDialog() = DialogResult.OK Then
            ImportFromCSV(ofd.FileName)
        End If
    End Sub

    ''' <summary>
    ''' End stops the whole application at once, without a close prompt or any save.
    ''' </summary>
    Private Sub 終了ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 終了ToolStripMenuItem.Click
        End
    End Sub

    Private Sub VersionToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles VersionToolStripMenuItem1.Click
        MessageBox.Show("平面ラーメン用データ生成プログラム Ver. 1.00" & vbCrLf &
                    "        Copyright (C) K. M. 2025.09 ")
    End Sub

    Private Sub 出力ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 出力ToolStripMenuItem.Click
        ExportFEMData()
    End Sub

    ''' <summary>
    ''' Writes the grids in the .dat format. Every cell is converted with CInt, CSng or CDbl, so any
    ''' cell that fails to convert goes to the Catch, the error is reported, and the success message
    ''' is skipped.
    ''' </summary>
    Private Sub ExportFEMData()
        Dim fname As String
        Dim ni As Integer
        Dim x As Single, y As Single
        Dim i As Integer
        Dim nn As Integer
        Dim ie As Integer, nj As Integer
        Dim section As Integer
        Dim nt As Integer
        Dim tex As Double, tey As Double, tmt As Double

        SaveFileDialog1.Filter = "データファイル(*.dat)|*.dat"
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            fname = SaveFileDialog1.FileName
            ' The output uses file number 1 and is closed in Finally. A cell that fails to convert
            ' is reported and ends the export. No other file may hold number 1 meanwhile.
            FileOpen(1, fname, OpenMode.Output)
            Try


                ' 「サイズ行」と「データ行」を書き出し
                ' サイズ行
                Dim nNode = dgvNodes.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
                Dim nElem = dgvElements.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
                Dim nMat = dgvMaterials.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
                Dim nSup = dgvSupports.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
                Dim nLoad = dgvLoads.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Count()
                PrintLine(1, CStr(nNode) & ",  " & CStr(nElem) & ",  " & CStr(nMat) & ",  " & CStr(nSup) & ",  " & CStr(nLoad))

                ' 節点データ
                For i = 0 To nNode - 1
                    nn = CInt(dgvNodes.Rows(i).Cells(0).Value)
                    x = CSng(dgvNodes.Rows(i).Cells(1).Value)
                    y = CSng(dgvNodes.Rows(i).Cells(2).Value)
                    ' The "0.00000e+00" format gives six significant digits in exponent form, for
                    ' example 1000 becomes "1.00000e+03" and 0 becomes "0.00000e+00".
                    PrintLine(1, CStr(nn) & ",  " & x.ToString("0.00000e+00") & ",  " & y.ToString("0.00000e+00"))
                Next
                ' 部材データ
                Dim materialData As New Dictionary(Of Integer, (E As Single, A As Single, I As Single))
                For Each row As DataGridViewRow In dgvMaterials.Rows
                    If row.IsNewRow Then Continue For
                    Dim matNo As Integer = CInt(row.Cells(0).Value)
                    Dim E As Single = CSng(row.Cells(1).Value)
                    Dim A As Single = CSng(row.Cells(2).Value)
                    Dim inertia As Single = CSng(row.Cells(3).Value)
                    materialData(matNo) = (E, A, inertia)
                Next

                ' The lookup of each element's material throws when the number has no material
                ' row, which ends the export through the Catch. Elements still write only their
                ' four integer cells.
                For j = 0 To nElem - 1
                    ie = CInt(dgvElements.Rows(j).Cells(0).Value)
                    ni = CInt(dgvElements.Rows(j).Cells(1).Value)
                    nj = CInt(dgvElements.Rows(j).Cells(2).Value)
                    section = CInt(dgvElements.Rows(j).Cells(3).Value)

                    ' 材料データ取得
                    Dim val As (Double, Double, Double) = materialData(section)

                    PrintLine(1, CStr(ie) & ",  " & CStr(ni) & ",  " & CStr(nj) & ",  " & CStr(section))
                Next

                ' 材料データ出力
                For Each row As DataGridViewRow In dgvMaterials.Rows
                    If row.IsNewRow Then Continue For
                    Dim matNo As Integer = CInt(row.Cells(0).Value)
                    Dim E As Single = CSng(row.Cells(1).Value)
                    Dim A As Single = CSng(row.Cells(2).Value)
                    Dim inertia As Single = CSng(row.Cells(3).Value)
                    PrintLine(1, CStr(matNo) & ",  " & E.ToString("0.00000e+00") & ",  " & A.ToString("0.00000e+00") & ",  " & inertia.ToString("0.00000e+00"))
                Next

                ' 拘束節点データ
                For i = 0 To nSup - 1
                    Dim supNode As Integer = CInt(dgvSupports.Rows(i).Cells(0).Value)
                    Dim fx As Integer = CInt(dgvSupports.Rows(i).Cells(1).Value)
                    Dim ux As Double = CDbl(dgvSupports.Rows(i).Cells(2).Value)
                    Dim fy As Integer = CInt(dgvSupports.Rows(i).Cells(3).Value)
                    Dim uy As Double = CDbl(dgvSupports.Rows(i).Cells(4).Value)
                    Dim fth As Integer = CInt(dgvSupports.Rows(i).Cells(5).Value)
                    Dim uth As Double = CDbl(dgvSupports.Rows(i).Cells(6).Value)
                    PrintLine(1, CStr(supNode) & ",  " & CStr(fx) & ",  " & ux.ToString("0.0##########") & ",  " & CStr(fy) & ",  " & uy.ToString("0.0##########") & ",  " & CStr(fth) & ",  " & uth.ToString("0.0##########"))
                Next

                ' 荷重データ
                For i = 0 To nLoad - 1
                    nt = CInt(dgvLoads.Rows(i).Cells(0).Value)
                    tex = CDbl(dgvLoads.Rows(i).Cells(1).Value)
                    tey = CDbl(dgvLoads.Rows(i).Cells(2).Value)
                    tmt = CDbl(dgvLoads.Rows(i).Cells(3).Value)
                    ' The moment field is preceded by a comma and one space, while every other
                    ' field in this file uses two spaces.
                    PrintLine(1, CStr(nt) & ",  " & tex.ToString("0.00000e+00") & ",  " & tey.ToString("0.00000e+00") & ", " & tmt.ToString("0.00000e+00"))
                Next

                'コメント記録
                Dim fileName As String = System.IO.Path.GetFileName(fname)
                ' The closing note carries only the chosen file's name, not its folder.
                PrintLine(1, "Rm2D Data( " & fileName & " )")

            Catch ex As Exception
                MessageBox.Show("FEMデータ書き込み失敗：" & ex.Message)
                Return
            Finally
                FileClose(1)
            End Try
            MessageBox.Show("FEMデータ書き込み完了：" & fname)

        End If
    End Sub

    ''' <summary>
    ''' Handles copy and paste for all five grids. Copy uses the grid's own clipboard format for the
    ''' selected cells. Paste writes tab-separated text into cells, starting at the current cell.
    ''' </summary>
    Private Sub dgv_KeyDown_CopyPaste(sender As Object, e As KeyEventArgs) _
    Handles dgvNodes.KeyDown, dgvElements.KeyDown, dgvMaterials.KeyDown, dgvSupports.KeyDown, dgvLoads.KeyDown

        Dim dgv As DataGridView = CType(sender, DataGridView)

        ' Ctrl + C（コピー）
        If e.Control AndAlso e.KeyCode = Keys.C Then
            If dgv.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
                Try
                    Clipboard.SetDataObject(dgv.GetClipboardContent())
                    e.Handled = True
                Catch ex As Exception
                    MessageBox.Show("コピーに失敗しました: " & ex.Message)
                End Try
            End If
        End If

        ' Ctrl + V（貼り付け）
        If e.Control AndAlso e.KeyCode = Keys.V Then
            Dim clipboardText As String = Clipboard.GetText()

            If Not String.IsNullOrEmpty(clipboardText) Then
                ' Blank lines are dropped when splitting on CRLF, so a trailing newline does not
                ' overwrite an extra row. Tabs inside a line are kept as field breaks, even empty
                ' ones, so columns stay aligned.
                Dim lines() As String = clipboardText.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim startRow As Integer = dgv.CurrentCell.RowIndex
                Dim startCol As Integer = dgv.CurrentCell.ColumnIndex

                For i = 0 To lines.Length - 1
                    Dim cells() As String = lines(i).Split(New String() {vbTab}, StringSplitOptions.None)
                    For j = 0 To cells.Length - 1
                        Dim rowIdx As Integer = startRow + i
                        Dim colIdx As Integer = startCol + j

                        ' Values falling past the last row or column are discarded. Paste never
                        ' adds rows or columns, and each write raises CellValueChanged, which
                        ' triggers a repaint.
                        If rowIdx < dgv.RowCount AndAlso colIdx < dgv.ColumnCount Then
                            dgv(colIdx, rowIdx).Value = cells(j)
                        End If
                    Next
                Next

                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invalidate alone would wait for the message loop, so Update follows it to run Paint at once.
    ''' </summary>
    Private Sub 再描画ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles 再描画ToolStripMenuItem1.Click
        ' PictureBox1 の再描画をトリガー
        PictureBox1.Invalidate()
        PictureBox1.Update() ' 即時 Paint イベントを実行
    End Sub

    ''' <summary>
    ''' Editing any node cell refits the whole model, which resets the user's pan and zoom.
    ''' </summary>
    Private Sub dgvNodes_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvNodes.CellEndEdit
        CenterModel()
    End Sub

    ''' <summary>
    ''' After confirmation, clears all five grids while leaving the columns in place. The view
    ''' transform is kept, so the next data is drawn with the old scale until it is refitted.
    ''' </summary>
    Private Sub 新規作成ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 新規作成ToolStripMenuItem.Click
        ' ユーザー確認ダイアログ付き
        If MessageBox.Show("すべてのデータを削除して新規作成状態にします。よろしいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            dgvNodes.Rows.Clear()
            dgvElements.Rows.Clear()
            dgvMaterials.Rows.Clear()
            dgvSupports.Rows.Clear()
            dgvLoads.Rows.Clear()
        End If
    End Sub
End Class
