' A DataGrid column that draws an image for each row instead of text. The delegate given to the
' constructor maps a row number to an ImageList index, and Paint fills the cell background and
' then stretches that image over the cell. Any paint error, such as a bad index, is swallowed.
Namespace ZALBENO.RELOJ
Public Class CLS_ICON_COLUMN
    Inherits DataGridTextBoxColumn

    Private WithEvents _icons As ImageList
    Private _getIconIndex As delegateGetIconIndexForRow

    Public Sub New(ByVal Icons As ImageList, ByVal getIconIndex As delegateGetIconIndexForRow)
        MyBase.New()
        _icons = Icons
        _getIconIndex = getIconIndex

    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Try
            Dim Index As Integer = _getIconIndex(rowNum)
            g.FillRectangle(backBrush, bounds)
            g.DrawImage(Me._icons.Images(Index), bounds)
        Catch ex As Exception
        End Try
    End Sub


    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal readOnly1 As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        ' String.Equals compares ordinally, so Option Compare Text does not apply here and "icono"
        ' would still enter edit.
        If String.Equals(Me.MappingName, "ICONO") Then
            Exit Sub
        End If
        MyBase.Edit(source, rowNum, bounds, readOnly1, instantText, cellIsVisible)
    End Sub
End Class
End Namespace
