Imports System.Windows.Forms
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement


''' <summary>
''' New cells in this column are DataGridViewDisableButtonCell, created from the cell template.
''' </summary>
Public Class DataGridViewDisableButtonColumn
    Inherits DataGridViewButtonColumn

    Public Sub New()
        Dim dataGridViewCell1 As _
            New DataGridViewDisableButtonCell()
        Me.CellTemplate = dataGridViewCell1
    End Sub

End Class
Public Class DataGridViewDisableButtonCell
    Inherits DataGridViewButtonCell

    Private enabledValue As Boolean
    ''' <summary>
    ''' Only painting depends on this flag, so the cell still raises click events and handlers
    ''' must check Enabled. Setting it does not repaint the cell; invalidate the cell to show
    ''' the change.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return enabledValue
        End Get
        Set(ByVal value As Boolean)
            enabledValue = value
        End Set
    End Property

    ' Override the Clone method so that the Enabled property is copied.
    Public Overrides Function Clone() As Object
        Dim dataGridViewCell As DataGridViewDisableButtonCell = CType(MyBase.Clone(), DataGridViewDisableButtonCell)
        ' The grid creates row cells by cloning the template. Without this line each copy
        ' would come back enabled from the constructor.
        dataGridViewCell.Enabled = Enabled
        Return dataGridViewCell
    End Function

    ' By default, enable the button cell.
    Public Sub New()
        enabledValue = True
    End Sub

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal elementState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        ' The button cell is disabled, so paint the border, 
        ' background, and disabled button for the cell.
        If (Not enabledValue) Then

            Dim rectangle As Rectangle

            ' Draw the cell background, if specified.
            If ((paintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background) Then


                ' This fills with BackColor even when the cell is selected, so a disabled cell
                ' shows no selection highlight.
                Dim cellBackground As New SolidBrush(cellStyle.BackColor)
                graphics.FillRectangle(cellBackground, cellBounds)

                cellBackground.Dispose()


            End If

            ' Draw the cell borders, if specified.
            If ((paintParts And DataGridViewPaintParts.Border) = DataGridViewPaintParts.Border) Then
                PaintBorder(graphics, clipBounds, cellBounds, cellStyle, _
                    advancedBorderStyle)
            End If

            ' Calculate the area in which to draw the button.
            rectangle = cellBounds
            Dim currentBorderWidths As Rectangle = Me.BorderWidths(advancedBorderStyle)
            ' BorderWidths gives the left and top widths in X and Y, and the right and bottom
            ' widths in Width and Height. Example: a cell at (10, 20, 100, 22) with one-pixel
            ' right and bottom borders gives a button at (10, 20, 99, 21).
            rectangle.X = rectangle.X + currentBorderWidths.X

            rectangle.Y = rectangle.Y + currentBorderWidths.Y
            rectangle.Height = rectangle.Height - currentBorderWidths.Height
            rectangle.Width = rectangle.Width - currentBorderWidths.Width

            ' Draw the disabled button.                
            ButtonRenderer.DrawButton(graphics, rectangle, System.Windows.Forms.VisualStyles.PushButtonState.Disabled)


            ' Draw the disabled button text. 
            If (TypeOf Me.FormattedValue Is String) Then
                ' The text comes from FormattedValue and is drawn grey in the grid font.
                ' Non-string values draw no text.
                TextRenderer.DrawText(graphics, CStr(Me.FormattedValue),
                Me.DataGridView.Font, rectangle, SystemColors.GrayText)
            End If
        Else
            ' The button cell is enabled, so let the base class 
            ' handle the painting.
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, (paintParts))
        End If
    End Sub
End Class
