' Lets the user reorder the calculation concepts of one calculation type and save that order. On
' load, GetDataSource reads the concepts for TipoCalculo through CLS_ConceptosCalculoBAL into the
' shared table dt and binds it to the grid. The up and down buttons swap concept data between
' neighbouring rows while each row keeps its Orden, so a concept takes the Orden of the slot it
' moves into. GuardarPrioridad then writes every row's Orden back by num_doc, so TipoCalculo must
' be set before the form loads.
Imports DevExpress.Data
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.Zalbeno.BusinessLayer

Public Class xNOP010001
    ''' <summary>
    ''' Built and bound to the grid by GetDataSource, then read row by row by GuardarPrioridad when
    ''' saving.
    ''' </summary>
    Dim dt As DataTable
    Public Property TipoCalculo As Double
    Private Sub xFEC101010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            GetDataSource()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets an ascending sort on GridColumn4, with BeginSort and EndSort bracketing the change so
    ''' the view re-sorts once.
    ''' </summary>
    Private Sub EstablecerOrdenXPrioridad()
        GridColumn4.SortOrder = ColumnSortOrder.Ascending
        GridView1.BeginSort()
        Try

        Finally
            GridView1.EndSort()
        End Try
    End Sub
    Private Sub GetDataSource()

        Try
            Dim tmp As New CLS_ConceptosCalculoBAL
            Dim dtr As DataTable = tmp.GetConceptosCalculoDT(TipoCalculo)

            ' All four columns are added untyped, so they hold strings, Orden included, and
            ' GuardarPrioridad converts Orden back on assignment.
            dt = New DataTable
            dt.Columns.Add("num_doc")
            dt.Columns.Add("Clave")
            dt.Columns.Add("Descripcion")
            dt.Columns.Add("Orden")

            Dim LenDataTable As Integer
            LenDataTable = 1
            For Each dr As DataRow In dtr.Rows
                Dim prioridad As Integer = 0
                ' A concept with no stored Orden gets its 1-based position in the result; e.g. a
                ' null third row gets 3, while stored values are kept as read.
                If dr("Orden") Is DBNull.Value Then
                    prioridad = LenDataTable
                Else
                    prioridad = CType(dr("Orden"), Integer)
                End If
                dt.Rows.Add(dr("num_doc").ToString, dr("Clave").ToString, dr("Descripcion").ToString, prioridad.ToString)
                LenDataTable += 1
            Next
            GridControl1.DataSource = dt
        Catch ex As Exception

            MessageBox.Show(String.Format("GetDataSource: {0}", ex.Message))
        End Try
    End Sub
    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        Cursor = Cursors.WaitCursor

        Try


            ' Only the three concept fields are exchanged, so Orden stays with the row: with A at
            ' Orden 1 and B focused at Orden 2, pressing Up leaves B in the first row with Orden 1
            ' and A in the second with Orden 2.
            If Not GridView1.GetFocusedRow Is Nothing Then
                If GridView1.GetFocusedDataSourceRowIndex > 0 Then
                    Dim dr As DataRow
                    dr = GridView1.GetFocusedDataRow

                    ' Moving focus before reading dr2 fetches the neighbour and leaves focus on
                    ' the row that now holds the moved concept, so repeated clicks keep moving the
                    ' same concept.
                    GridView1.MovePrev()
                    Dim dr2 As DataRow
                    dr2 = GridView1.GetFocusedDataRow

                    Dim Descripcion As String = dr("Descripcion")
                    Dim Clave As String = dr("Clave")
                    Dim num_doc As String = dr("num_doc")
                    Dim Descripcion2 As String = dr2("Descripcion")
                    Dim Clave2 As String = dr2("Clave")
                    Dim num_doc2 As String = dr2("num_doc")

                    dr.BeginEdit()
                    dr.Item("Descripcion") = Descripcion2
                    dr.Item("Clave") = Clave2
                    dr.Item("num_doc") = num_doc2

                    dr.EndEdit()

                    dr2.BeginEdit()
                    dr2.Item("Descripcion") = Descripcion
                    dr2.Item("Clave") = Clave
                    dr2.Item("num_doc") = num_doc
                    dr2.EndEdit()


                End If
            End If
        Catch ex As Exception

            MessageBox.Show(String.Format("UpSimpleButton_Click: {0}", ex.Message))
        Finally
            SetProgramMessage("")
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try

    End Sub
    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        Cursor = Cursors.WaitCursor

        Try


            If Not GridView1.GetFocusedRow Is Nothing Then
                ' Mirror of btnUp_Click that swaps with the next row, only when the focused row is
                ' not the last.
                If GridView1.GetFocusedDataSourceRowIndex < GridView1.RowCount - 1 Then


                    Dim dr As DataRow
                    dr = GridView1.GetFocusedDataRow

                    GridView1.MoveNext()
                    Dim dr2 As DataRow
                    dr2 = GridView1.GetFocusedDataRow

                    Dim Descripcion As String = dr("Descripcion")
                    Dim Clave As String = dr("Clave")
                    Dim num_doc As String = dr("num_doc")
                    Dim Descripcion2 As String = dr2("Descripcion")
                    Dim Clave2 As String = dr2("Clave")
                    Dim num_doc2 As String = dr2("num_doc")

                    dr.BeginEdit()
                    dr.Item("Descripcion") = Descripcion2
                    dr.Item("Clave") = Clave2
                    dr.Item("num_doc") = num_doc2

                    dr.EndEdit()

                    dr2.BeginEdit()
                    dr2.Item("Descripcion") = Descripcion
                    dr2.Item("Clave") = Clave
                    dr2.Item("num_doc") = num_doc
                    dr2.EndEdit()


                End If
            End If
        Catch ex As Exception

            MessageBox.Show(String.Format("UpSimpleButton_Click: {0}", ex.Message))
        Finally
            SetProgramMessage("")
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try

    End Sub
    Private Sub GuardarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles GuardarBarButtonItem.ItemClick
        GuardarPrioridad()
    End Sub
    Public Sub GuardarPrioridad()

        Try
            Dim ConceptosCalculosInfo As New CLS_ConceptosCalculoInfo
            Dim BAL As New CLS_ConceptosCalculoBAL
            Dim Errores As Integer = 0
            For Each gf As DataRow In dt.Rows
                ' Each concept is reloaded by num_doc and only its Orden is replaced before
                ' saving.
                ConceptosCalculosInfo = BAL.GetEntityObject(gf("num_doc"))
                ConceptosCalculosInfo.Orden = gf("Orden")
                Dim err As Integer = BAL.Save(ConceptosCalculosInfo)
                ' A Save result of 0 counts as a failed row; any other value counts as saved.
                If err = 0 Then
                    Errores += 1
                End If
            Next

            If Errores = 0 Then
                MessageBox.Show("Los datos se guardaron correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Algunos datos no se guardaron correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' The form closes after either message, but not when an exception reaches the Catch.
            Close()
        Catch ex As Exception

            MessageBox.Show("Error en GuardarPrioridad: " & ex.Message)

        End Try


    End Sub

End Class
