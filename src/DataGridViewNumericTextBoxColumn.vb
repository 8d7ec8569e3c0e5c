''' <summary>A text column whose cells take numbers only; a decimal point only where AllowDecimal.</summary>
Public Class DataGridViewNumericTextBoxColumn
    Inherits DataGridViewTextBoxColumn

    Public Property AllowDecimal As Boolean

    Public Sub New()
        CellTemplate = New DataGridViewNumericTextBoxCell
    End Sub
End Class

Public Class DataGridViewNumericTextBoxCell
    Inherits DataGridViewTextBoxCell

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The grid hands the same editing box to every text cell, so it is hooked once and asks
        ' the cell being edited.
        RemoveHandler DataGridView.EditingControl.KeyPress, AddressOf NumbersOnly
        AddHandler DataGridView.EditingControl.KeyPress, AddressOf NumbersOnly
    End Sub

    Private Shared Sub NumbersOnly(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim box As DataGridViewTextBoxEditingControl = sender
        Dim col = TryCast(box.EditingControlDataGridView.CurrentCell.OwningColumn, DataGridViewNumericTextBoxColumn)
        If col Is Nothing OrElse Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) Then Return
        e.Handled = Not (col.AllowDecimal AndAlso e.KeyChar = "."c AndAlso Not box.Text.Contains("."))
    End Sub
End Class
