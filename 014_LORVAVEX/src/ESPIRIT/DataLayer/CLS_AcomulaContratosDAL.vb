' Loads and saves one "Acumula Contratos" book record, which has a header with a description and a
' list of detail rows holding a person's names, contract dates, duration, state and accumulated
' days. GetEntityObject looks up the header and detail table names from the book name and runs two
' SELECTs keyed on num_doc. It then copies the column values into the entity, putting a default in
' place of each DBNull. Insert and Update do the reverse: they build one field list for the header
' and one field list per detail row, then pass these with BookName to the shared book functions.
' Each method catches any exception, prints a message prefixed with the class and method name to
' the console and throws a new exception carrying that message.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace ESPIRIT.DataLayer

    Public Class CLS_AcomulaContratosDAL

        ''' <summary>
        ''' Key used to look up the real table names and passed to InsertinBook and UpdateinBook, so
        ''' it must match the book's registered name.
        ''' </summary>
        Public Const BookName As String = "Acumula Contratos"
        Public Const SubSetName As String = "SubSet-Acumula Contratos"
        Public Const HeaderTableName As String = "dbENC165"
        Public Const DetailTableName As String = "dbDET165"

#Region " Get Entity Object "

        ''' <summary>
        ''' Builds the SQL by formatting the Integer Id straight into the text, so Id 42 gives
        ''' "Select * from &lt;header table&gt; where num_doc = 42". An entity is returned even when
        ''' no header row matches; in that case Id and Descripcion keep their defaults.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As LORVAVEX.ESPIRIT.EntityObjects.CLS_AcomulaContratosInfo

            Try

                'Obtengo el Nombre de la tabla de encabezados
                Dim HeaderTableName As String = Functions.GetHeaderTableName(CLS_AcomulaContratosDAL.BookName, CONFIG.SystemConnectionString)

                'Obtengo el nombre de la tabla de detalles
                Dim DetailName As String = Functions.GetDetailTableName(CLS_AcomulaContratosDAL.BookName, CONFIG.SystemConnectionString)

                'Construyo una intruccion SQL para obtener los datos del Header
                Dim strHeaderSQL As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)

                'Obtengo un datatable con los campos del header
                Dim dtHeaders As DataTable = SqlHelper.ExecuteDatatable(strHeaderSQL, CONFIG.SystemConnectionString)

                ' Created before the row checks, so a missing header or an empty detail table
                ' still yields an object rather than Nothing.
                Dim EntityObject As New LORVAVEX.ESPIRIT.EntityObjects.CLS_AcomulaContratosInfo

                ' Only the first header row is read; any further rows with the same num_doc are
                ' ignored.
                If Not dtHeaders Is Nothing Then
                    If dtHeaders.Rows.Count > 0 Then
                        ' IIf evaluates both arguments before choosing, so the column is always
                        ' read. The chosen Object is then converted late-bound to the property's
                        ' type.
                        EntityObject.Id = IIf(IsDBNull(dtHeaders.Rows(0)("Num_Doc")), "", dtHeaders.Rows(0)("Num_Doc"))
                        EntityObject.Descripcion = IIf(IsDBNull(dtHeaders.Rows(0)("txt390")), "", dtHeaders.Rows(0)("txt390"))
                    End If
                End If

                'Asigno al sentencia sql para obtener los detalles
                strHeaderSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailName, Id)

                'Obtengo los datos
                dtHeaders = SqlHelper.ExecuteDatatable(strHeaderSQL, CONFIG.SystemConnectionString)

                'Creo un arreglo para cargar los detalles
                Dim arrDetalle As New List(Of EntityObjects.CLS_AcomulaContratosDETInfo)
                ' Declared once but reassigned to a new instance on each pass, so every list entry
                ' is a separate object.
                Dim detalle As EntityObjects.CLS_AcomulaContratosDETInfo

                'Lleno el arregla
                If Not dtHeaders Is Nothing Then
                    ' The detail query also requires num_doc>0, so an Id of 0 or below never loads
                    ' details even if rows exist.
                    If dtHeaders.Rows.Count > 0 Then
                        For Each dr As DataRow In dtHeaders.Rows
                            detalle = New EntityObjects.CLS_AcomulaContratosDETInfo
                            ' Numeric columns fall back to 0 and text columns to "" when the value
                            ' is DBNull.
                            detalle.Clave = IIf(IsDBNull(dr("cve214")), 0, dr("cve214"))
                            detalle.Paterno = IIf(IsDBNull(dr("txt391")), "", dr("txt391"))
                            detalle.Materno = IIf(IsDBNull(dr("txt392")), "", dr("txt392"))
                            detalle.Nombre = IIf(IsDBNull(dr("txt393")), "", dr("txt393"))
                            ' Date columns fall back to Nothing, which becomes the default value
                            ' of the property's type.
                            detalle.UltimoContrato = IIf(IsDBNull(dr("fha394")), Nothing, dr("fha394"))
                            detalle.Duracion = IIf(IsDBNull(dr("num214")), 0, dr("num214"))
                            detalle.FechaFin = IIf(IsDBNull(dr("fha395")), Nothing, dr("fha395"))
                            detalle.Estado = IIf(IsDBNull(dr("txt396")), "", dr("txt396"))
                            detalle.DiasAcomulados = IIf(IsDBNull(dr("num215")), 0, dr("num215"))
                            detalle.FechaUltimoContrato = IIf(IsDBNull(dr("fha397")), Nothing, dr("fha397"))
                            ' Rows are appended in the order the query returns them; the SELECT
                            ' has no ORDER BY.
                            EntityObject.Detalle.Add(detalle)
                        Next
                    End If
                End If

                'listo pa la vuelta
                Return EntityObject

            Catch ex As Exception

                ' Only the message is kept; the original exception is not attached as an inner
                ' exception, so its stack trace is lost to callers.
                Dim ErrMessage As String = String.Format("CLS_AcomulaContratosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(ErrMessage)
                Throw New Exception(ErrMessage)

            End Try

        End Function

#End Region

#Region " Insert Entity Object "

        ''' <summary>
        ''' Returns whatever InsertinBook returns. The header list carries only txt390 and not the
        ''' entity's Id.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As LORVAVEX.ESPIRIT.EntityObjects.CLS_AcomulaContratosInfo) As Integer

            Try

                ' A Nothing entity raises an exception inside the Try. It is then caught below and
                ' rethrown with the "Insert:" prefix added.
                If Not EntityObject Is Nothing Then

                    'Obtengo una referencia a la entidad
                    With EntityObject

                        'Creo la lista de campos del header y le incorporo los valores

                        Dim HeaderFieldValueList As New List(Of CLS_FieldValues)
                        ' The FieldType tag tells the book layer how to treat each value; txt390
                        ' is the same column GetEntityObject reads into Descripcion.
                        HeaderFieldValueList.Add(New CLS_FieldValues("txt390", EntityObject.Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Name))

                        'Creo la matriz de campos del detalle y le incorporo los campos
                        Dim DetailFieldValueArray As New List(Of List(Of CLS_FieldValues))
                        Dim DetailFieldValueList As List(Of CLS_FieldValues)

                        ' An empty Detalle leaves DetailFieldValueArray empty, and the header list
                        ' is still passed on.
                        For Each dtl As EntityObjects.CLS_AcomulaContratosDETInfo In EntityObject.Detalle

                            'Por cada detalle creo una nueva lista de valores
                            DetailFieldValueList = New List(Of CLS_FieldValues)

                            'Obtengo un apuntador al detalle
                            With dtl

                                'Agrego los valores para el detalle
                                DetailFieldValueList.Add(New CLS_FieldValues("cve214", .Clave, eBOOK.DataLayer.ModEnums.FieldType.Id))
                                ' Column names and order mirror the mapping in GetEntityObject and
                                ' Update. A new or renamed column must be changed in all three
                                ' places, or reads and writes will disagree.
                                DetailFieldValueList.Add(New CLS_FieldValues("txt391", .Paterno, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt392", .Materno, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt393", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("fha394", .UltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Date))
                                ' Duracion and DiasAcomulados are both tagged Decimal.
                                ' GetEntityObject reads the same columns back with 0 as the null
                                ' default.
                                DetailFieldValueList.Add(New CLS_FieldValues("num214", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.[Decimal]))
                                DetailFieldValueList.Add(New CLS_FieldValues("fha395", .FechaFin, eBOOK.DataLayer.ModEnums.FieldType.Date))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt396", .Estado, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("num215", .DiasAcomulados, eBOOK.DataLayer.ModEnums.FieldType.[Decimal]))
                                DetailFieldValueList.Add(New CLS_FieldValues("fha397", .FechaUltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Date))

                            End With

                            'Finalmente incorporo la lista de campos de detalle al array de detalles
                            DetailFieldValueArray.Add(DetailFieldValueList)

                        Next

                        'Y hago el insert
                        Return Functions.InsertinBook(CLS_AcomulaContratosDAL.BookName, HeaderFieldValueList, DetailFieldValueArray, CONFIG.SystemConnectionString)

                    End With

                Else
                    ' Because this is thrown inside the Try, the caller sees
                    ' "CLS_AcomulaContratosDAL.Insert: " followed by this text.
                    Throw New Exception("No recibí un parámetro valido para AcomulaContratos.")
                End If

            Catch ex As Exception

                Dim ErrMessage As String = String.Format("CLS_AcomulaContratosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(ErrMessage)
                Throw New Exception(ErrMessage)

            End Try

        End Function

#End Region

#Region " Update Entity Object "

        ''' <summary>
        ''' Builds the same header and detail field lists as Insert. The only difference is that it
        ''' passes the entity's Id to UpdateinBook to select the record, and it returns that call's
        ''' result.
        ''' </summary>
        Public Function Update(ByVal EntityObject As LORVAVEX.ESPIRIT.EntityObjects.CLS_AcomulaContratosInfo) As Integer

            Try

                ' A Nothing entity is handled the same way as in Insert; the message gets the
                ' "Update:" prefix.
                If Not EntityObject Is Nothing Then

                    'Obtengo una referencia a la entidad
                    With EntityObject

                        'Creo la lista de campos del header y le incorporo los valores

                        Dim HeaderFieldValueList As New List(Of CLS_FieldValues)
                        ' Only the description is sent for the header, so no other header column
                        ' is written by this method.
                        HeaderFieldValueList.Add(New CLS_FieldValues("txt390", EntityObject.Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Name))

                        'Creo la matriz de campos del detalle y le incorporo los campos
                        Dim DetailFieldValueArray As New List(Of List(Of CLS_FieldValues))
                        Dim DetailFieldValueList As List(Of CLS_FieldValues)

                        ' Every detail currently on the entity is sent in full; there is no
                        ' per-row change tracking here.
                        For Each dtl As EntityObjects.CLS_AcomulaContratosDETInfo In EntityObject.Detalle

                            'Por cada detalle creo una nueva lista de valores
                            DetailFieldValueList = New List(Of CLS_FieldValues)

                            'Obtengo un apuntador al detalle
                            With dtl

                                'Agrego los valores para el detalle
                                DetailFieldValueList.Add(New CLS_FieldValues("cve214", .Clave, eBOOK.DataLayer.ModEnums.FieldType.Id))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt391", .Paterno, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt392", .Materno, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt393", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("fha394", .UltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Date))
                                DetailFieldValueList.Add(New CLS_FieldValues("num214", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.[Decimal]))
                                DetailFieldValueList.Add(New CLS_FieldValues("fha395", .FechaFin, eBOOK.DataLayer.ModEnums.FieldType.Date))
                                DetailFieldValueList.Add(New CLS_FieldValues("txt396", .Estado, eBOOK.DataLayer.ModEnums.FieldType.Name))
                                DetailFieldValueList.Add(New CLS_FieldValues("num215", .DiasAcomulados, eBOOK.DataLayer.ModEnums.FieldType.[Decimal]))
                                ' The last detail field, matching fha397, which GetEntityObject
                                ' reads into FechaUltimoContrato.
                                DetailFieldValueList.Add(New CLS_FieldValues("fha397", .FechaUltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Date))

                            End With

                            'Finalmente incorporo la lista de campos de detalle al array de detalles
                            DetailFieldValueArray.Add(DetailFieldValueList)

                        Next

                        'Y hago el update
                        Return Functions.UpdateinBook(CLS_AcomulaContratosDAL.BookName, HeaderFieldValueList, DetailFieldValueArray, .Id, CONFIG.SystemConnectionString)

                    End With

                Else
                    ' Caught by the Catch below and rethrown with the class and method prefix.
                    Throw New Exception("No recibí un parámetro valido para AcomulaContratos.")
                End If

            Catch ex As Exception

                ' As in the other methods, the error is printed to the console and then rethrown,
                ' so callers must still handle it.
                Dim ErrMessage As String = String.Format("CLS_AcomulaContratosDAL.Update: {0}", ex.Message)
                Console.WriteLine(ErrMessage)
                Throw New Exception(ErrMessage)

            End Try

        End Function

#End Region

    End Class

End Namespace
