' Maps one "percepcion y deduccion" book record, made of a header row and its detail rows, to and
' from CLS_PercepcionYDeduccionInfo objects. GetEntityObject looks up the book's header and detail
' table names at run time, reads the header row by num_doc, then fills Detalle from the detail
' rows with the same num_doc. Insert and Update build identical field lists, one header field
' (txt253) plus six fields per detail row, and hand them with BookName to
' eBOOK.DataLayer.Functions, which performs the write. Each method writes any failure's message to
' the console, prefixed with the class and method name, and rethrows it as a new Exception.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace DataLayer

    Public Class CLS_PercepcionYDeduccionDAL


#Region " DAL Generado "
        ''' <summary>
        ''' Constante del Libro
        ''' </summary>
        Public Const BookName As String = "percepcion y deduccion"
        Public Const SubSetName As String = "SubSet-percepcion y deduccion"
        Public Const HeaderTableName As String = "dbENC114"
        Public Const DetailTableName As String = "dbDET114"

        ''' <summary>
        ''' Regresa objeto mapeado Percepcion Y Deduccion
        ''' </summary>
        ''' <param name="Id">Id del objeto</param>
        ''' <returns>Objeto Percepcion Y Deduccion</returns>
        Public Function GetEntityObject(Id As Integer) As CLS_PercepcionYDeduccionInfo
            Try
                Dim Encabezado As String
                Dim Detalle As String
                Dim dbDETdt As DataTable
                Dim dbENCdt As DataTable
                Dim EntityObject As CLS_PercepcionYDeduccionInfo

                ' Both table names come from a lookup keyed by BookName on the system connection,
                ' so the queries follow whatever tables the book is configured with.
                Encabezado = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Detalle = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                ' Only the first returned row is read; if none matches, the entity keeps its
                ' constructor defaults and the detail query still runs.
                dbENCdt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", Encabezado, Id), CONFIG.SystemConnectionString)
                EntityObject = New CLS_PercepcionYDeduccionInfo
                If Not dbENCdt Is Nothing AndAlso dbENCdt.Rows.Count > 0 Then
                    ' IIf evaluates both arguments before choosing, so the column value is fetched
                    ' even when it is DBNull; the test only decides which value is assigned.
                    EntityObject.Id = IIf(IsDBNull(dbENCdt.Rows(0)("Num_Doc")), "", dbENCdt.Rows(0)("Num_Doc"))
                    EntityObject.Oculto = IIf(IsDBNull(dbENCdt.Rows(0)("txt253")), "", dbENCdt.Rows(0)("txt253"))
                End If

                ' The num_doc>0 condition means an Id of zero or less never returns detail rows,
                ' even if some are stored under that number.
                dbDETdt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", Detalle, Id), CONFIG.SystemConnectionString)

                Dim lEntrada As New List(Of CLS_PercepcionYDeduccionDETInfo)

                If Not dbDETdt Is Nothing AndAlso dbDETdt.Rows.Count > 0 Then
                    For Each rowDeta As DataRow In dbDETdt.Rows
                        Dim DETREG As New CLS_PercepcionYDeduccionDETInfo()
                        ' A null column in any of these six fields yields 0, whatever the field's
                        ' type.
                        DETREG.Concepto = IIf(IsDBNull(rowDeta("cve164")), 0, rowDeta("cve164"))
                        DETREG.Fecha = IIf(IsDBNull(rowDeta("fha254")), 0, rowDeta("fha254"))
                        DETREG.Descripcion = IIf(IsDBNull(rowDeta("txt255")), 0, rowDeta("txt255"))
                        DETREG.Percepcion = IIf(IsDBNull(rowDeta("num125")), 0, rowDeta("num125"))
                        DETREG.Deduccion = IIf(IsDBNull(rowDeta("num126")), 0, rowDeta("num126"))
                        DETREG.Formulas = IIf(IsDBNull(rowDeta("num127")), 0, rowDeta("num127"))
                        ' Rows are appended straight to EntityObject.Detalle, so this relies on
                        ' the Info constructor having created that list; order follows the
                        ' DataTable row order.
                        EntityObject.Detalle.Add(DETREG)
                    Next
                End If


                ' With no header row and no detail rows the caller still gets a new, non-null
                ' object rather than Nothing.
                Return EntityObject
            Catch ex As Exception
                ' Only the message text survives; the original exception type and stack trace are
                ' not carried into the new Exception.
                Dim Message As String = String.Format("CLS_PercepcionYDeduccionDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function


        ''' <summary>
        ''' Regresa identificador de Percepcion Y Deduccion
        ''' </summary>
        ''' <param name="EntityObject">Percepcion Y Deduccion a insertar</param>
        ''' <returns>Identificador asignado por base de datos</returns>
        Public Function Insert(EntityObject As CLS_PercepcionYDeduccionInfo) As Integer
            Try
                ' This throw sits inside the Try, so the caller receives it wrapped with the
                ' "CLS_PercepcionYDeduccionDAL.Insert: " prefix.
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí un parámetro valido para Percepcion Y Deduccion.")
                Else
                    ' lEncab holds the header fields; lDetall holds one field list per detail row,
                    ' in the same order as EntityObject.Detalle.
                    Dim lEncab As New List(Of Common.DataLayer.CLS_FieldValues)
                    Dim lDetall As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                    With EntityObject
                        ' The header list carries only txt253; num_doc is not among the fields,
                        ' and the identifier comes back as InsertinBook's result.
                        lEncab.Add(New Common.DataLayer.CLS_FieldValues("txt253", .Oculto, eBOOK.DataLayer.ModEnums.FieldType.TypeString)) ' Oculto
                    End With

                    For Each DETREG As CLS_PercepcionYDeduccionDETInfo In EntityObject.Detalle
                        Dim lDET As New List(Of Common.DataLayer.CLS_FieldValues)
                        With DETREG
                            ' Column names and field types here must match the columns
                            ' GetEntityObject reads, or a saved record will not load back into the
                            ' same properties.
                            lDET.Add(New Common.DataLayer.CLS_FieldValues("cve164", .Concepto, eBOOK.DataLayer.ModEnums.FieldType.TypeNumlong))
                            lDET.Add(New Common.DataLayer.CLS_FieldValues("fha254", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.TypeDate))
                            lDET.Add(New Common.DataLayer.CLS_FieldValues("txt255", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            lDET.Add(New Common.DataLayer.CLS_FieldValues("num125", .Percepcion, eBOOK.DataLayer.ModEnums.FieldType.TypeNumDouble))
                            lDET.Add(New Common.DataLayer.CLS_FieldValues("num126", .Deduccion, eBOOK.DataLayer.ModEnums.FieldType.TypeNumDouble))
                            lDET.Add(New Common.DataLayer.CLS_FieldValues("num127", .Formulas, eBOOK.DataLayer.ModEnums.FieldType.TypeNumDouble))
                        End With
                        lDetall.Add(lDET)

                    Next
                    ' InsertinBook's return value is passed to the caller unchanged as the
                    ' record's identifier.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lEncab, lDetall, CONFIG.SystemConnectionString)
                End If
            Catch ex As Exception
                Dim Message As String
                Message = String.Format("CLS_PercepcionYDeduccionDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Actualiza datos Percepcion Y Deduccion
        ''' </summary>
        ''' <param name="EntityObject">Objeto a actualizar</param>
        ''' <returns>Identificador </returns>
        Public Function Update(EntityObject As CLS_PercepcionYDeduccionInfo) As Integer
            Try
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí un parámetro valido para Percepcion Y Deduccion.")
                Else
                    ' This outer With supplies .Id to the UpdateinBook call below; the inner With
                    ' at the header step refers to the same object.
                    With EntityObject
                        Dim lEncab As New List(Of Common.DataLayer.CLS_FieldValues)
                        Dim lDetall As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                        With EntityObject
                            lEncab.Add(New Common.DataLayer.CLS_FieldValues("txt253", .Oculto, eBOOK.DataLayer.ModEnums.FieldType.TypeString)) ' Oculto
                        End With

                        ' The whole Detalle list is sent every time, not only changed rows, using
                        ' the same six fields as Insert.
                        For Each DETREG As CLS_PercepcionYDeduccionDETInfo In EntityObject.Detalle
                            Dim lDET As New List(Of Common.DataLayer.CLS_FieldValues)
                            With DETREG
                                lDET.Add(New Common.DataLayer.CLS_FieldValues("cve164", .Concepto, eBOOK.DataLayer.ModEnums.FieldType.TypeNumlong))
                                lDET.Add(New Common.DataLayer.CLS_FieldValues("fha254", .Fecha, eBOOK.DataLayer.ModEnums.FieldType.TypeDate))
                                lDET.Add(New Common.DataLayer.CLS_FieldValues("txt255", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                                lDET.Add(New Common.DataLayer.CLS_FieldValues("num125", .Percepcion, eBOOK.DataLayer.ModEnums.FieldType.TypeNumDouble))
                                lDET.Add(New Common.DataLayer.CLS_FieldValues("num126", .Deduccion, eBOOK.DataLayer.ModEnums.FieldType.TypeNumDouble))
                                lDET.Add(New Common.DataLayer.CLS_FieldValues("num127", .Formulas, eBOOK.DataLayer.ModEnums.FieldType.TypeNumDouble))
                            End With
                            lDetall.Add(lDET)

                        Next
                        ' .Id selects which stored record is updated, so it must hold the num_doc
                        ' returned by Insert or read by GetEntityObject.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lEncab, lDetall, .Id, CONFIG.SystemConnectionString)
                    End With
                End If
            Catch ex As Exception
                Dim Message As String
                ' Update failures, including the Nothing check above, reach the caller with this
                ' method-specific prefix.
                Message = String.Format("CLS_PercepcionYDeduccionDAL.Update: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function
#End Region
    End Class
End Namespace
