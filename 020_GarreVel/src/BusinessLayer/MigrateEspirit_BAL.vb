' Loads the monthly accumulated amounts of one company from a company database chosen through
' configuration, copies them in batches into a temporary book, and returns what a second query
' reads back for the given period, months and import type. GetAcum runs this for a background task
' and reports progress through the callback: INIT first, then LOADDATA carrying the table, or
' ERROR carrying the exception message. MigrateData separately renames selected columns of a table
' using a fixed name map.
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
Public Class MigrateEspirit_BAL
    ''' <summary>
    ''' Callers receive results only through CallBack events, never through a return value. If no
    ''' accumulated rows are found, LOADDATA is still fired, with TableValue set to Nothing.
    ''' </summary>
    Public Sub GetAcum(CallBack As CLS_BackgroundCallBack, RFC As String, Periodo As Integer, NumTraba As String, Mes as string)
        Try
            Dim ResponseInfo As CLS_BackgroundResponseInfo
            ResponseInfo = New CLS_BackgroundResponseInfo
            ResponseInfo.StepCustom = "INIT"
            ResponseInfo.MssgGral = "Consultado Acumulados"
            ResponseInfo.MssgDet = "Este proceso puede demorar varios minutos."
            CallBack.FireEvent(ResponseInfo)

            Dim __ACUM As DataTable = GetAcumuladosEmpresa(RFC, Periodo, NumTraba, Mes)

            ResponseInfo = New CLS_BackgroundResponseInfo
            ResponseInfo.StepCustom = "LOADDATA"
            ResponseInfo.TableValue = __ACUM
            CallBack.FireEvent(ResponseInfo)

        Catch ex As Exception
            Dim ResponseInfo As New CLS_BackgroundResponseInfo
            ResponseInfo.StepCustom = "ERROR"
            ResponseInfo.MssgGral = "Error"
            ResponseInfo.MssgDet = ex.Message
            CallBack.FireEvent(ResponseInfo)
        End Try
    End Sub

    Public Function GetAcumuladosEmpresa(RFC As String, Periodo As Integer, NumTrab As String, Mes As String) As DataTable
        Try
            Dim BalConfig As New CLS_NorberiaConfig_BAL
            Dim Config As CLS_NorberiaConfig_INFO = BalConfig.GetConfig
            Dim BalMaestra As New CLS_gMaestra_BAL
            ' The connection used for the company lookup and the accumulated query comes from the
            ' project id stored in the configuration, not from the arguments.
            Dim cnEmpresa As String = BalMaestra.VerifySelectProject(CInt(Config.IdProyectoEspirit))

            Dim BalEmpresa As New CLS_DatosEmpresasBAL(cnEmpresa)
            Dim __Empresa As New CLS_DatosEmpresasInfo
            __Empresa.RFC = RFC
            __Empresa = BalEmpresa.FindBy(__Empresa)

            Dim DalAcums As New CLS_AcumuladosMensualDAL(cnEmpresa)
            ' The company's Clave, not the RFC given by the caller, filters the accumulated rows.
            Dim __Acum As DataTable = DalAcums.GetAcum(__Empresa.Clave, Periodo, NumTrab)

            If __Acum.Rows.Count > 0 Then
                Return ACUM_M_TMP(__Acum, __Empresa.Clave, Periodo, Mes, Config.TypeImport)
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("GetAcumuladosEmpresa:{0}", ex.Message))
        End Try
        ' Reached only when the query returned zero rows.
        Return Nothing
    End Function

    ''' <summary>
    ''' The RFC parameter receives the company Clave from GetAcumuladosEmpresa.
    ''' </summary>
    Public Function ACUM_M_TMP(AcumsTD As DataTable, RFC As String, Periodo As Integer, Meses As String, TypeImport As String) As DataTable
        Try
            Dim FrmImport As New CLS_StructureBook_BAL
            Dim __Structure As New List(Of CLS_StructureBook_BAL)
            Dim Dal2 As New CLS_Acum_M_Espirit_DAL

            If AcumsTD IsNot Nothing AndAlso AcumsTD.Rows.Count > 0 Then
                ' The temporary book is emptied only when there are rows to load, before the first
                ' batch is inserted.
                Dal2.TrucateBookTmpAcum()
                __Structure.Add(New CLS_StructureBook_BAL(String.Format("{0}_TMP", "Acumulados Mensual"), 1))
                Dim SheetLayout As CLS_StructureBook_BAL = __Structure.Find(Function(item) item.BookName = String.Format("{0}_TMP", "Acumulados Mensual"))
                For Each Rw As DataRow In AcumsTD.Rows
                    Dim Row As DataRow
                    Row = SheetLayout.Data.NewRow
                    Row("CLAVE_TRABAJADOR") = Rw("CLAVE_TRABAJADOR")
                    Row("CLAVE_CONCEPTO") = Rw("CLAVE_CONCEPTO")
                    Row("ANIO") = Rw("ANIO")
                    Row("Enero") = Rw("enero")
                    Row("Febrero") = Rw("febrero")
                    Row("Marzo") = Rw("marzo")
                    Row("Abril") = Rw("abril")
                    Row("Mayo") = Rw("mayo")
                    Row("Junio") = Rw("junio")
                    Row("Julio") = Rw("julio")
                    Row("Agosto") = Rw("agosto")
                    Row("Septiembre") = Rw("septiembre")
                    Row("Octubre") = Rw("octubre")
                    Row("Noviembre") = Rw("noviembre")
                    Row("Diciembre") = Rw("diciembre")
                    Row("clave_empresa") = Rw("clave_empresa")
                    Row("DESCRIPCION") = Rw("Descripcion")
                    Row("TIPO") = Rw("TIPO")
                    Row("RFC_EMPRESA") = Rw("RFC_EMPRESA")
                    Row("RFC_TRABAJADOR") = Rw("RFC_TRABAJADOR")
                    Row("REFERENCIA_SAT") = Rw("REFERENCIA_SAT")

                    SheetLayout.AddRow(Row)
                    ' Rows are sent every 5000: for 12,300 rows, two full batches are inserted
                    ' here, a new empty book replaces the sent one, and the final 2,300 rows go
                    ' out after the loop.
                    If SheetLayout.Data.Rows.Count = 5000 Then
                        FrmImport.InsertBook(__Structure)
                        __Structure.Clear()
                        __Structure.Add(New CLS_StructureBook_BAL(String.Format("{0}_TMP", "Acumulados Mensual"), 1))
                        SheetLayout = __Structure.Find(Function(item) item.BookName = String.Format("{0}_TMP", "Acumulados Mensual"))
                        SheetLayout.Data.Clear()
                    End If
                Next
            End If
            ' Flushes the last partial batch. When AcumsTD has no rows the list is empty, and the
            ' read-back still runs.
            FrmImport.InsertBook(__Structure)
            Return Dal2.GetAcumEspirit(RFC, Periodo, Meses, TypeImport)

        Catch ex As Exception
            Throw New Exception(String.Format("GetAcum_Mensual:{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' The columns of the given table are renamed in place, and the same instance is returned.
    ''' </summary>
    Public Function MigrateData(Datos As DataTable) As DataTable
        Try
            Dim Recursos As New List(Of String)
            Recursos.Add(String.Format("{0},{1}", "txt205", "EMPRESA"))
            Recursos.Add(String.Format("{0},{1}", "txt123", "RFC_TRABAJADOR"))
            Recursos.Add(String.Format("{0},{1}", "cve94", "TIPO"))

            ' Matching ignores case and the new name is uppercased, so a column "TXT123" becomes
            ' "RFC_TRABAJADOR", and columns not in the map keep their names.
            For Each item As DataColumn In Datos.Columns
                For Each Name As String In Recursos
                    Dim A As String()
                    A = Name.Split(","c)
                    If item.ColumnName.ToString.ToUpper = A(0).ToString.ToUpper Then
                        item.ColumnName = A(1).ToString.ToUpper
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
