' Reads a payroll spreadsheet, checks and normalizes each row, and copies the rows into the header
' table of a CLS_BookDataset, which SaveDocument later persists. ImportDocument takes the first
' sheet, adds four working columns and passes the table to LoadExcelFile. That function cleans the
' column names, registers the file through CLS_BitacoraBAL to get a log id, then walks the
' non-blank rows. For each row it builds ClaveNomina, records empty required cells and catalog or
' length failures in ErrorMessage, zero-pads codes, and maps columns the target table lacks. Every
' failure is rethrown as a new Exception that carries only message text.
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Text



Namespace Interfaces
    Public Class CLS_InterfaceExcel_1

        Public Sub New()

        End Sub


        ''' <summary>
        ''' BookDataSet is replaced through ByRef. It comes back as Nothing when the sheet has no
        ''' rows or when logging returns no positive id, so callers must check it before calling
        ''' SaveDocument.
        ''' </summary>
        Public Sub ImportDocument(ByVal ExcelPath As String,
                                  ByRef BookDataSet As CLS_BookDataset)
            Try

                ' Only the first table of the returned DataSet is read, and any other sheets are
                ' ignored.
                Dim DS As DataSet = CLS_Excel.GetExcelData(ExcelPath)
                Dim dt As DataTable = DS.Tables(0)

                Dim DC As DataColumn

                ' The added columns start as DBNull in every existing row, which is the state
                ' CreateClaveNomina tests for. If the sheet already has a column with one of these
                ' names, DataColumnCollection.Add throws DuplicateNameException, which the catch
                ' below rewraps.
                DC = New DataColumn("ClaveNomina")
                dt.Columns.Add(DC)

                DC = New DataColumn("ErrorMessage")
                dt.Columns.Add(DC)


                DC = New DataColumn("ComprobanteId")
                dt.Columns.Add(DC)

                DC = New DataColumn("ComprobanteBookId")
                dt.Columns.Add(DC)

                BookDataSet = LoadExcelFile(dt, ExcelPath)


            Catch ex As Exception
                ' Only ex.Message is kept, so the inner exception's type and stack trace do not
                ' reach the caller.
                Throw New Exception(ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Persistence is left entirely to CLS_BookDataset.Update. Passing the Nothing that
        ''' ImportDocument can return raises a NullReferenceException here, which is rewrapped with
        ''' its stack trace.
        ''' </summary>
        Public Sub SaveDocument(ByRef BookDataSet As CLS_BookDataset)
            Try

                BookDataSet.Update()

            Catch ex As Exception
                Throw New Exception(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        End Sub


        Private Function LoadExcelFile(ByRef dt As DataTable, ByVal FileName As String) As CLS_BookDataset

            ' ColumnName and iRow live outside the Try so the catch can report the column and row
            ' that were being processed when an exception occurred.
            Dim ColumnName As String = String.Empty
            Dim iRow As Integer = 1
            Try


                ' An empty sheet returns before anything is logged through CLS_BitacoraBAL.
                If dt Is Nothing Then Return Nothing
                If dt.Rows.Count <= 0 Then Return Nothing

                Dim row As DataRow = Nothing

                ' Column names must be cleaned before any lookup by name, such as "RFC" or the
                ' FORMADEPAGO match further down.
                SetAndVerifyColumnNameAtFileInput(dt)

                Dim BitacoraBAL As New CLS_BitacoraBAL()
                Dim ReciboBAL As New CLS_ReciboBAL()

                Dim IDBitacora As Integer = BitacoraBAL.Save(dt, FileName)
                ' Exit Function leaves the implicit return value unset, so the caller receives
                ' Nothing.
                If IDBitacora <= 0 Then Exit Function


                Dim BookDataset As New CLS_BookDataset("eRecibos", "1>2")

                For Each row In dt.Rows
                    ' iRow starts at 1 and is raised for every row, blank or not, so the first
                    ' row is reported as number 2.
                    iRow = iRow + 1
                    '---- Acción que verifica si existe algún valor a validar en el registro
                    If ValidateRow(row) Then
                        Dim nRow As DataRow = BookDataset.HeaderTable.NewRow
                        ' ClaveNomina is written into the source row before the column loop, so
                        ' the loop copies it into nRow along with the other columns.
                        CreateClaveNomina(row)

                        '---- Acción que recorre las columnas del archivo origen de datos para normalizar los datos
                        For Each col As DataColumn In dt.Columns
                            ColumnName = col.ColumnName

                            ' Columns in this list are optional and are matched in upper case.
                            ' Every other column whose name does not contain "Observaciones" (a
                            ' case-sensitive test) is required. An empty required cell adds a
                            ' message to nRow, for example " (El valor de la columna NumEmpleado
                            ' del RFC … esta vacio …)"; the text starts with a space because a
                            ' DBNull {0} formats as an empty string.
                            Dim CamposEnumerados As String() = {"PUESTO", "MUNICIPIO", "NOEXTERIOR", "CONDICIONESDEPAGO", "SERIE", "SUCURSAL", "TIPODECAMBIO", "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL", "DEPARTAMENTO", "CLABE", "BANCO", "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO", "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", "DESCUENTOINCAPACIDAD", "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", "IMPORTEPAGADOHORASEXTRA", "ERRORMESSAGE", "CLAVENOMINA", "COMPROBANTEID", "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL"}
                            ' When a required cell is empty, the flag is cleared so that
                            ' validateFields is not run for that column.
                            Dim HeredarValoresAlSiguienteRegistro As Boolean = True
                            If Not CamposEnumerados.Contains(col.ColumnName.ToUpper()) Then
                                If Not col.ColumnName.Contains("Observaciones") Then
                                    If IsDBNull(row(col)) OrElse String.IsNullOrWhiteSpace(CStr(row(col)).ToString()) Then
                                        nRow("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del RFC " & row("RFC") & " esta vacio , verificar informacion.)", nRow("ErrorMessage"), col)
                                        HeredarValoresAlSiguienteRegistro = False
                                    End If
                                End If
                            End If
                            'Solo se valida los campos que pertenecen a la tabla
                            If nRow.Table.Columns.Contains(col.ColumnName) AndAlso Not IsDBNull(row(col.ColumnName)) Then
                                If HeredarValoresAlSiguienteRegistro Then
                                    ' This call can rewrite the source cell (for example "7" to
                                    ' "007", or "dobles" to "Dobles") before it is read on the
                                    ' next lines, and it appends catalog or length errors to the
                                    ' source row's ErrorMessage.
                                    validateFields(row, col.ColumnName)
                                End If

                                If Not String.IsNullOrWhiteSpace(row(col.ColumnName).Trim()) Then
                                    Dim strValue As String = String.Empty
                                    ' Text columns are passed through CLS_RegEx.CleanDiacritics
                                    ' with a permitted-character pattern, while columns of other
                                    ' types keep the raw cell value.
                                    If GetType(String).Equals(nRow.Table.Columns(col.ColumnName).DataType) Then
                                        strValue = CLS_RegEx.CleanDiacritics(row(col.ColumnName), "[&^_@|a-zA-Z0-9 ,./-]")
                                    Else
                                        strValue = row(col.ColumnName)
                                    End If
                                    If GetType(DateTime).Equals(nRow.Table.Columns(col.ColumnName).DataType) Then
                                        nRow(col.ColumnName) = CLS_DateTime.ParseExact(strValue)
                                    Else
                                        ' nRow may already hold empty-field messages from the
                                        ' required-column check, so the source row's messages are
                                        ' appended after a space rather than replacing them.
                                        If col.ColumnName.ToUpper() = "ERRORMESSAGE" AndAlso Not IsDBNull(nRow(col.ColumnName)) Then
                                            nRow(col.ColumnName) = String.Format("{0} {1}", nRow(col.ColumnName), strValue.Trim())
                                        Else
                                            nRow(col.ColumnName) = strValue.Trim()
                                        End If
                                    End If

                                End If

                            Else
                                'Añadiendo campos que no pertenecen a Multipagos_t
                                If Not IsDBNull(row(col.ColumnName)) Then
                                    ' Columns that the header table lacks are dropped, except
                                    ' FormaDePago and MetodoDePago, which are stored under the
                                    ' differently named FormaPago and MetodoPago.
                                    Select Case col.ColumnName.ToUpper()
                                        Case "FORMADEPAGO"
                                            nRow("FormaPago") = row(col.ColumnName)
                                        Case "METODODEPAGO"
                                            nRow("MetodoPago") = row(col.ColumnName)
                                    End Select
                                End If
                            End If
                        Next

                        ' Each accepted row is stamped with Version "2" and with the log id
                        ' returned for this file.
                        nRow("Version") = "2"
                        nRow("IdBitacora") = IDBitacora

                        BookDataset.HeaderTable.Rows.Add(nRow)
                    End If
                Next

                Return BookDataset

            Catch ex As Exception

                Dim msgError As StringBuilder = New StringBuilder()
                ' For example, a failure while reading column RFC of the third sheet row is
                ' reported as "registro numero 4", following the row counting explained above.
                msgError.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", ColumnName, iRow, vbNewLine))
                msgError.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbNewLine & ex.StackTrace))
                Throw New Exception(msgError.ToString())

            End Try

        End Function

        ''' <summary>
        ''' The key is RFC, then NumEmpleado, then the start date as yyyyMMdd, then the end date as
        ''' yyyyMMdd, with no separators. For employee "15", the key is the RFC followed by "15" and
        ''' then sixteen date digits. It is built only when the cell is DBNull, which is the case
        ''' for every row coming from ImportDocument.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)
            Try

                If IsDBNull(Row("ClaveNomina")) Then
                    ''Verificando Fechas
                    Dim currentDateFormats As String
                    Dim FechaFinalPago As DateTime
                    Dim FechaInicialPago As DateTime
                    Try
                        FechaFinalPago = CLS_DateTime.ParseExact(CType(Row("FechaFinalPago"), String))
                        FechaInicialPago = CLS_DateTime.ParseExact(CType(Row("FechaInicialPago"), String))
                    Catch ex As Exception
                        currentDateFormats = CLS_DateTime.GetCurrentDateFormats()
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & currentDateFormats & " ")
                    End Try

                    Dim ClaveNomina As String

                    ClaveNomina = Row("RFC") + Row("NumEmpleado") + FechaInicialPago.ToString("yyyyMMdd") + FechaFinalPago.ToString("yyyyMMdd")

                    Row("ClaveNomina") = ClaveNomina.Trim
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try

        End Sub

        ''' <summary>
        ''' Each check appends its message to the row's ErrorMessage only when exactly the same text
        ''' is not already there, so repeated calls do not duplicate it. Validation problems are
        ''' recorded in that column and are not thrown. Column names are matched after Trim and
        ''' upper-casing.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ColumnName As String)
            Dim ErrorMessage As String
            Select Case ColumnName.Trim().ToUpper()
                ' Only values that read "dobles" or "triples" in any case are normalized; other
                ' values are left unchanged and are not reported.
                Case "TIPOHORASEXTRA"
                    Select Case Row(ColumnName).toUpper().Trim()
                        Case "DOBLES"
                            Row("TIPOHORASEXTRA") = "Dobles"
                        Case "TRIPLES"
                            Row("TIPOHORASEXTRA") = "Triples"
                    End Select
                Case "TIPOREGIMEN"
                    ' TipoRegimen and RiesgoPuesto are checked against their catalogs before
                    ' padding, so a value of "2" is verified as "2" and only then stored as "002".
                    If CLS_Catalogos.CLS_TipoRegimen.VerifyCode(Row("TipoRegimen")) Then
                        Row("TipoRegimen") = validateFields(Row("TipoRegimen"))
                    Else
                        ErrorMessage = "Verificar el campo TipoRegimen del RFC " & Row("RFC") & " el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = ErrorMessage
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If

                Case "BANCO"
                    ' Banco is padded before the catalog check, so a value of "2" is verified as
                    ' "002". This is the reverse of the order used for TipoRegimen.
                    If Not String.IsNullOrWhiteSpace(Row("Banco")) Then
                        Row("Banco") = validateFields(Row("Banco"))

                        If Not CLS_Catalogos.CLS_Bancos.VerifyCode(Row("Banco")) Then
                            ErrorMessage = "Verificar el campo Banco del RFC " & Row("RFC") & " el valor " & Row("Banco") & " no existe en el catalogo de bancos. "

                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                    Row("ErrorMessage") += ErrorMessage
                                End If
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
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If
                Case "TIPOPERCEPCION_DEDUCCION"
                    ' Rows with TipoMovimiento "I" or "H" skip padding and the catalog check for
                    ' TipoPercepcion_Deduccion.
                    If Not Row("TIPOMOVIMIENTO") = "I" Then
                        If Not Row("TIPOMOVIMIENTO") = "H" Then
                            Row("TipoPercepcion_Deduccion") = validateFields(Row("TipoPercepcion_Deduccion"))
                            If Not CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Row("TipoPercepcion_Deduccion")) Then
                                ErrorMessage = "Verificar el campo TipoPercepcion_Deduccion del RFC " & Row("RFC") & " el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion_Deduccion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = ErrorMessage
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                        Row("ErrorMessage") += ErrorMessage
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "CLABE"
                    If Not IsDBNull(Row("CLABE")) Then
                        If Not String.IsNullOrWhiteSpace(Row("CLABE")) Then
                            ' A CLABE must be exactly 18 characters after trimming and removing
                            ' carriage returns. A 17- or 19-character value is recorded as
                            ' invalid.
                            If Not (CType(Row("CLABE"), String).Trim.Replace(vbCr, "").Length = 18) Then
                                ErrorMessage = "Verificar el campo CLABE del RFC " & Row("RFC") & " el valor " & Row("CLABE") & " no es valido. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = ErrorMessage
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                        Row("ErrorMessage") += ErrorMessage
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' Clave is only zero-padded to three characters; it is never checked against a
                ' catalog.
                Case "CLAVE"
                    Row("Clave") = validateFields(Row("Clave"))
                    Return
                Case "CURP"
                    If Not IsDBNull(Row("CURP")) Then
                        If Not String.IsNullOrWhiteSpace(Row("CURP")) Then
                            Dim CURP As String = Row("CURP")
                            ' A CURP must be exactly 18 characters after trimming.
                            If Not (CURP.Trim.Length = 18) Then
                                ErrorMessage = "Verificar el campo CURP del RFC " & Row("RFC") & " el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = ErrorMessage
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                        Row("ErrorMessage") += ErrorMessage
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "RFC"
                    If Not IsDBNull(Row("RFC")) Then
                        If Not String.IsNullOrWhiteSpace(Row("RFC")) Then
                            Dim RFC As String = Row("RFC")
                            ' The RFC is measured without trimming, so a 13-character RFC with a
                            ' trailing space fails with length 14.
                            If Not (RFC.Length = 13) Then
                                ErrorMessage = "Verificar el campo RFC del RFC " & Row("RFC") & " el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = ErrorMessage
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                        Row("ErrorMessage") += ErrorMessage
                                    End If
                                End If
                            End If
                        End If
                    End If
            End Select

        End Sub

#Region "Normalize Function"

        ''' <summary>
        ''' Trims the value, then left-pads it with zeros to at least three characters. For example,
        ''' " 5 " becomes "005", "12" becomes "012" and "1234" stays unchanged. A DBNull value
        ''' converts to "" and so becomes "000".
        ''' </summary>
        Private Function validateFields(ByVal RowValue As Object) As String

            Dim result = String.Empty
            result = RowValue.ToString().Trim()

            If Not result.Length >= 3 Then
                While result.Length < 3
                    result = String.Format("0{0}", result)
                End While
            End If

            Return result

        End Function

#End Region

        ''' <summary>
        ''' Returns True as soon as any cell, including the added working columns, holds a non-blank
        ''' value.
        ''' </summary>
        Private Function ValidateRow(row As DataRow) As Boolean
            For Each col As DataColumn In row.Table.Columns
                If Not IsDBNull(row(col)) Then
                    If Not String.IsNullOrWhiteSpace(row(col)) Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes spaces and replaces Ü and ü in the headers. For example, "Forma de Pago" becomes
        ''' "FormadePago", which then matches "FORMADEPAGO" once upper-cased.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            For Each cl As DataColumn In dt.Columns
                cl.ColumnName = cl.ColumnName.Replace("Ü", "U")
                cl.ColumnName = cl.ColumnName.Replace("ü", "u")
                cl.ColumnName = cl.ColumnName.Replace(" ", "")
            Next
        End Sub

    End Class


End Namespace
