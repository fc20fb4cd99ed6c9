' Shows an integer percentage in a DataGridView column as a filled bar with the number drawn over
' it. The column only installs the progress cell as its template. Each cell reports a shared 1×1
' bitmap as its formatted value. In Paint, the cell lets the base draw everything except the
' content foreground, then draws the bar and the percentage text itself.
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.ComponentModel

Public Class DataGridViewProgressColumn
    Inherits DataGridViewImageColumn

    Public Sub New()
        ' New rows clone this template, so the column's cells are progress cells.
        CellTemplate = New DataGridViewProgressCell()

    End Sub

End Class

Class DataGridViewProgressCell
    Inherits DataGridViewImageCell
    ''' <summary>
    ''' One blank 1×1 bitmap shared by every progress cell, created once in the shared constructor.
    ''' </summary>
    Shared emptyImage As Image
    Shared Sub New()
        emptyImage = New Bitmap(1, 1, PixelFormat.Format32bppArgb)
    End Sub

    Public Sub New()
        ' Values are typed Integer; Paint reads them as a whole-number percentage.
        Me.ValueType = GetType(Integer)


    End Sub

    ''' <summary>
    ''' Ignores the value and returns the shared blank bitmap, so the image cell never has real
    ''' content to render.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(value As Object,
    rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle,
    valueTypeConverter As TypeConverter,
    formattedValueTypeConverter As TypeConverter,
    context As DataGridViewDataErrorContexts) As Object


        Return emptyImage
    End Function

    Protected Overrides Sub Paint(g As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        Try
            ' Draws the progress bar and percentage in the cell.
            Dim percent As Integer = CInt(value)
            ' Converts the percentage to a fraction: 75 gives 0.75.
            Dim progressVal As Single = (CSng(percent) / 100.0F)

            Dim backColorBrush As Brush = New SolidBrush(cellStyle.BackColor)

            Dim foreColorBrush As Brush = New SolidBrush(cellStyle.ForeColor)

            ' The base paints background, borders and selection but not the content foreground, so
            ' the blank image is skipped and the bar and text are drawn on top.
            MyBase.Paint(g, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, (paintParts And Not DataGridViewPaintParts.ContentForeground))

            ' Draw all this data in the foreground style.
            If progressVal > 0 Then
                ' The bar is inset 2 px, and its width is the fraction of the full cell width
                ' minus 4: 50% of a 100 px cell gives 46.
                g.FillRectangle(New SolidBrush(Cor_Concluido), cellBounds.X + 2, cellBounds.Y + 2, Convert.ToInt32((progressVal * cellBounds.Width - 4)), cellBounds.Height - 4)

                ' The text starts 5 px left of the cell's middle: a 100 px cell puts it at X + 45.
                g.DrawString(percent.ToString() + "%", cellStyle.Font, foreColorBrush, cellBounds.X +
             cellBounds.Width / 2 - 5, cellBounds.Y + 2)
            Else
                ' At 0% there is no bar. The current row's text uses the selection fore color; with
                ' no current row every row uses the plain one.
                If Me.DataGridView.CurrentRow IsNot Nothing AndAlso Me.DataGridView.CurrentRow.Index = rowIndex Then
                    g.DrawString(percent.ToString() + "%", cellStyle.Font, New SolidBrush(cellStyle.SelectionForeColor), cellBounds.X +
            cellBounds.Width / 2 - 5, cellBounds.Y + 2)
                Else
                    g.DrawString(percent.ToString() + "%", cellStyle.Font, foreColorBrush, cellBounds.X +
             cellBounds.Width / 2 - 5, cellBounds.Y + 2)

                End If

            End If

        Catch EX As Exception

        End Try
    End Sub


End Class
