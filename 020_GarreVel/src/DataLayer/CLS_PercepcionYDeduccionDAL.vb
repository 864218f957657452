Option Infer On

Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA

Namespace DataLayer
''' <summary>
''' Data access for the "percepcion y deduccion" book. A record is one header row with the hidden
''' flag and any number of detail rows, all joined by num_doc.
''' </summary>
Public Class CLS_PercepcionYDeduccionDAL
    ''' <summary>
    ''' Every method keys on this book name. Table names are resolved from it, and the insert and
    ''' update calls write through it, so changing it points all three methods at another book.
    ''' </summary>
    Public Const BookName As String = "percepcion y deduccion"
    Public Const SubSetName As String = "SubSet-percepcion y deduccion"
    Public Const HeaderTableName As String = "dbENC114"
    Public Const DetailTableName As String = "dbDET114"

    ''' <summary>
    ''' Devuelve un objeto de tipo CLS_PercepcionYDeduccionInfo
    ''' </summary>
    ''' <param name="Id">Identificador del objeto de negocios, no necesariamente el Id único del registro</param>
    ''' <returns>CLS_PercepcionYDeduccionInfo</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_PercepcionYDeduccionInfo
        Try
            Dim LsSql As String
            Dim LsHeaderTableName As String
            Dim LsDetailTableName As String
            Dim LoDataTable As System.Data.DataTable

            'Se toman los nombres de las tablas para llenar el objeto
            LsHeaderTableName = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            LsDetailTableName = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

            'Se consulta el encabezado
            LsSql = String.Format("Select * from {0} where num_doc = {1}", LsHeaderTableName, Id)
            LoDataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(LsSql, [GLOBAL].CONFIG.SystemConnectionString)

            Dim LoPercepcionYDeduccion As New EntityObjects.CLS_PercepcionYDeduccionInfo
            ' When no header row matches, no error is raised. The object keeps its default values
            ' and the detail query still runs.
            If (LoDataTable IsNot Nothing) AndAlso (LoDataTable.Rows.Count > 0) Then


                LoPercepcionYDeduccion.Id = IIf(IsDBNull(LoDataTable.Rows(0)("Num_Doc")), "", LoDataTable.Rows(0)("Num_Doc"))
                LoPercepcionYDeduccion.Oculto = IIf(IsDBNull(LoDataTable.Rows(0)("txt253")), "", LoDataTable.Rows(0)("txt253"))

            End If

            ' For Id = 5 this reads "select * from <detail table> where
            ' (num_doc>0)and(num_doc=5)". Any Id of zero or below matches no detail rows.
            LsSql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", LsDetailTableName, Id)
            LoDataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(LsSql, [GLOBAL].CONFIG.SystemConnectionString)

            Dim LoDetalles As New List(Of EntityObjects.CLS_PercepcionYDeduccionDETInfo)

            If (LoDataTable IsNot Nothing) AndAlso (LoDataTable.Rows.Count > 0) Then
                For Each LoRow As System.Data.DataRow In LoDataTable.Rows
                    Dim LoPercepcionYDeduccionDET As New EntityObjects.CLS_PercepcionYDeduccionDETInfo


                    LoPercepcionYDeduccionDET.Concepto = IIf(IsDBNull(LoRow("cve164")), 0, LoRow("cve164"))
                    LoPercepcionYDeduccionDET.Fecha = IIf(IsDBNull(LoRow("fha254")), 0, LoRow("fha254"))
                    LoPercepcionYDeduccionDET.Descripcion = IIf(IsDBNull(LoRow("txt255")), 0, LoRow("txt255"))
                    ' Null amounts are read as 0, so callers cannot tell a missing amount from a
                    ' zero amount.
                    LoPercepcionYDeduccionDET.Percepcion = IIf(IsDBNull(LoRow("num125")), 0, LoRow("num125"))
                    LoPercepcionYDeduccionDET.Deduccion = IIf(IsDBNull(LoRow("num126")), 0, LoRow("num126"))
                    LoPercepcionYDeduccionDET.Formulas = IIf(IsDBNull(LoRow("num127")), 0, LoRow("num127"))
                    ' Detail lines are added in the order the query returns them, because the
                    ' query sets no sort order.
                    LoPercepcionYDeduccion.Detalle.Add(LoPercepcionYDeduccionDET)

                Next

            End If

            Return LoPercepcionYDeduccion
        Catch ex As Exception
            Dim ErrMessage = String.Format("CLS_PercepcionYDeduccionDAL.GetEntityObject: {0}", (ex.Message))
            Console.WriteLine(ErrMessage)
            ' Every failure comes back as a plain Exception whose message is prefixed with the
            ' method name. The original exception type is not passed on.
            Throw New Exception(ErrMessage)
        End Try
    End Function

    ''' <summary>
    ''' Inserta los datos, de diario por Percepcion Y Deduccion
    ''' </summary>
    ''' <param name="EntityObject">The Entity Object</param>
    ''' <returns>
    ''' En caso de éxito, debe regresar el ID del Movimiento, en caso contrario
    ''' debe lanzar una excepción.
    ''' </returns>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_PercepcionYDeduccionInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject

                    'Se define la colección de Fields para la cabecera
                    Dim LoCollFields = New List(Of Common.DataLayer.CLS_FieldValues)

                    'Se actualizan los campos
                    LoCollFields.Add(New Common.DataLayer.CLS_FieldValues("txt253", EntityObject.Oculto, eBOOK.DataLayer.ModEnums.FieldType.[String]))

                    'Se crea la colección de CamposDet
                    Dim LoCollFieldsDet = New List(Of List(Of Common.DataLayer.CLS_FieldValues))

                    'Se recorren los eventos para llenar cada detalle
                    For Each LoEntityObjectDetail In EntityObject.Detalle
                        'Se crea colección para cada detalle
                        Dim LoCollDet = New List(Of Common.DataLayer.CLS_FieldValues)

                        With LoEntityObjectDetail

                            ' These field names and type tags must match the ones in Update, so
                            ' that inserted and updated records hold the same detail columns.
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("cve164", .Concepto, eBOOK.DataLayer.ModEnums.FieldType.Integer))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("fha254", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.[Date]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("txt255", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.[String]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("num125", .Percepcion, eBOOK.DataLayer.ModEnums.FieldType.[Double]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("num126", .Deduccion, eBOOK.DataLayer.ModEnums.FieldType.[Double]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("num127", .Formulas, eBOOK.DataLayer.ModEnums.FieldType.[Double]))


                        End With

                        ' Each detail line becomes one inner list, in Detalle order. An empty
                        ' Detalle sends only the header.
                        LoCollFieldsDet.Add(LoCollDet)
                    Next

                    'Se adiciona el nuevo registro
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, LoCollFields, LoCollFieldsDet, [GLOBAL].CONFIG.SystemConnectionString)

                End With
            Else
                ' This is caught by the Catch below. The caller gets
                ' "CLS_PercepcionYDeduccionDAL.Insert: No recibí un parámetro valido para
                ' Percepcion Y Deduccion."
                Throw New Exception("No recibí un parámetro valido para Percepcion Y Deduccion.")
            End If

        Catch ex As Exception
            Dim ErrMessage As String = String.Format("CLS_PercepcionYDeduccionDAL.Insert: {0}", ex.Message)
            Console.WriteLine(ErrMessage)
            Throw New Exception(ErrMessage)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza los datos, de diario por Percepcion Y Deduccion
    ''' </summary>
    ''' <param name="EntityObject">The Entity Object</param>
    ''' <returns>
    ''' En caso de éxito, debe regresar el ID del Movimiento, en caso contrario
    ''' debe lanzar una excepción.
    ''' </returns>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_PercepcionYDeduccionInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    'Se define la colección de Fields para la cabecera
                    Dim LoCollFields = New List(Of Common.DataLayer.CLS_FieldValues)

                    'Se actualizan los campos de la cabecera
                    LoCollFields.Add(New Common.DataLayer.CLS_FieldValues("txt253", EntityObject.Oculto, eBOOK.DataLayer.ModEnums.FieldType.[String]))

                    'Se crea la colección de CamposDet
                    Dim LoCollFieldsDet = New List(Of List(Of Common.DataLayer.CLS_FieldValues))

                    'Se recorren los eventos para llenar cada detalle
                    For Each LoEntityObjectDetail In EntityObject.Detalle
                        'Se crea colección para cada detalle
                        Dim LoCollDet = New List(Of Common.DataLayer.CLS_FieldValues)

                        With LoEntityObjectDetail

                            ' Keep this list identical to the one in Insert, with the same names,
                            ' order and type tags.
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("cve164", .Concepto, eBOOK.DataLayer.ModEnums.FieldType.Integer))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("fha254", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.[Date]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("txt255", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.[String]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("num125", .Percepcion, eBOOK.DataLayer.ModEnums.FieldType.[Double]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("num126", .Deduccion, eBOOK.DataLayer.ModEnums.FieldType.[Double]))
                            LoCollDet.Add(New Common.DataLayer.CLS_FieldValues("num127", .Formulas, eBOOK.DataLayer.ModEnums.FieldType.[Double]))


                        End With

                        LoCollFieldsDet.Add(LoCollDet)
                    Next

                    'Se actualiza el registro
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, LoCollFields, LoCollFieldsDet, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Percepcion Y Deduccion.")
            End If

        Catch ex As Exception
            Dim ErrMessage As String = String.Format("CLS_PercepcionYDeduccionDAL.Update: {0}", ex.Message)
            Console.WriteLine(ErrMessage)
            Throw New Exception(ErrMessage)
        End Try
    End Function

End Class

End Namespace
