' Moves a record and its detail rows between CLS_HistTrabSucursalesInfo objects and the database,
' for the book named by BookName. GetEntityObject reads one header row by num_doc, then every
' detail row with the same num_doc, and builds one entity with a Detalle list. Insert and Update
' do the reverse: they flatten the entity into a header field list plus one field list per detail
' row and pass them to Functions.InsertinBook or Functions.UpdateinBook. All three methods use
' CONFIG.SystemConnectionString. On any error each method writes a prefixed message to the console
' and rethrows it.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
Public Class CLS_HistTrabSucursalesDAL

    ''' <summary>
    ''' Key passed to every Functions call; it also builds SubSetName, which evaluates to
    ''' "SubSet-Hist Trab Sucursales".
    ''' </summary>
    Public Const BookName As String = "Hist Trab Sucursales"
    Public Const SubSetName As String = "SubSet-" & BookName
    ''' <summary>
    ''' GetEntityObject declares locals with these same names, so inside that method these constants
    ''' are hidden and are not used by its queries.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC121"
    Public Const DetailTableName As String = "dbDET121"


    ''' <summary>
    ''' Returns an entity even when no header row matches; in that case its fields keep their
    ''' defaults and Detalle is still filled from any matching detail rows.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_HistTrabSucursalesInfo

        Dim HeaderTableName, DetailTableName As String
        Dim strSQL As String
        Dim dt As DataTable
        Dim EntityObject As CLS_HistTrabSucursalesInfo
        Try
            ' The table names are looked up on each call from BookName; these looked-up values,
            ' not the class constants, go into both queries.
            HeaderTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            DetailTableName = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            ' Id is an Integer, so it is formatted as a plain number; for example, Id 15 gives
            ' "Select * from <header table> where num_doc = 15".
            strSQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dt = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

            ' Created before the row check, so a missing header row still yields an object rather
            ' than Nothing.
            EntityObject = New CLS_HistTrabSucursalesInfo


            ' Only the first returned row is read; any further rows with the same num_doc are
            ' ignored.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' IIf evaluates both branches and returns Object; a DBNull header column is
                ' replaced by an empty string before it is assigned to the property.
                EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                EntityObject.Sucursal = IIf(IsDBNull(dt.Rows(0)("txt288")), "", dt.Rows(0)("txt288"))
                EntityObject.FechaIngreso = IIf(IsDBNull(dt.Rows(0)("fha289")), "", dt.Rows(0)("fha289"))
                EntityObject.FechaFinContrato = IIf(IsDBNull(dt.Rows(0)("fha290")), "", dt.Rows(0)("fha290"))
                EntityObject.TipoDeMovimiento = IIf(IsDBNull(dt.Rows(0)("txt291")), "", dt.Rows(0)("txt291"))
                EntityObject.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve176")), "", dt.Rows(0)("cve176"))
                EntityObject.ClaveEmpresa = IIf(IsDBNull(dt.Rows(0)("clave_empresa")), "", dt.Rows(0)("clave_empresa"))
            End If
            ' The num_doc>0 condition means an Id of zero or below returns no detail rows. This
            ' query runs whether or not a header row was found.
            strSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            dt = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

            Dim oDetalle As List(Of CLS_HistTrabSucursalesDETInfo) = New List(Of CLS_HistTrabSucursalesDETInfo)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    Dim oDet As New CLS_HistTrabSucursalesDETInfo

                    ' Detail columns replace DBNull with 0, not the empty string used for the
                    ' header. The first four columns share names with header columns; the other
                    ' six map to different columns, for example Sucursal comes from cve265 here
                    ' but from txt288 in the header.
                    oDet.txt288 = IIf(IsDBNull(dr("txt288")), 0, dr("txt288"))
                    oDet.fha289 = IIf(IsDBNull(dr("fha289")), 0, dr("fha289"))
                    oDet.fha290 = IIf(IsDBNull(dr("fha290")), 0, dr("fha290"))
                    oDet.txt291 = IIf(IsDBNull(dr("txt291")), 0, dr("txt291"))
                    oDet.FechaIngreso = IIf(IsDBNull(dr("fha516")), 0, dr("fha516"))
                    oDet.FechaFinContrato = IIf(IsDBNull(dr("fha517")), 0, dr("fha517"))
                    oDet.Sucursal = IIf(IsDBNull(dr("cve265")), 0, dr("cve265"))
                    oDet.TipoDeMovimiento = IIf(IsDBNull(dr("cve266")), 0, dr("cve266"))
                    oDet.MotivoDeCambio = IIf(IsDBNull(dr("txt581")), 0, dr("txt581"))
                    oDet.Descripcion = IIf(IsDBNull(dr("descripcion")), 0, dr("descripcion"))


                    ' Rows are appended in the order the query returns them; the query has no
                    ' ORDER BY.
                    EntityObject.Detalle.Add(oDet)
                Next
            End If
            Return EntityObject
        Catch ex As Exception
            ' The new Exception carries only the prefixed message text; the original exception
            ' object and its stack trace are not attached.
            Dim msg As String
            msg = String.Format("CLS_HistTrabSucursalesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer Functions.InsertinBook returns for this book.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_HistTrabSucursalesInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim lstFV As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The column names and field types must match the ones GetEntityObject
                        ' reads, so that a record written here reads back into the same
                        ' properties.
                        lstFV.Add(New CLS_FieldValues("txt288", .Sucursal, ModEnums.FieldType.Texto))

                        lstFV.Add(New CLS_FieldValues("fha289", .FechaIngreso, ModEnums.FieldType.FechaHora))

                        lstFV.Add(New CLS_FieldValues("fha290", .FechaFinContrato, ModEnums.FieldType.FechaHora))

                        lstFV.Add(New CLS_FieldValues("txt291", .TipoDeMovimiento, ModEnums.FieldType.Texto))

                        lstFV.Add(New CLS_FieldValues("cve176", .ClaveTrabajador, ModEnums.FieldType.Clave))

                        lstFV.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.Clave))


                    End With

                    ' One inner list per detail row, in the order of EntityObject.Detalle; an
                    ' empty Detalle gives an empty outer list, and the header list is still
                    ' passed.
                    Dim lstLstFV As New List(Of List(Of CLS_FieldValues))
                    Dim lstFVDet As List(Of CLS_FieldValues)
                    For Each oDet As CLS_HistTrabSucursalesDETInfo In EntityObject.Detalle
                        lstFVDet = New List(Of CLS_FieldValues)
                        With oDet
                            lstFVDet.Add(New CLS_FieldValues("txt288", .txt288, ModEnums.FieldType.Texto))

                            lstFVDet.Add(New CLS_FieldValues("fha289", .fha289, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("fha290", .fha290, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("txt291", .txt291, ModEnums.FieldType.Texto))

                            lstFVDet.Add(New CLS_FieldValues("fha516", .FechaIngreso, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("fha517", .FechaFinContrato, ModEnums.FieldType.FechaHora))

                            ' Detail Sucursal and TipoDeMovimiento are sent as Clave, while the
                            ' header sends its Sucursal and TipoDeMovimiento to txt288 and txt291
                            ' as Texto.
                            lstFVDet.Add(New CLS_FieldValues("cve265", .Sucursal, ModEnums.FieldType.Clave))

                            lstFVDet.Add(New CLS_FieldValues("cve266", .TipoDeMovimiento, ModEnums.FieldType.Clave))

                            lstFVDet.Add(New CLS_FieldValues("txt581", .MotivoDeCambio, ModEnums.FieldType.Texto))

                            lstFVDet.Add(New CLS_FieldValues("descripcion", .Descripcion, ModEnums.FieldType.Texto))

                        End With

                        lstLstFV.Add(lstFVDet)

                    Next

                    Return Functions.InsertinBook(BookName, lstFV, lstLstFV, CONFIG.SystemConnectionString)
                End With
            Else
                ' Raised inside the Try block, so the caller receives it rewrapped as
                ' "CLS_HistTrabSucursalesDAL.Insert: No recibí un parámetro valido para
                ' HistTrabSucursales.".
                Throw New Exception("No recibí un parámetro valido para HistTrabSucursales.")
            End If
        Catch ex As Exception
            Dim msg As String
            msg = String.Format("CLS_HistTrabSucursalesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail lists as Insert, with identical columns and types, and
    ''' adds the entity's Id. Any change to the column mapping has to be made here, in Insert and in
    ''' GetEntityObject together.
    ''' </summary>
    Public Function Update(EntityObject As CLS_HistTrabSucursalesInfo) As Integer

        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim lstFV As New List(Of CLS_FieldValues)
                    With EntityObject
                        lstFV.Add(New CLS_FieldValues("txt288", .Sucursal, ModEnums.FieldType.Texto))

                        lstFV.Add(New CLS_FieldValues("fha289", .FechaIngreso, ModEnums.FieldType.FechaHora))

                        lstFV.Add(New CLS_FieldValues("fha290", .FechaFinContrato, ModEnums.FieldType.FechaHora))

                        lstFV.Add(New CLS_FieldValues("txt291", .TipoDeMovimiento, ModEnums.FieldType.Texto))

                        lstFV.Add(New CLS_FieldValues("cve176", .ClaveTrabajador, ModEnums.FieldType.Clave))

                        lstFV.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.Clave))


                    End With

                    ' The full current Detalle list is sent; how existing detail rows are matched
                    ' or replaced is decided by UpdateinBook.
                    Dim lstLstFV As New List(Of List(Of CLS_FieldValues))
                    Dim lstFVDet As List(Of CLS_FieldValues)
                    For Each oDet As CLS_HistTrabSucursalesDETInfo In EntityObject.Detalle
                        lstFVDet = New List(Of CLS_FieldValues)
                        With oDet
                            lstFVDet.Add(New CLS_FieldValues("txt288", .txt288, ModEnums.FieldType.Texto))

                            lstFVDet.Add(New CLS_FieldValues("fha289", .fha289, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("fha290", .fha290, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("txt291", .txt291, ModEnums.FieldType.Texto))

                            lstFVDet.Add(New CLS_FieldValues("fha516", .FechaIngreso, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("fha517", .FechaFinContrato, ModEnums.FieldType.FechaHora))

                            lstFVDet.Add(New CLS_FieldValues("cve265", .Sucursal, ModEnums.FieldType.Clave))

                            lstFVDet.Add(New CLS_FieldValues("cve266", .TipoDeMovimiento, ModEnums.FieldType.Clave))

                            lstFVDet.Add(New CLS_FieldValues("txt581", .MotivoDeCambio, ModEnums.FieldType.Texto))

                            lstFVDet.Add(New CLS_FieldValues("descripcion", .Descripcion, ModEnums.FieldType.Texto))

                        End With

                        lstLstFV.Add(lstFVDet)

                    Next

                    ' .Id resolves to EntityObject through the outer With block; it is the value
                    ' GetEntityObject fills from Num_Doc.
                    Return Functions.UpdateinBook(BookName, lstFV, lstLstFV, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para HistTrabSucursales.")
            End If
        Catch ex As Exception
            ' Same wrapping as the other methods, here with the prefix
            ' "CLS_HistTrabSucursalesDAL.Update: ".
            Dim msg As String
            msg = String.Format("CLS_HistTrabSucursalesDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
