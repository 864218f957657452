' Looks up one company's monthly accumulated amounts in a schema chosen through configuration,
' stages them in a temporary book in batches, then reads them back in the Espirit shape. GetAcum
' runs this lookup for a background task and reports progress, the result table or an error
' message through the callback, so it does not throw. GetAcumuladosEmpresa resolves the schema and
' company key, then passes the rows to ACUM_M_TMP, which empties the temporary book before filling
' it. MigrateData separately renames three coded columns to readable names.
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
    Public Class MigrateEspirit_BAL

        Public Sub GetAcum(ByVal CallBack As CLS_BackgroundCallBack, RFC As String, Periodo As Integer, NumTraba As String, Mes As String)

            Try

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "INIT", .MssgGral = "Consultado Acumulados", .MssgDet = "Este proceso puede demorar varios minutos."})

                ' TDACUM is Nothing when the company has no rows, so LOADDATA can carry a Nothing
                ' table.
                Dim TDACUM As DataTable = GetAcumuladosEmpresa(RFC, Periodo, NumTraba, Mes)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADDATA", .TableValue = TDACUM})


            Catch ex As Exception

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgDet = ex.Message})

            End Try

        End Sub

        Public Function GetAcumuladosEmpresa(RFC As String, Periodo As Integer, NumTrab As String, Mes As String) As DataTable
            Try

                Dim BAL As New CLS_NorberiaConfig_BAL()
                Dim Cfg = BAL.GetConfig()

                Dim BalEnterpriseInfo As New CLS_gMaestra_BAL
                ' The schema name comes from the configured project id, and every data access
                ' below uses it.
                Dim Rut_Appliaction_Schema As String = BalEnterpriseInfo.VerifySelectProject(CInt(Cfg.IdProyectoEspirit))
                Dim DatosEmpresasBAL As New CLS_DatosEmpresasBAL(Rut_Appliaction_Schema)
                Dim Empresa As New CLS_DatosEmpresasInfo
                Empresa.RFC = RFC
                ' The found record replaces the search object, and its Clave is the company key
                ' used from here on.
                Empresa = DatosEmpresasBAL.FindBy(Empresa)

                Dim DALAcumuasladosXMensual As New CLS_AcumuladosMensualDAL(Rut_Appliaction_Schema)
                Dim TDACUM As DataTable
                TDACUM = DALAcumuasladosXMensual.GetAcum(Empresa.Clave, Periodo, NumTrab)

                If TDACUM.Rows.Count > 0 Then

                    ' Empresa.Clave goes into the parameter named RFC, so GetAcumEspirit is
                    ' filtered by the company key, not an RFC.
                    Return ACUM_M_TMP(TDACUM, Empresa.Clave, Periodo, Mes, Cfg.TypeImport)

                Else
                    ' An empty result returns Nothing rather than an empty table, so callers must
                    ' check for it.
                    Return Nothing
                End If

            Catch ex As Exception
                ' Only the inner message is kept, prefixed with the method name.
                Throw New Exception(String.Format("GetAcumuladosEmpresa:{0}", ex.Message))
            End Try
        End Function

        Public Function ACUM_M_TMP(AcumsTD As DataTable, RFC As String, Periodo As Integer, Meses As String, TypeImport As String) As DataTable
            Try
                Dim CLS_StructureBook_BAL As New CLS_StructureBook_BAL
                Dim Books As New List(Of CLS_StructureBook_BAL)

                Dim DAL As New CLS_Acum_M_Espirit_DAL

                If AcumsTD IsNot Nothing AndAlso AcumsTD.Rows.Count > 0 Then

                    ' When AcumsTD is Nothing or empty, the book is not truncated and nothing is
                    ' inserted, but the read-back at the end still runs.
                    DAL.TrucateBookTmpAcum()

                    Books.Add(New CLS_StructureBook_BAL(String.Format("{0}_TMP", "Acumulados Mensual"), 1))

                    Dim BookTmp As CLS_StructureBook_BAL = Books.Find(Function(item) item.BookName = String.Format("{0}_TMP", "Acumulados Mensual"))

                    For Each rowTD As DataRow In AcumsTD.Rows

                        Dim NewBookRow As DataRow = BookTmp.Data.NewRow
                        NewBookRow("CLAVE_TRABAJADOR") = rowTD("CLAVE_TRABAJADOR")
                        NewBookRow("CLAVE_CONCEPTO") = rowTD("CLAVE_CONCEPTO")
                        NewBookRow("ANIO") = rowTD("ANIO")
                        NewBookRow("Enero") = rowTD("enero")
                        NewBookRow("Febrero") = rowTD("febrero")
                        NewBookRow("Marzo") = rowTD("marzo")
                        NewBookRow("Abril") = rowTD("abril")
                        NewBookRow("Mayo") = rowTD("mayo")
                        NewBookRow("Junio") = rowTD("junio")
                        NewBookRow("Julio") = rowTD("julio")
                        NewBookRow("Agosto") = rowTD("agosto")
                        NewBookRow("Septiembre") = rowTD("septiembre")
                        NewBookRow("Octubre") = rowTD("octubre")
                        NewBookRow("Noviembre") = rowTD("noviembre")
                        NewBookRow("Diciembre") = rowTD("diciembre")
                        NewBookRow("clave_empresa") = rowTD("clave_empresa")
                        NewBookRow("DESCRIPCION") = rowTD("Descripcion")
                        NewBookRow("TIPO") = rowTD("TIPO")
                        NewBookRow("RFC_EMPRESA") = rowTD("RFC_EMPRESA")
                        NewBookRow("RFC_TRABAJADOR") = rowTD("RFC_TRABAJADOR")
                        NewBookRow("REFERENCIA_SAT") = rowTD("REFERENCIA_SAT")

                        BookTmp.AddRow(NewBookRow)

                        ' Rows are flushed every 5000 and a fresh book is started. For example,
                        ' 12345 rows give flushes at rows 5000 and 10000, and the last 2345 rows
                        ' are inserted after the loop. An exact multiple of 5000 leaves an empty
                        ' book for that final insert.
                        If BookTmp.Data.Rows.Count = 5000 Then

                            CLS_StructureBook_BAL.InsertBook(Books)

                            Books.Clear()
                            Books.Add(New CLS_StructureBook_BAL(String.Format("{0}_TMP", "Acumulados Mensual"), 1))

                            BookTmp = Books.Find(Function(item) item.BookName = String.Format("{0}_TMP", "Acumulados Mensual"))
                            BookTmp.Data.Clear()

                        End If

                    Next

                End If

                ' Writes whatever is left over from the last partial batch.
                CLS_StructureBook_BAL.InsertBook(Books)

                ' Reads the staged rows back, filtered by key, period, the month string and the
                ' configured import type.
                Return DAL.GetAcumEspirit(RFC, Periodo, Meses, TypeImport)

            Catch ex As Exception
                Throw New Exception(String.Format("GetAcum_Mensual:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Renames columns in place and returns the same table. Matching ignores case, so a column
        ''' named TXT205 becomes EMPRESA.
        ''' </summary>
        Public Function MigrateData(Datos As DataTable) As DataTable
            Try
                Dim values = New List(Of String)
                values.Add(String.Format("{0},{1}", "txt205", "EMPRESA"))
                values.Add(String.Format("{0},{1}", "txt123", "RFC_TRABAJADOR"))
                values.Add(String.Format("{0},{1}", "cve94", "TIPO"))

                For Each Columna As DataColumn In Datos.Columns
                    For Each item In values
                        ' Each pair is stored as "code,name" and split on the comma.
                        Dim Column As String() = item.Split(","c)
                        If Columna.ColumnName.ToString.ToUpper = Column(0).ToString.ToUpper Then
                            ' If the table already has a column with the target name, the rename
                            ' throws, and only that exception's message is rethrown.
                            Columna.ColumnName = Column(1).ToString.ToUpper
                        End If
                    Next
                Next

                Return Datos

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class
End Namespace
