Imports System
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Column style that draws one picture per row from an image list, using the cell's integer value
''' as the index into that list.
''' </summary>
Public Class BExDataGridStyleImage
  Inherits DataGridColumnStyle

  Private mImageList As ImageList

  Private isEditing As Boolean = False
  Private mSize As Size = New Size(16, 16)

  WriteOnly Property ImageList As ImageList
    Set(value As ImageList)
      mImageList = value
    End Set
  End Property

  Protected Overrides Sub Abort(ByVal rowNum As Integer)
    isEditing = False
    Invalidate()
  End Sub

  'Commit Method - Complete Edit of Cell and update grid back from editing control
  Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
    ' Edit opens no editor, so there is never a value to write back; this always reports success.
    If isEditing = False Then
      ''SAP: currently there is nothing to commit.
      Return True
    End If
    'Commit edit
    isEditing = False
    Invalidate()
    Return True
  End Function

  'Edit Method - Initiates Cell Editing and places host control in grid
  Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
    ''SAP: Do nothing at present
  End Sub

  'Height of Cell
  Protected Overrides Function GetMinimumHeight() As Integer
    ' Height is fixed at 14 whatever the cell value is.
    Return 14
  End Function

  Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
    Return 14
  End Function

  'Size of Cell
  Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Size
    Return mSize
  End Function

  'Initiates Drawing of Cell Content (e.g. Displayed Text)
  Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
    Paint(g, bounds, source, rowNum, False)
  End Sub

  'Paints the image of the cell's index onto the cell in the grid
  Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
    Dim lIMageIndexObj As Object = GetColumnValueAtRow(source, rowNum)
    Dim lImageIndex As Integer = -1
    ' A DBNull cell becomes -1, which means no image; any other value must convert to an Integer
    ' or CInt throws.
    If lIMageIndexObj IsNot DBNull.Value Then
      lImageIndex = CInt(lIMageIndexObj)
    End If
    Dim r As Rectangle = bounds
    ' Only the grid's current row gets a YellowGreen border.
    If DataGridTableStyle.DataGrid.CurrentRowIndex = rowNum Then
      g.FillRectangle(Brushes.GhostWhite, r)
      ' DrawRectangle covers Width + 1 pixels, so one is taken off to keep the right edge inside
      ' the cell.
      r.Width = r.Width - 1
      ' An image is drawn only when a list is set and 0 <= index < Images.Count; otherwise the
      ' cell shows just its background.
      If Not (lImageIndex < 0 OrElse mImageList Is Nothing OrElse lImageIndex >= mImageList.Images.Count) Then
        g.DrawImage(mImageList.Images.Item(lImageIndex), bounds.X, bounds.Y)
      End If
      g.DrawRectangle(Pens.YellowGreen, r)
    Else
      g.FillRectangle(Brushes.GhostWhite, r)
      r.Offset(0, 2)
      r.Height = r.Height - 2
      If Not (lImageIndex < 0 OrElse mImageList Is Nothing OrElse lImageIndex >= mImageList.Images.Count) Then
        g.DrawImage(mImageList.Images.Item(lImageIndex), bounds.X, bounds.Y)
      End If
    End If
  End Sub

End Class
