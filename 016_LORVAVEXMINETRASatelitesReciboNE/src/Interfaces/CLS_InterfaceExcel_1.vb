' Turns the first sheet of an Excel payroll file into a book dataset of header rows, one per
' non-blank sheet row. ImportDocument adds four working columns to the sheet table and passes it
' to LoadExcelFile. LoadExcelFile normalizes column names, records the file through
' CLS_BitacoraBAL.Save, builds a ClaveNomina key per row and runs the public validateFields
' checks, which write messages into the row's ErrorMessage column. It then copies matching columns
' into a new header row. SaveDocument persists that dataset, so it is meant to run after
' ImportDocument. Every failure is rethrown as a plain Exception carrying only message text, so
' callers cannot catch specific exception types.
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer


Namespace Interfaces

    Public Class CLS_InterfaceExcel_1

        Public Sub New()

        End Sub

        Public Sub ImportDocument(ExcelPath As String, ByRef BookDataSet As CLS_BookDataset)
            Try
                ' Only the first table returned by the reader is used; any further sheets are
                ' ignored.
                Dim Dt As DataTable = CLS_Excel.GetExcelData(ExcelPath).Tables(0) '*** Here, we obtain the data importing from the file xls
                ' The four columns added here are empty for every row, so later code can read and
                ' write them without checking they exist; if the sheet already has a column with
                ' one of these names, Add throws and the catch rewraps it.
                Dim DC As New DataColumn("ClaveNomina")
                '*** Vamos a agregar la columna que estamos sugiriendo que generen quellos que nos mandan la informacion
                Dt.Columns.Add(DC)
                DC = New DataColumn("ErrorMessage")
                Dt.Columns.Add(DC)
                DC = New DataColumn("ComprobanteId")
                Dt.Columns.Add(DC)
                DC = New DataColumn("ComprobanteBookId")
                Dt.Columns.Add(DC)
                ' Because BookDataSet is ByRef, the caller's variable is replaced, and it becomes
                ' Nothing when the table is empty or the log record is not saved.
                BookDataSet = LoadExcelFile(Dt, ExcelPath)                  '*** We need to create a book dataset with the data imported from the Excel file. This dataset will be returned to the invoking method.
            Catch ex As Exception
                ' Only the message is kept; the inner exception and its stack trace are dropped.
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Public Sub SaveDocument(ByRef BookDataSet As CLS_BookDataset)
            Try
                ' The stack trace is folded into the new message text, unlike ImportDocument,
                ' which keeps only the message.
                BookDataSet.Update()
            Catch ex As Exception
                Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End Sub

        Private Function LoadExcelFile(ByRef dt As DataTable, FileName As String) As CLS_BookDataset
            ' Holds the column being copied, for the error text in the catch; it keeps its last
            ' value between rows, so a failure in CreateClaveNomina reports the previous row's
            ' last column, or an empty name on the first row.
            Dim columnName As String = String.Empty
            ' Incremented for every row, blank ones included, so the first data row is
            ' reported as 2.
            Dim rowNumber As Integer = 1
            Try
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        '*** We need to check the columns name from the file
                        SetAndVerifyColumnNameAtFileInput(dt)
                        ' Column names are normalized before the log record is saved, so Save and
                        ' every later lookup such as "RFC" see names without spaces or diaeresis.
                        Dim objBitacoraBal As New CLS_BitacoraBAL
                        Dim objRecibo As New CLS_ReciboBAL
                        ' Only a positive id continues; otherwise the function falls through and
                        ' returns Nothing without building any rows.
                        Dim IdBitacora = objBitacoraBal.Save(dt, FileName)
                        If IdBitacora > 0 Then
                            Dim HeaderDS = New CLS_BookDataset("eRecibos", "1>2")
                            For Each row As DataRow In dt.Rows
                                rowNumber = rowNumber + 1
                                '*** We need to verify the valid rows from row file
                                If ValidateRow(row) Then
                                    ' Rows that ValidateRow rejects still advance rowNumber, so
                                    ' reported numbers keep matching the sheet.
                                    Dim NewRow As DataRow = HeaderDS.HeaderTable.NewRow
                                    ' The key is written into the source row before the column
                                    ' loop, so it is copied to NewRow like any other sheet column.
                                    CreateClaveNomina(row)
                                    For Each column As DataColumn In dt.Columns
                                        columnName = column.ColumnName
                                        ' Names in this list, plus any name containing
                                        ' "Observaciones" (case-sensitive), may be blank; every
                                        ' other column must hold a value or a message is added and
                                        ' its field checks are skipped.
                                        Dim temp As String() = {"PUESTO", "MUNICIPIO", "NOEXTERIOR", "CONDICIONESDEPAGO", "SERIE", "SUCURSAL", "TIPODECAMBIO", "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL", "DEPARTAMENTO", "CLABE", "BANCO", "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO", "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", "DESCUENTOINCAPACIDAD", "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", "IMPORTEPAGADOHORASEXTRA", "ERRORMESSAGE", "CLAVENOMINA", "COMPROBANTEID", "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL"}
                                        Dim validated As Boolean = True
                                        If Not temp.Contains(column.ColumnName.ToUpper) AndAlso Not column.ColumnName.Contains("Observaciones") Then
                                            If (IsDBNull(row(column))) OrElse (String.IsNullOrWhiteSpace(CType(row(column), String).ToString)) Then
                                                ' NewRow's ErrorMessage starts as DBNull, which
                                                ' formats as an empty string, so the first message
                                                ' begins with a space and later ones are appended in
                                                ' order.
                                                NewRow("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del RFC " & row("RFC") & " esta vacio , verificar informacion.)", NewRow("ErrorMessage"), column)
                                                validated = False
                                            End If
                                        End If
                                        ' Only sheet columns that also exist in HeaderTable are
                                        ' copied; validateFields edits the source row, so the
                                        ' value read below is already padded or normalized, e.g.
                                        ' Banco "2" is copied as "002".
                                        If NewRow.Table.Columns.Contains(column.ColumnName) AndAlso Not IsDBNull(row(column.ColumnName)) Then
                                            If validated Then
                                                validateFields(row, column.ColumnName)
                                            End If
                                            If Not String.IsNullOrWhiteSpace(row(column.ColumnName).Trim) Then
                                                Dim str_value As String = String.Empty
                                                ' String targets have diacritics cleaned against the
                                                ' allowed-character pattern; other types are passed
                                                ' as text and converted when assigned, except
                                                ' DateTime, which is parsed explicitly.
                                                If GetType(String).Equals(NewRow.Table.Columns(column.ColumnName).DataType) Then
                                                    str_value = CLS_RegEx.CleanDiacritics(CType(row(column.ColumnName), String), "[&^_@|a-zA-Z0-9 ,./-]")
                                                Else
                                                    str_value = CType(row(column.ColumnName), String)
                                                End If
                                                If GetType(DateTime).Equals(NewRow.Table.Columns(column.ColumnName).DataType) Then
                                                    NewRow(column.ColumnName) = CLS_DateTime.ParseExact(str_value)
                                                Else
                                                    ' The sheet's own ErrorMessage, which holds the
                                                    ' validateFields messages, is appended after the
                                                    ' blank-column messages already on NewRow, separated
                                                    ' by a space.
                                                    If column.ColumnName = "ErrorMessage" AndAlso Not IsDBNull(NewRow("ErrorMessage")) Then
                                                        NewRow(column.ColumnName) = CType(NewRow("ErrorMessage"), String) & " " & str_value.Trim
                                                    Else
                                                        NewRow(column.ColumnName) = str_value.Trim
                                                    End If
                                                End If
                                            End If
                                        ElseIf Not IsDBNull(row(column.ColumnName)) Then
                                            ' Columns absent from HeaderTable are dropped, except
                                            ' these two, which are mapped to differently named
                                            ' header columns without cleaning or trimming.
                                            Select Case column.ColumnName.ToUpper
                                                Case "FORMADEPAGO"
                                                    NewRow("FormaPago") = row(column.ColumnName)
                                                Case "METODODEPAGO"
                                                    NewRow("MetodoPago") = row(column.ColumnName)
                                            End Select
                                        End If
                                    Next
                                    NewRow("Version") = "2"
                                    ' Every header row carries the log id, linking it to the
                                    ' record saved for this file.
                                    NewRow("IdBitacora") = IdBitacora

                                    HeaderDS.HeaderTable.Rows.Add(NewRow)
                                End If '*** Fin de Validate Row
                            Next
                            ' The dataset is returned even if every row was skipped, leaving
                            ' HeaderTable empty.
                            Return HeaderDS
                        End If
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Dim strBuilder As New StringBuilder
                ' Wraps any failure with the column and sheet row being processed, so the user can
                ' find the offending cell.
                strBuilder.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", columnName, rowNumber, vbCrLf))
                strBuilder.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbCrLf & ex.StackTrace))
                Throw New Exception(strBuilder.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Builds the key as RFC, NumEmpleado, start date and end date, both formatted yyyyMMdd,
        ''' concatenated with no separator; a 13-character RFC with employee "15" gives a key of 13
        ''' + 2 + 8 + 8 = 31 characters.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)
            Try

                '*** Vamos a verificar que la clavenomina sea nula
                If IsDBNull(Row("ClaveNomina")) Then
                    Dim DatePeriodFinal As DateTime
                    Dim DatePeriodInicial As DateTime
                    Dim StrClave As String
                    Try
                        DatePeriodFinal = CLS_DateTime.ParseExact(Row("FechaFinalPago"))
                        DatePeriodInicial = CLS_DateTime.ParseExact(Row("FechaInicialPago"))
                    Catch ex As Exception

                        ' The parse error is replaced by one listing the accepted formats; the
                        ' outer catch and LoadExcelFile then each add their own prefix around it.
                        Dim strFormatos As String = CLS_DateTime.GetCurrentDateFormats
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & strFormatos & " ")
                    End Try
                    ' Both dates must parse before the key is built, so a row with either date
                    ' missing or malformed never gets a partial key.
                    StrClave = Row("RFC") + Row("NumEmpleado") + DatePeriodInicial.ToString("yyyyMMdd") + DatePeriodFinal.ToString("yyyyMMdd")
                    Row("ClaveNomina") = StrClave.Trim
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Checks one column of the source row by its trimmed, upper-cased name; a message is added
        ''' to ErrorMessage only if that exact text is not already there, so repeated calls on a row
        ''' add nothing twice, and unlisted columns pass untouched.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ByVal ColumnName As String)
            Dim ErrorMessage As String
            Select Case ColumnName.Trim().ToUpper()
                Case "TIPOHORASEXTRA"
                    ' Only DOBLES and TRIPLES in any case are rewritten to a fixed spelling; any
                    ' other value is left as it was.
                    Select Case Row(ColumnName).toUpper.Trim
                        Case "DOBLES"
                            Row("TIPOHORASEXTRA") = "Dobles"
                        Case "TRIPLES"
                            Row("TIPOHORASEXTRA") = "Triples"
                    End Select
                Case "TIPOREGIMEN"
                    ' The code is checked as given and padded only if accepted, so "2" is looked
                    ' up as "2" and stored as "002"; Banco below pads first and then looks up
                    ' "002".
                    If CLS_Catalogos.CLS_TipoRegimen.VerifyCode(Row("TipoRegimen")) Then
                        Row("TipoRegimen") = validateFields(Row("TipoRegimen"))
                    Else
                        ErrorMessage = "Verificar el campo TipoRegimen del RFC " & Row("RFC") & " el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = ErrorMessage
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                            Row("ErrorMessage") += ErrorMessage
                        End If
                    End If
                Case "BANCO"
                    If Not String.IsNullOrWhiteSpace(Row("Banco")) Then
                        Row("Banco") = validateFields(Row("Banco"))
                        If Not CLS_Catalogos.CLS_Bancos.VerifyCode(Row("Banco")) Then
                            ErrorMessage = "Verificar el campo Banco del RFC " & Row("RFC") & " el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If
                Case "RIESGOPUESTO"
                    If CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(Row("RiesgoPuesto")) Then
                        Row("RiesgoPuesto") = validateFields(Row("RiesgoPuesto"))
                    Else
                        ErrorMessage = "Verificar el campo RiesgoPuesto del RFC " & Row("RFC") & " el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = ErrorMessage
                        ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                            Row("ErrorMessage") += ErrorMessage
                        End If
                    End If
                Case "TIPOPERCEPCION_DEDUCCION" 'Aqui verificamos si es percepcion el sat pide una verificacion adicional
                    If Not Row("TIPOMOVIMIENTO") = "I" AndAlso Not Row("TIPOMOVIMIENTO") = "H" Then
                        Row("TipoPercepcion_Deduccion") = validateFields(Row("TipoPercepcion_Deduccion"))
                        If Not CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Row("TipoPercepcion_Deduccion")) Then
                            ErrorMessage = "Verificar el campo TipoPercepcion_Deduccion del RFC " & Row("RFC") & " el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion_Deduccion. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If
                Case "CLABE"
                    If Not IsDBNull(Row("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(Row("CLABE")) Then
                        ' Only length is checked, after trimming and removing carriage returns;
                        ' the characters themselves are not.
                        If Not (CStr(Row("CLABE")).Trim.Replace(vbCr, "")).Length = 18 Then
                            ErrorMessage = "Verificar el campo CLABE del RFC " & Row("RFC") & " el valor " & Row("CLABE") & " no es valido. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If
                Case "CLAVE"
                    ' Clave is only padded to three characters; it is not checked against any
                    ' catalog.
                    Row("Clave") = validateFields(Row("Clave"))
                Case "CURP"
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) Then
                        If Not (CStr(Row("CURP")).Trim.Length = 18) Then
                            ErrorMessage = "Verificar el campo CURP del RFC " & Row("RFC") & " el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If
                Case "RFC"
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) Then
                        ' Unlike CURP and CLABE, the RFC is not trimmed first, so a trailing space
                        ' makes a 13-character value fail.
                        If Not CType(Row("RFC"), String).Length = 13 Then
                            ErrorMessage = "Verificar el campo RFC del RFC " & Row("RFC") & " el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            ElseIf Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Left-pads the trimmed text with zeros to at least three characters: "7" becomes "007",
        ''' "12" becomes "012", "1234" is unchanged, and DBNull, whose text is empty, becomes "000".
        ''' </summary>
        Private Function validateFields(ByVal RowValue As Object) As String
            Dim str_value As String = String.Empty
            str_value = RowValue.ToString().Trim
            '*** Primero verificamos el que valor que nos mandan sea el evidente, sino lo volvemos a la consistencia
            If str_value.Length < 3 Then
                While str_value.Length < 3
                    str_value = String.Format("0{0}", str_value)
                End While
            End If
            Return str_value
        End Function

        ''' <summary>
        ''' Returns True at the first non-blank cell; the four added columns are still empty when
        ''' this runs, so only sheet cells decide, and an all-blank row is skipped.
        ''' </summary>
        Private Function ValidateRow(ByVal row As DataRow) As Boolean
            For Each column As DataColumn In row.Table.Columns
                '*** Se valida que por lo menos existe un campo con valor en el row
                If Not IsDBNull(row(column)) AndAlso Not String.IsNullOrWhiteSpace(CType(row(column), String)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Makes sheet headings match the column names used in code, e.g. "Num Empleado" becomes
        ''' "NumEmpleado"; if two headings normalize to the same name, the rename throws.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            '*** Starting processing the columns from the file
            For Each column As DataColumn In dt.Columns
                column.ColumnName = column.ColumnName.Replace("Ü", "U")
                column.ColumnName = column.ColumnName.Replace("ü", "u")
                column.ColumnName = column.ColumnName.Replace(" ", "")
            Next
        End Sub

    End Class

End Namespace
