Namespace SchoolPROVer7_取込み
''' <summary>
''' Alignment はヘッダー、TextAlign はセル文字の配置。
''' </summary>
Public Class DataGridTextAlignColumn
    Inherits DataGridTextBoxColumn

    Public Property TextAlign As HorizontalAlignment

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Dim value As Object = GetColumnValueAtRow(source, rowNum)
        Dim fmt As New StringFormat

        ' CStr would throw on DBNull, so a null cell draws the column's NullText instead.
        If IsDBNull(value) Then value = NullText
        ' Only Center and Right change the format; Left keeps the StringFormat default, near
        ' alignment.
        Select Case TextAlign
            Case HorizontalAlignment.Center
                fmt.Alignment = StringAlignment.Center
            Case HorizontalAlignment.Right
                fmt.Alignment = StringAlignment.Far
        End Select
        g.FillRectangle(backBrush, bounds)
        ' The text box starts 2 pixels below the cell top and is 2 pixels shorter, and the grid's
        ' font is used for every column.
        g.DrawString(CStr(value), DataGridTableStyle.DataGrid.Font, foreBrush, New RectangleF(bounds.X, bounds.Y + 2, bounds.Width, bounds.Height - 2), fmt)
    End Sub
End Class
End Namespace
