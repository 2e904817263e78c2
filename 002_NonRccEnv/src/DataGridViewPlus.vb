''' <summary>
''' A DataGridView whose ColumnChars(i) lists the characters that can be typed into a cell of
''' column i; Nothing, or no entry for the column, means any character. Control keys such as
''' backspace always pass.
''' </summary>
Public Class DataGridViewPlus
    Inherits DataGridView

    Public Property ColumnChars As String()

    Private Function IsAllowed(ByVal column As Integer, ByVal c As Char) As Boolean
        If Char.IsControl(c) OrElse ColumnChars Is Nothing OrElse column < 0 OrElse column > UBound(ColumnChars) Then Return True
        Return ColumnChars(column) Is Nothing OrElse ColumnChars(column).IndexOf(c) >= 0
    End Function

    Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)
        MyBase.OnEditingControlShowing(e)
        ' The editing control is reused from cell to cell, so the handler is attached once.
        RemoveHandler e.Control.KeyPress, AddressOf EditingControl_KeyPress
        AddHandler e.Control.KeyPress, AddressOf EditingControl_KeyPress
    End Sub

    Private Sub EditingControl_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If CurrentCell IsNot Nothing AndAlso Not IsAllowed(CurrentCell.ColumnIndex, e.KeyChar) Then e.Handled = True
    End Sub
End Class
