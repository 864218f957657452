' Turns the first sheet of a spreadsheet into header rows of a CLS_BookDataset, and saves that
' dataset later through SaveDocument. ImportDocument reads the sheet, adds four working columns
' and passes the table to LoadExcelFile. LoadExcelFile normalizes the headers and records a log
' entry with CLS_BitacoraBAL. It then builds a ClaveNomina for each non-blank row, normalizes and
' checks catalog fields in the source row, and copies matching columns into a new header row.
' Problems go into ErrorMessage as text rather than stopping the import, while any exception is
' rethrown as a plain Exception with a Spanish message.
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports System.Text
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina

Namespace Interfaces
    Public Class CLS_InterfaceExcel

        Public Sub ImportDocument(ByVal ExcelPath As String, ByRef BookDataSet As CLS_BookDataset)
            Try
                ' Only Tables(0) is read, so any other sheets returned by CLS_Excel.GetExcelData
                ' are ignored.
                Dim Table As DataTable = CLS_Excel.GetExcelData(ExcelPath).Tables(0)
                ' These working columns are appended after the spreadsheet's own columns. Because
                ' the copy loop walks columns in order, ErrorMessage is copied only after every
                ' spreadsheet column has been validated.
                Dim ClaveNomina As New DataColumn("ClaveNomina")
                Table.Columns.Add(ClaveNomina)

                Dim ErrorMessageColumn As New DataColumn("ErrorMessage")
                Table.Columns.Add(ErrorMessageColumn)


                Dim ComprobanteId As New DataColumn("ComprobanteId")
                Table.Columns.Add(ComprobanteId)

                Dim ComprobanteBookId As New DataColumn("ComprobanteBookId")
                Table.Columns.Add(ComprobanteBookId)

                ' BookDataSet is set to Nothing when the sheet is empty or when the log entry does
                ' not get a positive id.
                BookDataSet = LoadExcelFile(Table, ExcelPath)
            Catch ex As Exception
                ' Callers receive a plain Exception that carries only the message text of the
                ' original error.
                Throw New Exception(ex.Message)
            End Try
        End Sub
        Public Sub SaveDocument(ByRef BookDataSet As CLS_BookDataset)
            Try
                BookDataSet.Update()
            Catch ex As Exception
                ' Unlike ImportDocument, the stack trace is kept in the message text. Passing
                ' Nothing also ends here, as the NullReferenceException from Update is wrapped.
                Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End Sub
        Private Function LoadExcelFile(ByRef dt As DataTable, ByVal FileName As String) As CLS_BookDataset
            Dim CurrentColumnName As String = String.Empty
            ' Starts at 1 and is raised before each row is handled, so the first data row is
            ' reported as number 2 in the error text.
            Dim CurrentIndex As Integer = 1
            Try
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Header names must be normalized before any lookup by name, including the
                    ' FORMADEPAGO and METODODEPAGO cases and the matching against HeaderTable
                    ' columns.
                    SetAndVerifyColumnNameAtFileInput(dt)
                    Dim BitacoraBAL As New CLS_BitacoraBAL()
                    Dim ReciboBAL As New CLS_ReciboBAL()
                    ' Every header row built below is tied to this log id through its IdBitacora
                    ' column.
                    Dim IdBitacora As Integer = BitacoraBAL.Save(dt, FileName)
                    If IdBitacora > 0 Then
                        Dim BookDataset = New CLS_BookDataset("eRecibos", "1>2")
                        For Each Row As DataRow In dt.Rows
                            CurrentIndex = CurrentIndex + 1
                            ' Rows that are blank in every column are skipped silently, but they
                            ' still advance CurrentIndex.
                            If ValidateRow(Row) Then
                                Dim NewRowDataSet As DataRow = BookDataset.HeaderTable.NewRow()
                                ' This runs before the column loop, so a failure to parse the
                                ' payment dates aborts the whole import on this row.
                                CreateClaveNomina(Row)
                                For Each Column As DataColumn In dt.Columns
                                    CurrentColumnName = Column.ColumnName
                                    ' These upper-cased names are the optional columns. Any other
                                    ' column that is null or whitespace gets an "empty value" note
                                    ' in ErrorMessage.
                                    Dim ValidColumns() As String = {"PUESTO", "MUNICIPIO", "NOEXTERIOR", "CONDICIONESDEPAGO", "SERIE", "SUCURSAL", "TIPODECAMBIO", "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL", "DEPARTAMENTO", "CLABE", "BANCO", _
                                                                    "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO", "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", _
                                                                    "DESCUENTOINCAPACIDAD", "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", "IMPORTEPAGADOHORASEXTRA", _
                                                                    "ERRORMESSAGE", "CLAVENOMINA", "COMPROBANTEID", "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL"}


                                    Dim validateFieldsNeeded As Boolean = True
                                    If Not ValidColumns.Contains(Column.ColumnName.ToUpper()) AndAlso (IsDBNull(Row(Column)) OrElse String.IsNullOrWhiteSpace(CStr(Row(Column)).ToString())) Then
                                        ' On the first note the previous ErrorMessage is DBNull,
                                        ' which formats as empty, so the text starts with a space.
                                        ' The column is written into the text by its name.
                                        NewRowDataSet("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del RFC " & Row("RFC") & " esta vacio , verificar informacion.)", NewRowDataSet("ErrorMessage"), Column)
                                        ' An empty required column skips validateFields, so its
                                        ' catalog check does not add a second message for the same
                                        ' value.
                                        validateFieldsNeeded = False
                                    End If
                                    If NewRowDataSet.Table.Columns.Contains(Column.ColumnName) AndAlso Not IsDBNull(Row(Column.ColumnName)) Then
                                        If validateFieldsNeeded Then
                                            ' validateFields changes the source Row itself, for
                                            ' example by zero padding or by appending to
                                            ' ErrorMessage, so the copy below picks up the
                                            ' adjusted value.
                                            validateFields(Row, Column.ColumnName)
                                        End If
                                        If Not String.IsNullOrWhiteSpace(Row(Column.ColumnName).Trim()) Then
                                            Dim NewValue As String = String.Empty
                                            ' Text columns are filtered through
                                            ' CLS_RegEx.CleanDiacritics with a pattern of allowed
                                            ' characters. Values for other column types are passed
                                            ' on unchanged.
                                            If GetType(String).Equals(NewRowDataSet.Table.Columns(Column.ColumnName).DataType) Then
                                                NewValue = CLS_RegEx.CleanDiacritics(Row(Column.ColumnName), "[&^_@|a-zA-Z0-9 ,./-]")
                                            Else
                                                NewValue = Row(Column.ColumnName)
                                            End If
                                            If GetType(Date).Equals(NewRowDataSet.Table.Columns(Column.ColumnName).DataType) Then
                                                NewRowDataSet(Column.ColumnName) = CLS_DateTime.ParseExact(NewValue)
                                            ElseIf Column.ColumnName = "ErrorMessage" AndAlso Not IsDBNull(NewRowDataSet(Column.ColumnName)) Then
                                                NewRowDataSet(Column.ColumnName) = String.Format("{0} {1}", NewRowDataSet(Column.ColumnName), NewValue.Trim())
                                            Else
                                                NewRowDataSet(Column.ColumnName) = NewValue.Trim()
                                            End If
                                        End If
                                    Else
                                        ' Spreadsheet columns with no header column of the same
                                        ' name are dropped, except these two, which are renamed.
                                        ' For example "Forma de Pago" becomes "FormadePago" and
                                        ' lands in FormaPago.
                                        If Not IsDBNull(Row(Column.ColumnName)) Then
                                            Select Case Column.ColumnName.ToUpper
                                                Case "FORMADEPAGO"
                                                    NewRowDataSet("FormaPago") = Row(Column.ColumnName)
                                                Case "METODODEPAGO"
                                                    NewRowDataSet("MetodoPago") = Row(Column.ColumnName)
                                            End Select
                                        End If
                                    End If
                                Next
                                NewRowDataSet("Version") = "2"
                                NewRowDataSet("IdBitacora") = IdBitacora
                                BookDataset.HeaderTable.Rows.Add(NewRowDataSet)
                            End If
                        Next
                        Return BookDataset
                    End If
                End If
                ' Reached for a null or empty table, or when the log save returns zero or less.
                Return Nothing
            Catch ex As Exception
                Dim messageBuilder As New StringBuilder
                ' CurrentColumnName still holds the last column of the previous row when a row
                ' fails in CreateClaveNomina, or is empty on the first row.
                messageBuilder.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", CurrentColumnName, CurrentIndex, vbCrLf))
                messageBuilder.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbCrLf & ex.StackTrace))
                Throw New Exception(messageBuilder.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Builds a key from RFC, NumEmpleado and the start and end dates as 8-digit yyyyMMdd, with
        ''' no separators. A 13-character RFC and employee "15" give 13 + 2 + 16 = 31 characters.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)
            Try
                ' Filled only when the cell is empty, so an existing ClaveNomina is never
                ' overwritten.
                If IsDBNull(Row("ClaveNomina")) Then
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    Dim ClaveNomina As String
                    Dim CurrentDateFormats As String


                    Try
                        ' Either date failing to parse is reported with the list of formats
                        ' accepted by CLS_DateTime, and the outer handler adds its own prefix.
                        FechaFinal = CLS_DateTime.ParseExact(Row("FechaFinalPago"))
                        FechaInicial = CLS_DateTime.ParseExact(Row("FechaInicialPago"))
                    Catch ex As Exception
                        CurrentDateFormats = CLS_DateTime.GetCurrentDateFormats()
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & CurrentDateFormats & " ")
                    End Try

                    ClaveNomina = Row("RFC") + Row("NumEmpleado") + FechaInicial.ToString("yyyyMMdd") + FechaFinal.ToString("yyyyMMdd")

                    Row("ClaveNomina") = ClaveNomina.Trim()
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Normalizes or checks one column of the source row. Each catalog message is appended only
        ''' when ErrorMessage does not already contain it, so repeated checks do not duplicate text.
        ''' </summary>
        Sub validateFields(ByRef Row As DataRow, ByVal ColumnName As String)
            Dim messageError As String
            Select Case ColumnName.Trim().ToUpper
                Case "TIPOHORASEXTRA"
                    Dim tipoHoraExtra = Row(ColumnName).toUpper.Trim()
                    ' Only these two values have their casing normalized, and any other value is
                    ' left as it is.
                    Select Case tipoHoraExtra
                        Case "DOBLES"
                            Row("TIPOHORASEXTRA") = "Dobles"
                        Case "TRIPLES"
                            Row("TIPOHORASEXTRA") = "Triples"
                    End Select
                Case "TIPOREGIMEN"
                    ' The catalog check runs on the raw value, and padding is applied only after
                    ' the code is accepted.
                    If CLS_Catalogos.CLS_TipoRegimen.VerifyCode(Row("TipoRegimen")) Then
                        Row("TipoRegimen") = validateFields(Row("TipoRegimen"))
                    Else
                        messageError = "Verificar el campo TipoRegimen del RFC " & Row("RFC") & " el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = messageError
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                            Row("ErrorMessage") += messageError
                        End If
                    End If
                Case "BANCO"
                    ' Bank codes are padded before the check, so "2" is checked as "002".
                    If Not String.IsNullOrWhiteSpace(Row("Banco")) Then
                        Row("Banco") = validateFields(Row("Banco"))


                        If Not CLS_Catalogos.CLS_Bancos.VerifyCode(Row("Banco")) Then
                            messageError = "Verificar el campo Banco del RFC " & Row("RFC") & " el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = messageError
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                                Row("ErrorMessage") += messageError
                            End If
                        End If
                    End If
                Case "RIESGOPUESTO"
                    If CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(Row("RiesgoPuesto")) Then
                        Row("RiesgoPuesto") = validateFields(Row("RiesgoPuesto"))
                    Else
                        messageError = "Verificar el campo RiesgoPuesto del RFC " & Row("RFC") & " el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = messageError
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                            Row("ErrorMessage") += messageError
                        End If
                    End If
                Case "TIPOPERCEPCION_DEDUCCION"
                    ' Rows whose TIPOMOVIMIENTO is "I" or "H" skip both the padding and the
                    ' catalog check for this column.
                    If Not Row("TIPOMOVIMIENTO") = "I" AndAlso Not Row("TIPOMOVIMIENTO") = "H" Then
                        Row("TipoPercepcion_Deduccion") = validateFields(Row("TipoPercepcion_Deduccion"))
                        If Not CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Row("TipoPercepcion_Deduccion")) Then
                            messageError = "Verificar el campo TipoPercepcion_Deduccion del RFC " & Row("RFC") & " el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion_Deduccion. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = messageError
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                                Row("ErrorMessage") += messageError
                            End If
                        End If
                    End If
                Case "CLABE"
                    ' CLABE must be 18 characters after trimming and removing carriage returns.
                    ' Empty values are not flagged here.
                    If Not IsDBNull(Row("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(Row("CLABE")) AndAlso Not CType(Row("CLABE"), String).Trim.Replace(vbCr, "").Length = 18 Then
                        messageError = "Verificar el campo CLABE del RFC " & Row("RFC") & " el valor " & Row("CLABE") & " no es valido. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = messageError
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                            Row("ErrorMessage") += messageError
                        End If
                    End If
                Case "CLAVE"
                    ' Padded with no check first, so a whitespace-only Clave becomes "000" and is
                    ' then copied as a non-empty value.
                    Row("Clave") = validateFields(Row("Clave"))
                Case "CURP"
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) AndAlso Not CType(Row("CURP"), String).Trim.Length = 18 Then
                        messageError = "Verificar el campo CURP del RFC " & Row("RFC") & " el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = messageError
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                            Row("ErrorMessage") += messageError
                        End If
                    End If
                Case "RFC"
                    ' The length is measured without trimming, so surrounding spaces make an
                    ' otherwise valid 13-character RFC fail.
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) AndAlso Not CType(Row("RFC"), String).Length = 13 Then
                        messageError = "Verificar el campo RFC del RFC " & Row("RFC") & " el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = messageError
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(messageError) Then
                            Row("ErrorMessage") += messageError
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Left-pads the trimmed text with zeros to three characters: "7" becomes "007" and "12"
        ''' becomes "012". Longer values are returned unchanged, and DBNull or blank text becomes
        ''' "000".
        ''' </summary>
        Private Function validateFields(ByVal RowValue As Object) As String
            Dim ValueTmp = String.Empty
            ValueTmp = RowValue.ToString.Trim
            If ValueTmp.Length < 3 Then
                Do Until ValueTmp.Length = 3
                    ValueTmp = String.Format("0{0}", ValueTmp)
                Loop

            End If
            Return ValueTmp
        End Function

        ''' <summary>
        ''' A row counts as data when any column holds non-whitespace text. The added working
        ''' columns are still empty at this point, so they never make a blank row count.
        ''' </summary>
        Private Function ValidateRow(ByVal row As DataRow) As Boolean
            For Each Column As DataColumn In row.Table.Columns
                If Not IsDBNull(row(Column)) AndAlso Not String.IsNullOrWhiteSpace(row(Column)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Replaces the umlauted U with a plain U and removes spaces from each header, so headers
        ''' written with spaces or accents match the names used in the rest of the class.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            For Each Column As DataColumn In dt.Columns
                Column.ColumnName = Column.ColumnName.Replace("Ü", "U")
                Column.ColumnName = Column.ColumnName.Replace("ü", "u")
                Column.ColumnName = Column.ColumnName.Replace(" ", "")
            Next
        End Sub
    End Class
End Namespace
