' Stand-in for the outside grid control TorneRel.Libraries.StockGridView.StockGridList, which no
' registry serves. It keeps the per-cell matrices that wcWarrant reads and writes, draws them on the
' PictureBox it is given, hit-tests the mouse and scrolls the rows. It has no in-grid editing,
' resizing, sorting, row selection or column swapping: the control switches those off.
Namespace TorneRel.Libraries.StockGridView
    Public Class StockGridList
        Public Enum TextAlign
            LeftCenter
            MiddleCenter
        End Enum

        Public Event MouseOver(ByVal Row As Long, ByVal Col As Long, ByVal x As Single, ByVal y As Single)
        Public Event MouseLeave(ByVal Row As Long, ByVal Col As Long)

        Private Class Cell
            Public Text As String = ""
            Public ForeColor As Color = Color.White
            Public BackColor As Color = Color.Empty
            Public Bold As Boolean
            Public Underline As Boolean
            Public Align As TextAlign = TextAlign.MiddleCenter
            Public FormatString As String = ""
        End Class

        ' Row 0 is the column-header row, column 0 the blank dummy column of width 0.
        Private ReadOnly m_Cells As New List(Of List(Of Cell))
        Private ReadOnly m_Widths As New List(Of Integer)
        Private WithEvents m_PictureBox As PictureBox
        Private m_TopRow As Integer = 1
        Private m_OverRow As Integer = -1
        Private m_OverCol As Integer = -1
        Private m_RowHeight As Integer
        Private m_RowHeightFont As String = ""

        Public Property RowSel As Integer
        Public Property ColSel As Integer
        Public Property BackColor As Color = Color.Black
        Public Property Border As Boolean
        Public Property BorderColor As Color = Color.DimGray
        Public Property FontName As String = "Tahoma"
        Public Property FontSize As Integer = 10
        Public Property ColumnHeaderVisible As Boolean = True
        Public Property StepFirstRow As Integer
        Public Property CanResizeColumn As Boolean
        Public Property CanSortByColumn As Boolean
        Public Property CanSelectionRow As Boolean
        Public Property AutoScrollBar As Boolean
        Public Property CanSwapColumn As Boolean

        Public Sub New()
            m_Widths.Add(0)
            m_Cells.Add(New List(Of Cell) From {New Cell})
        End Sub

        Public Property PictureBox As PictureBox
            Get
                Return m_PictureBox
            End Get
            Set(ByVal Value As PictureBox)
                m_PictureBox = Value
                If Value IsNot Nothing Then Value.Invalidate()
            End Set
        End Property

        Public ReadOnly Property Rows As Integer
            Get
                Return m_Cells.Count - 1
            End Get
        End Property

        Public Sub AddColumn(ByVal Name As String, ByVal Width As Integer)
            m_Widths.Add(Width)
            For Each oRow As List(Of Cell) In m_Cells
                oRow.Add(New Cell)
            Next
            m_Cells(0)(m_Widths.Count - 1).Text = Name
        End Sub

        ' The stand-in has no in-grid editor, so an edit column is only accepted.
        Public Sub InitialEditColumn(ByVal Name As String, ByVal Width As Integer, ByVal MaxLength As Integer)
        End Sub

        Public Sub AddItem(ByVal Text As String)
            Dim oRow As New List(Of Cell)
            For i As Integer = 0 To m_Widths.Count - 1
                oRow.Add(New Cell)
            Next
            Dim arrText() As String = Text.Split(ControlChars.Tab)
            For i As Integer = 0 To Math.Min(arrText.Length, m_Widths.Count - 1) - 1
                oRow(i + 1).Text = arrText(i)
            Next
            m_Cells.Add(oRow)
        End Sub

        Public Property TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Get
                Return m_Cells(Row)(Col).Text
            End Get
            Set(ByVal Value As String)
                m_Cells(Row)(Col).Text = If(Value, "")
            End Set
        End Property

        Public Property ForeColorMatrix(ByVal Row As Integer, ByVal Col As Integer) As Color
            Get
                Return m_Cells(Row)(Col).ForeColor
            End Get
            Set(ByVal Value As Color)
                m_Cells(Row)(Col).ForeColor = Value
            End Set
        End Property

        Public Property BackColorMatrix(ByVal Row As Integer, ByVal Col As Integer) As Color
            Get
                Return m_Cells(Row)(Col).BackColor
            End Get
            Set(ByVal Value As Color)
                m_Cells(Row)(Col).BackColor = Value
            End Set
        End Property

        Public Property FontBoldMatrix(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Get
                Return m_Cells(Row)(Col).Bold
            End Get
            Set(ByVal Value As Boolean)
                m_Cells(Row)(Col).Bold = Value
            End Set
        End Property

        Public Property TextUnderlineMatrix(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Get
                Return m_Cells(Row)(Col).Underline
            End Get
            Set(ByVal Value As Boolean)
                m_Cells(Row)(Col).Underline = Value
            End Set
        End Property

        Public Property TextAlignMatrix(ByVal Row As Integer, ByVal Col As Integer) As TextAlign
            Get
                Return m_Cells(Row)(Col).Align
            End Get
            Set(ByVal Value As TextAlign)
                m_Cells(Row)(Col).Align = Value
            End Set
        End Property

        Public Property FormatStringMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Get
                Return m_Cells(Row)(Col).FormatString
            End Get
            Set(ByVal Value As String)
                m_Cells(Row)(Col).FormatString = If(Value, "")
            End Set
        End Property

        Public Property ColumnWidth(ByVal Col As Integer) As Integer
            Get
                Return m_Widths(Col)
            End Get
            Set(ByVal Value As Integer)
                m_Widths(Col) = Value
            End Set
        End Property

        ' Measured once for each FontName and FontSize, not on every paint and mouse move.
        Private ReadOnly Property RowHeight As Integer
            Get
                If m_RowHeightFont <> FontName & "|" & FontSize Then
                    Using oFont As New Font(FontName, FontSize)
                        m_RowHeight = oFont.Height + 6
                    End Using
                    m_RowHeightFont = FontName & "|" & FontSize
                End If
                Return m_RowHeight
            End Get
        End Property

        Private ReadOnly Property HeaderHeight As Integer
            Get
                Return If(ColumnHeaderVisible, RowHeight, 0)
            End Get
        End Property

        Public Function GetCellLeft(ByVal Row As Integer, ByVal Col As Integer) As Integer
            Dim nLeft As Integer = 0
            For i As Integer = 0 To Col - 1
                nLeft += m_Widths(i)
            Next
            Return nLeft
        End Function

        Public Function GetCellTop(ByVal Row As Integer, ByVal Col As Integer) As Integer
            If Row = 0 Then Return 0
            Return HeaderHeight + (Row - m_TopRow) * RowHeight
        End Function

        Private Function CellRect(ByVal Row As Integer, ByVal Col As Integer) As Rectangle
            Return New Rectangle(GetCellLeft(Row, Col), GetCellTop(Row, Col), m_Widths(Col), RowHeight)
        End Function

        ' Finds the cell under a point of the PictureBox; False when the point is on no cell.
        Private Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef Row As Integer, ByRef Col As Integer) As Boolean
            If y < 0 OrElse x < 0 Then Return False
            If y < HeaderHeight Then
                Row = 0
            Else
                Row = m_TopRow + (y - HeaderHeight) \ RowHeight
                If Row > Rows Then Return False
            End If
            Dim nLeft As Integer = 0
            For i As Integer = 1 To m_Widths.Count - 1
                nLeft += m_Widths(i - 1)
                If x >= nLeft AndAlso x < nLeft + m_Widths(i) Then
                    Col = i
                    Return True
                End If
            Next
            Return False
        End Function

        Public Function OnMouseDown(ByVal x As Integer, ByVal y As Integer) As Boolean
            Dim nRow, nCol As Integer
            If Not HitTest(x, y, nRow, nCol) Then Return False
            RowSel = nRow
            ColSel = nCol
            Return True
        End Function

        Public Sub OnMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
            If m_PictureBox Is Nothing Then Exit Sub
            Dim nVisible As Integer = Math.Max(1, (m_PictureBox.Height - HeaderHeight) \ RowHeight)
            If Rows <= nVisible Then Exit Sub
            Dim nTop As Integer = m_TopRow - Math.Sign(e.Delta) * 3
            m_TopRow = Math.Max(1, Math.Min(nTop, Rows - nVisible + 1))
            m_PictureBox.Invalidate()
        End Sub

        ' Called from a timer thread as well, so it repaints on the PictureBox's own thread.
        Public Sub DrawCell(ByVal Row As Integer, ByVal Col As Integer)
            If m_PictureBox Is Nothing OrElse Not m_PictureBox.IsHandleCreated Then Exit Sub
            If m_PictureBox.InvokeRequired Then
                m_PictureBox.BeginInvoke(New Action(Of Integer, Integer)(AddressOf DrawCell), Row, Col)
            Else
                m_PictureBox.Invalidate(CellRect(Row, Col))
            End If
        End Sub

        Private Sub m_PictureBox_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles m_PictureBox.Paint
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim nHeight As Integer = RowHeight
            ' One font for each style in use, made once a paint.
            Dim dicFonts As New Dictionary(Of FontStyle, Font)
            Using oFormat As New StringFormat(StringFormatFlags.NoWrap), oPen As New Pen(BorderColor)
                oFormat.LineAlignment = StringAlignment.Center
                oFormat.Trimming = StringTrimming.EllipsisCharacter
                Dim lstRows As New List(Of Integer)
                If ColumnHeaderVisible Then lstRows.Add(0)
                For nRow As Integer = m_TopRow To Rows
                    lstRows.Add(nRow)
                Next
                For Each nRow As Integer In lstRows
                    Dim nTop As Integer = GetCellTop(nRow, 0)
                    If nTop > m_PictureBox.Height Then Exit For
                    Dim nLeft As Integer = 0
                    For nCol As Integer = 1 To m_Widths.Count - 1
                        Dim oCell As Cell = m_Cells(nRow)(nCol)
                        Dim oRect As New Rectangle(nLeft, nTop, m_Widths(nCol), nHeight)
                        nLeft += m_Widths(nCol)
                        If oRect.Width <= 0 OrElse Not e.ClipRectangle.IntersectsWith(oRect) Then Continue For
                        If Not oCell.BackColor.IsEmpty Then
                            Using oBrush As New SolidBrush(oCell.BackColor)
                                g.FillRectangle(oBrush, oRect)
                            End Using
                        End If
                        If Border Then g.DrawRectangle(oPen, oRect.X, oRect.Y, oRect.Width - 1, oRect.Height - 1)
                        Dim strText As String = oCell.Text
                        If oCell.FormatString <> "" AndAlso IsNumeric(strText) Then strText = Format(CDbl(strText), oCell.FormatString)
                        oFormat.Alignment = If(oCell.Align = TextAlign.LeftCenter, StringAlignment.Near, StringAlignment.Center)
                        Dim nStyle As FontStyle = If(oCell.Bold, FontStyle.Bold, FontStyle.Regular) Or If(oCell.Underline, FontStyle.Underline, FontStyle.Regular)
                        If Not dicFonts.ContainsKey(nStyle) Then dicFonts(nStyle) = New Font(FontName, FontSize, nStyle)
                        Using oBrush As New SolidBrush(oCell.ForeColor)
                            g.DrawString(strText, dicFonts(nStyle), oBrush, New RectangleF(oRect.X + 2, oRect.Y, oRect.Width - 4, oRect.Height), oFormat)
                        End Using
                    Next
                Next
            End Using
            For Each oFont As Font In dicFonts.Values
                oFont.Dispose()
            Next
        End Sub

        ' Raises MouseLeave for the cell the pointer left and MouseOver for the cell it entered.
        Private Sub m_PictureBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_PictureBox.MouseMove
            Dim nRow, nCol As Integer
            If Not HitTest(e.X, e.Y, nRow, nCol) Then
                nRow = -1
                nCol = -1
            End If
            If nRow = m_OverRow AndAlso nCol = m_OverCol Then Exit Sub
            If m_OverRow >= 0 Then RaiseEvent MouseLeave(m_OverRow, m_OverCol)
            m_OverRow = nRow
            m_OverCol = nCol
            If nRow >= 0 Then RaiseEvent MouseOver(nRow, nCol, e.X, e.Y)
        End Sub

        Private Sub m_PictureBox_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_PictureBox.MouseLeave
            If m_OverRow >= 0 Then RaiseEvent MouseLeave(m_OverRow, m_OverCol)
            m_OverRow = -1
            m_OverCol = -1
        End Sub
    End Class
End Namespace
