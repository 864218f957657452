' Loads payroll receipt rows from an Excel workbook into a book dataset and saves that dataset
' later. ImportDocument reads the first sheet, adds four working columns, and hands the table to
' LoadExcelFile. LoadExcelFile normalizes header names, logs the file through the bitacora
' business layer, and turns each non-blank row into a header row of a new dataset. For each row it
' builds a key from RFC, employee number and pay period, reports blank required columns, and runs
' validateFields for padding, catalog and length checks, collecting problems in ErrorMessage
' instead of throwing. SaveDocument persists the dataset by calling its Update method.
Imports LORVAVEX.PROCNASA.BusinessLayer
Namespace Interfaces

    Public Class CLS_InterfaceExcel
        Public Sub ImportDocument(ExcelPath As String, ByRef BookDataSet As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)

            Try

                Dim ds As DataSet = CLS_Excel.GetExcelData(ExcelPath)
                Dim dt As DataTable = ds.Tables(0)

                ' The four columns are added after every sheet column, so LoadExcelFile's column
                ' loop reaches ErrorMessage last. By then validateFields has already written the
                ' messages for the earlier columns into the source row. New cells start as DBNull,
                ' which is the state CreateClaveNomina checks before it fills the key.
                Dim dc As New DataColumn("ClaveNomina")
                dt.Columns.Add(dc)

                Dim dcError As New DataColumn("ErrorMessage")
                dt.Columns.Add(dcError)

                Dim dcId As New DataColumn("ComprobanteId")
                dt.Columns.Add(dcId)

                Dim dcBookId As New DataColumn("ComprobanteBookId")
                dt.Columns.Add(dcBookId)

                ' BookDataSet becomes Nothing when the sheet has no rows or when the bitacora save
                ' returns an id of zero or less.
                BookDataSet = LoadExcelFile(dt, ExcelPath)


            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Sub
        Public Sub SaveDocument(ByRef BookDataSet As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)
            Try

                BookDataSet.Update()

            Catch ex As Exception
                ' The new exception's message text holds both the message and the stack trace.
                Throw New Exception($"{ex.Message}{vbNewLine}{ex.StackTrace}")
            End Try
        End Sub

        Private Function LoadExcelFile(ByRef dt As DataTable, FileName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
            ' ColumnName and rowNumber are declared outside the Try so the catch block can report
            ' the last column and row reached.
            Dim ColumnName As String = String.Empty
            ' Starts at 1 and is advanced before each row, blank or not, so the first data row is
            ' reported as 2.
            Dim rowNumber As Integer = 1
            Try

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    SetAndVerifyColumnNameAtFileInput(dt)
                    Dim bitacoraBAL As New BusinessLayer.CLS_BitacoraBAL

                    Dim compBal As New BusinessLayer.CLS_ReciboBAL

                    ' The bitacora entry is saved before any row is converted. A non-positive id
                    ' stops the import, and the function falls through to Return Nothing.
                    Dim BitacoraId As Integer = bitacoraBAL.Save(dt, FileName)
                    If BitacoraId > 0 Then

                        Dim oBookDataSet As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eRecibos", "1>2")
                        For Each dr As DataRow In dt.Rows
                            rowNumber += 1
                            ' Rows where every cell is blank are skipped, but they still advance
                            ' rowNumber, so later error messages keep matching sheet positions.
                            If ValidateRow(dr) Then
                                Dim drHeader As DataRow = oBookDataSet.HeaderTable.NewRow
                                ' This runs before the column loop so the ClaveNomina column
                                ' already holds the key when the loop copies it into the header
                                ' row.
                                CreateClaveNomina(dr)

                                For Each dc As DataColumn In dt.Columns
                                    ColumnName = dc.ColumnName
                                    Dim canContinue As Boolean = True

                                    ' Columns in this list may be blank. A blank value in any
                                    ' other column adds a message naming the column and the RFC,
                                    ' and skips validateFields for that column. The row itself is
                                    ' still added.
                                    Dim arrayComparer() As String = New String() {"PUESTO", "MUNICIPIO", "NOEXTERIOR", "CONDICIONESDEPAGO", "SERIE", "SUCURSAL", "TIPODECAMBIO", "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL", "DEPARTAMENTO", "CLABE", "BANCO", "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO", "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", "DESCUENTOINCAPACIDAD", "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", "IMPORTEPAGADOHORASEXTRA", "ERRORMESSAGE", "CLAVENOMINA", "COMPROBANTEID", "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL"}

                                    If Not arrayComparer.Contains(dc.ColumnName.ToUpper()) Then
                                        If IsDBNull(dr(dc)) OrElse String.IsNullOrWhiteSpace(CStr(dr(dc)).ToString()) Then
                                            ' On the first message drHeader("ErrorMessage") is
                                            ' DBNull, which formats as empty text, so the
                                            ' accumulated text starts with a space.
                                            drHeader("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del RFC " & dr("RFC") & " esta vacio , verificar informacion.)", drHeader("ErrorMessage"), dc)
                                            canContinue = False
                                        End If
                                    End If

                                    If drHeader.Table.Columns.Contains(dc.ColumnName) Then
                                        If Not IsDBNull(dr(dc.ColumnName)) Then
                                            ' validateFields may rewrite dr's value (padding or
                                            ' casing) before it is read below. Its messages go to
                                            ' dr("ErrorMessage"), not to the header row.
                                            If canContinue Then validateFields(dr, dc.ColumnName)

                                            ' Blank values are not copied, so the header column
                                            ' keeps its default.
                                            If Not String.IsNullOrWhiteSpace(dr(dc.ColumnName).Trim()) Then
                                                Dim strValue As String = String.Empty
                                                If GetType(String).Equals(drHeader.Table.Columns(dc.ColumnName).DataType) Then
                                                    ' String columns keep only the characters allowed by
                                                    ' this pattern after CleanDiacritics. Other column
                                                    ' types take the raw cell and leave conversion to
                                                    ' the DataRow.
                                                    strValue = CLS_RegEx.CleanDiacritics(dr(dc.ColumnName), "[&^_@|a-zA-Z0-9 ,./-]")
                                                Else
                                                    strValue = dr(dc.ColumnName)
                                                End If

                                                If GetType(DateTime).Equals(drHeader.Table.Columns(dc.ColumnName).DataType) Then
                                                    drHeader(dc.ColumnName) = CLS_DateTime.ParseExact(strValue)
                                                ElseIf dc.ColumnName.ToUpper() = "ERRORMESSAGE" AndAlso Not IsDBNull(drHeader(dc.ColumnName)) Then
                                                    drHeader(dc.ColumnName) = String.Format("{0} {1}", drHeader(dc.ColumnName), strValue.Trim())
                                                Else
                                                    drHeader(dc.ColumnName) = strValue.Trim()
                                                End If

                                            End If
                                        End If
                                    Else
                                        If Not IsDBNull(dr(dc.ColumnName)) Then
                                            Select Case dc.ColumnName.ToUpper()
                                                ' These two sheet columns have different names in
                                                ' the header table, so they are mapped by hand. Any
                                                ' other sheet column with no matching header column
                                                ' is dropped.
                                                Case "FORMADEPAGO"
                                                    drHeader("FormaPago") = dr(dc.ColumnName)
                                                Case "METODODEPAGO"
                                                    drHeader("MetodoPago") = dr(dc.ColumnName)
                                            End Select

                                        End If

                                    End If
                                Next
                                ' Version and IdBitacora are set after the loop, so they overwrite
                                ' anything a same-named sheet column wrote.
                                drHeader("Version") = "2"
                                drHeader("IdBitacora") = BitacoraId

                                oBookDataSet.HeaderTable.Rows.Add(drHeader)
                            End If

                        Next

                        Return oBookDataSet

                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Dim strMessage As New Text.StringBuilder
                ' If the failure happens before the row loop starts, the message shows row 1 and
                ' an empty column name.
                strMessage.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", ColumnName, rowNumber, vbNewLine))
                strMessage.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbNewLine & ex.StackTrace))
                Throw New Exception(strMessage.ToString())
            End Try
        End Function

        Private Sub CreateClaveNomina(Row As DataRow)
            Try
                ' The key is filled only when the cell is still empty.
                If IsDBNull(Row("ClaveNomina")) Then
                    Dim fechaFinal As DateTime
                    Dim fechafInicial As DateTime
                    Dim ClaveNomina As String

                    Try
                        fechaFinal = CLS_DateTime.ParseExact(Row("FechaFinalPago"))
                        fechafInicial = CLS_DateTime.ParseExact(Row("FechaInicialPago"))
                    Catch ex As Exception
                        Dim strFormat As String = CLS_DateTime.GetCurrentDateFormats()
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & strFormat & " ")
                    End Try

                    ' The key is RFC, then NumEmpleado, then the pay-period start and end, each
                    ' date as eight digits in yyyyMMdd form, joined with no separators. For
                    ' example, a 13-character RFC and employee "45" give 13 + 2 + 16 = 31
                    ' characters.
                    ClaveNomina = Row("RFC") + Row("NumEmpleado") + fechafInicial.ToString("yyyyMMdd") + fechaFinal.ToString("yyyyMMdd")

                    Row("ClaveNomina") = ClaveNomina.Trim()

                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Normalizes and checks one column of a source row, chosen by its trimmed upper-case name;
        ''' other columns are left untouched. Problems are appended to Row("ErrorMessage"), and a
        ''' message already present is skipped so repeated calls add nothing twice.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ColumnName As String)
            Dim errorMessage As String
            Select Case ColumnName.Trim.ToUpper
                Case "TIPOHORASEXTRA"
                    ' Only values that read DOBLES or TRIPLES after upper-casing are rewritten.
                    ' Other values pass through unchanged and are not reported.
                    Select Case Row(ColumnName).toUpper().Trim()
                        Case "DOBLES"
                            Row("TIPOHORASEXTRA") = "Dobles"
                        Case "TRIPLES"
                            Row("TIPOHORASEXTRA") = "Triples"
                    End Select

                Case "TIPOREGIMEN"
                    ' TipoRegimen and RiesgoPuesto are checked against their catalog before
                    ' padding. Banco and TipoPercepcion_Deduccion are padded first, so for those
                    ' two a code "2" is looked up as "002".
                    If CatalogosNomina.CLS_Catalogos.CLS_TipoRegimen.VerifyCode(Row("TipoRegimen")) Then
                        Row("TipoRegimen") = validateFields(Row("TipoRegimen"))
                    Else
                        errorMessage = "Verificar el campo TipoRegimen del RFC " & Row("RFC") & " el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = errorMessage
                        Else
                            If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                        End If
                    End If

                Case "BANCO"
                    ' A blank Banco is accepted and skips both padding and the catalog check.
                    If Not String.IsNullOrWhiteSpace(Row("Banco")) Then
                        Row("Banco") = validateFields(Row("Banco"))
                        If Not CatalogosNomina.CLS_Catalogos.CLS_Bancos.VerifyCode(Row("Banco")) Then
                            errorMessage = "Verificar el campo Banco del RFC " & Row("RFC") & " el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = errorMessage
                            Else
                                If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                            End If
                        End If
                    End If

                Case "RIESGOPUESTO"
                    If CatalogosNomina.CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(Row("RiesgoPuesto")) Then
                        Row("RiesgoPuesto") = validateFields(Row("RiesgoPuesto"))
                    Else
                        errorMessage = "Verificar el campo RiesgoPuesto del RFC " & Row("RFC") & " el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = errorMessage
                        Else
                            If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                        End If
                    End If


                Case "TIPOPERCEPCION_DEDUCCION"
                    If Not (Row("TIPOMOVIMIENTO") = "I") Then
                        If Not (Row("TIPOMOVIMIENTO") = "H") Then
                            Row("TipoPercepcion_Deduccion") = validateFields(Row("TipoPercepcion_Deduccion"))
                            If Not CatalogosNomina.CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Row("TipoPercepcion_Deduccion")) Then
                                errorMessage = "Verificar el campo TipoPercepcion_Deduccion del RFC " & Row("RFC") & " el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion_Deduccion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = errorMessage
                                Else
                                    If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                                End If
                            End If
                        End If
                    End If

                Case "CLABE"
                    If Not IsDBNull(Row("CLABE")) AndAlso
                    Not String.IsNullOrWhiteSpace(Row("CLABE")) AndAlso
                    Not (CStr(Row("CLABE")).Trim.Replace(vbCr, "").Length = 18) Then
                        errorMessage = "Verificar el campo CLABE del RFC " & Row("RFC") & " el valor " & Row("CLABE") & " no es valido. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = errorMessage
                        Else
                            If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                        End If
                    End If

                Case "CLAVE"
                    Row("Clave") = validateFields(Row("Clave"))


                Case "CURP"
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) Then
                        Dim curp As String = Row("CURP")
                        ' CURP length is measured after trimming, so surrounding spaces do not
                        ' cause an error.
                        If Not (curp.Trim.Length = 18) Then
                            errorMessage = "Verificar el campo CURP del RFC " & Row("RFC") & " el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = errorMessage
                            Else
                                If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                            End If
                        End If
                    End If

                Case "RFC"
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) Then
                        Dim rfc As String = Row("RFC")
                        ' RFC length is measured without trimming. A 13-character RFC with a
                        ' trailing space counts as 14 and is reported.
                        If Not (rfc.Length = 13) Then
                            errorMessage = "Verificar el campo RFC del RFC " & Row("RFC") & " el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = errorMessage
                            Else
                                If Not CStr(Row("ErrorMessage")).Contains(errorMessage) Then Row("ErrorMessage") += errorMessage
                            End If
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Pads the trimmed text with leading zeros to at least three characters: "7" becomes
        ''' "007", "12" becomes "012", and "1234" stays as it is. An empty or whitespace value
        ''' becomes "000".
        ''' </summary>
        Private Function validateFields(RowValue As Object) As String
            Dim newValue As String = String.Empty
            newValue = RowValue.ToString().Trim()
            If newValue.Length < 3 Then
                Do While newValue.Length < 3
                    newValue = String.Format("0{0}", newValue)
                Loop
            End If
            Return newValue
        End Function

        ''' <summary>
        ''' Returns True as soon as any cell holds non-whitespace text. Only DBNull and
        ''' whitespace-only cells count as blank.
        ''' </summary>
        Private Function ValidateRow(row As DataRow) As Boolean
            For Each col As DataColumn In row.Table.Columns
                If Not IsDBNull(row(col)) AndAlso Not String.IsNullOrWhiteSpace(row(col)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes spaces and the diaeresis on U from header names. For example, "Forma de Pago"
        ''' becomes "FormadePago", which matches the FORMADEPAGO case in LoadExcelFile. If two
        ''' headers reduce to the same name, the DataColumnCollection rejects the rename with an
        ''' exception.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            For Each dcf As DataColumn In dt.Columns
                dcf.ColumnName = dcf.ColumnName.Replace("Ü", "U")
                dcf.ColumnName = dcf.ColumnName.Replace("ü", "u")
                dcf.ColumnName = dcf.ColumnName.Replace(" ", "")
            Next
        End Sub

    End Class
End Namespace
