' Reads, inserts and updates one record of the PARAM book, mapping between a CLS_PARAMInfo object
' and the cveNNN and numNNN columns of that book's table. GetEntityObject asks Functions for the
' header table name and loads the row whose num_doc equals the given Id. Insert and Update flatten
' the object's properties into a list of column, value and type triples and hand it to Functions
' under the same book name. The Id read back from Num_Doc is the key that Update passes to choose
' the row to change. Every method ends in a Catch that writes a labelled message to the console
' and rethrows it as a new Exception.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports GarreVel.EntityObjects

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance fields, only constants, so every call goes straight to the database
    ''' through CONFIG.SystemConnectionString and instances keep no state between calls.
    ''' </summary>
    Public Class CLS_PARAMDAL
        ''' <summary>
        ''' The single key that ties the three methods together: it is passed to GetHeaderTableName
        ''' for reading and to InsertinBook and UpdateinBook for writing, so changing it moves reads
        ''' and writes together.
        ''' </summary>
        Public Const BookName As String = "PARAM"
        Public Const SubSetName As String = "SubSet-PARAM"
        Public Const HeaderTableName As String = "dbENC195"
        Public Const DetailTableName As String = "dbDET195"

        ''' <summary>
        ''' Returns an object filled from the first matching row. When the query yields no table or
        ''' no rows, it returns a freshly constructed CLS_PARAMInfo rather than Nothing, so callers
        ''' cannot detect a missing record with a null check and must inspect the returned values
        ''' instead.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_PARAMInfo
            Try
                Dim tableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Because Id is an Integer, String.Format can only place digits into the filter;
                ' for example, Id 5 produces "Select * from <resolved table> where num_doc = 5".
                Dim strSql As String = String.Format("Select * from {0} where num_doc = {1}", tableName, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSql, CONFIG.SystemConnectionString)

                Dim entidad As New CLS_PARAMInfo

                ' Both guards must pass before any property is set; otherwise the entity keeps
                ' whatever defaults its constructor gives it.
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Only row 0 is read, so if several rows share the same num_doc the rest
                        ' are ignored. IIf is an ordinary function, so both the column read and
                        ' the empty string are evaluated before one is chosen. A DBNull column
                        ' therefore becomes "", and the Object result is converted to the
                        ' property's type on assignment.
                        entidad.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")) <> True, (dt.Rows(0).Item("Num_Doc")), "")
                        entidad.TipoFaltas = IIf(IsDBNull(dt.Rows(0).Item("cve272")) <> True, (dt.Rows(0).Item("cve272")), "")
                        entidad.AjusteNeto = IIf(IsDBNull(dt.Rows(0).Item("num284")) <> True, (dt.Rows(0).Item("num284")), "")
                        entidad.PagoVales = IIf(IsDBNull(dt.Rows(0).Item("num285")) <> True, (dt.Rows(0).Item("num285")), "")
                        entidad.ValesEfectivo = IIf(IsDBNull(dt.Rows(0).Item("cve275")) <> True, (dt.Rows(0).Item("cve275")), "")
                        entidad.ValesFiniquito = IIf(IsDBNull(dt.Rows(0).Item("cve276")) <> True, (dt.Rows(0).Item("cve276")), "")
                        entidad.ValesConfianzaM = IIf(IsDBNull(dt.Rows(0).Item("num286")) <> True, (dt.Rows(0).Item("num286")), "")
                        entidad.ValesConfianzaPorc = IIf(IsDBNull(dt.Rows(0).Item("num287")) <> True, (dt.Rows(0).Item("num287")), "")
                        entidad.ValesSindicatoM = IIf(IsDBNull(dt.Rows(0).Item("num288")) <> True, (dt.Rows(0).Item("num288")), "")
                        entidad.ValesSindicatoPorc = IIf(IsDBNull(dt.Rows(0).Item("num289")) <> True, (dt.Rows(0).Item("num289")), "")
                        entidad.DescuentoComedor = IIf(IsDBNull(dt.Rows(0).Item("cve281")) <> True, (dt.Rows(0).Item("cve281")), "")
                        entidad.DosPorcSobreNomina = IIf(IsDBNull(dt.Rows(0).Item("cve282")) <> True, (dt.Rows(0).Item("cve282")), "")
                        entidad.PagofondoAhorro = IIf(IsDBNull(dt.Rows(0).Item("num290")) <> True, (dt.Rows(0).Item("num290")), "")
                        entidad.PorcFAConfianza = IIf(IsDBNull(dt.Rows(0).Item("num291")) <> True, (dt.Rows(0).Item("num291")), "")
                        entidad.PorcFASindicato = IIf(IsDBNull(dt.Rows(0).Item("num292")) <> True, (dt.Rows(0).Item("num292")), "")
                        entidad.CuotaSindicalM = IIf(IsDBNull(dt.Rows(0).Item("num293")) <> True, (dt.Rows(0).Item("num293")), "")
                        entidad.CuotaSindicalPorc = IIf(IsDBNull(dt.Rows(0).Item("num294")) <> True, (dt.Rows(0).Item("num294")), "")
                        entidad.PrimaDominical = IIf(IsDBNull(dt.Rows(0).Item("num295")) <> True, (dt.Rows(0).Item("num295")), "")
                        entidad.PremioPuntualidad = IIf(IsDBNull(dt.Rows(0).Item("num296")) <> True, (dt.Rows(0).Item("num296")), "")
                        entidad.PremioAsistencia = IIf(IsDBNull(dt.Rows(0).Item("num302")) <> True, (dt.Rows(0).Item("num302")), "")
                        entidad.FaltasPremioAsis = IIf(IsDBNull(dt.Rows(0).Item("cve291")) <> True, (dt.Rows(0).Item("cve291")), "")
                        entidad.AjusteMensual = IIf(IsDBNull(dt.Rows(0).Item("cve292")) <> True, (dt.Rows(0).Item("cve292")), "")
                        entidad.AjusteAnual = IIf(IsDBNull(dt.Rows(0).Item("cve293")) <> True, (dt.Rows(0).Item("cve293")), "")
                        entidad.AjusteIspiAguinaldo = IIf(IsDBNull(dt.Rows(0).Item("cve294")) <> True, (dt.Rows(0).Item("cve294")), "")
                        entidad.SubsNoAcreditable = IIf(IsDBNull(dt.Rows(0).Item("num297")) <> True, (dt.Rows(0).Item("num297")), "")
                        entidad.TipofaltasAguin = IIf(IsDBNull(dt.Rows(0).Item("cve296")) <> True, (dt.Rows(0).Item("cve296")), "")
                        entidad.IncapacidadesAguin = IIf(IsDBNull(dt.Rows(0).Item("cve297")) <> True, (dt.Rows(0).Item("cve297")), "")
                        entidad.DesglosarIMSS = IIf(IsDBNull(dt.Rows(0).Item("cve302")) <> True, (dt.Rows(0).Item("cve302")), "")
                        ' RecorrerFaltas1 to 3 come from num299 to num301, but RecorrerFaltas4
                        ' comes from num298. Insert and Update use the same pairing, so any change
                        ' to one of these mappings has to be made in all three methods.
                        entidad.RecorrerFaltas1 = IIf(IsDBNull(dt.Rows(0).Item("num299")) <> True, (dt.Rows(0).Item("num299")), "")
                        entidad.RecorrerFaltas2 = IIf(IsDBNull(dt.Rows(0).Item("num300")) <> True, (dt.Rows(0).Item("num300")), "")
                        entidad.RecorrerFaltas3 = IIf(IsDBNull(dt.Rows(0).Item("num301")) <> True, (dt.Rows(0).Item("num301")), "")
                        entidad.RecorrerFaltas4 = IIf(IsDBNull(dt.Rows(0).Item("num298")) <> True, (dt.Rows(0).Item("num298")), "")
                        entidad.Desc7DiaConfianza = IIf(IsDBNull(dt.Rows(0).Item("cve303")) <> True, (dt.Rows(0).Item("cve303")), "")
                        entidad.Desc7DiaSindicato = IIf(IsDBNull(dt.Rows(0).Item("cve304")) <> True, (dt.Rows(0).Item("cve304")), "")
                        entidad.PagoConfianza = IIf(IsDBNull(dt.Rows(0).Item("cve305")) <> True, (dt.Rows(0).Item("cve305")), "")
                        entidad.PagoVacaciones = IIf(IsDBNull(dt.Rows(0).Item("cve306")) <> True, (dt.Rows(0).Item("cve306")), "")
                        entidad.PagoBajasPeriodo = IIf(IsDBNull(dt.Rows(0).Item("cve307")) <> True, (dt.Rows(0).Item("cve307")), "")
                        entidad.PagoReingresoPer = IIf(IsDBNull(dt.Rows(0).Item("cve308")) <> True, (dt.Rows(0).Item("cve308")), "")

                    End If
                End If
                ' Reached both when a row was found and when none was, so the return value is
                ' never Nothing on the success path.
                Return entidad
            Catch ex As Exception
                ' The new exception carries only the message text with this label in front; the
                ' original exception object is not attached to it.
                Dim msg As String = String.Format("CLS_PARAMDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


        ''' <summary>
        ''' Writes a new PARAM record from the entity's properties and returns the Integer result of
        ''' Functions.InsertinBook unchanged. The entity's Id is not sent, so the record key is left
        ''' to InsertinBook.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_PARAMInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        ' Built fresh on every call. Each column name here must match the one
                        ' GetEntityObject reads for the same property, or a value saved here will
                        ' come back under a different property.
                        Dim myList As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' Throughout the list, columns whose names start with cve are tagged
                            ' Caracter and those starting with num are tagged Numerico. A new
                            ' column should follow the same pattern so that its tag matches its
                            ' column family.
                            myList.Add(New CLS_FieldValues("cve272", .TipoFaltas, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num284", .AjusteNeto, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num285", .PagoVales, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve275", .ValesEfectivo, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve276", .ValesFiniquito, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num286", .ValesConfianzaM, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num287", .ValesConfianzaPorc, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num288", .ValesSindicatoM, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num289", .ValesSindicatoPorc, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve281", .DescuentoComedor, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve282", .DosPorcSobreNomina, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num290", .PagofondoAhorro, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num291", .PorcFAConfianza, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num292", .PorcFASindicato, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num293", .CuotaSindicalM, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num294", .CuotaSindicalPorc, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num295", .PrimaDominical, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num296", .PremioPuntualidad, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num302", .PremioAsistencia, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve291", .FaltasPremioAsis, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve292", .AjusteMensual, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve293", .AjusteAnual, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve294", .AjusteIspiAguinaldo, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num297", .SubsNoAcreditable, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve296", .TipofaltasAguin, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve297", .IncapacidadesAguin, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve302", .DesglosarIMSS, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num299", .RecorrerFaltas1, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num300", .RecorrerFaltas2, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num301", .RecorrerFaltas3, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num298", .RecorrerFaltas4, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve303", .Desc7DiaConfianza, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve304", .Desc7DiaSindicato, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve305", .PagoConfianza, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve306", .PagoVacaciones, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve307", .PagoBajasPeriodo, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve308", .PagoReingresoPer, ModEnums.FieldType.Caracter))

                        End With
                        ' The third argument is always Nothing in this class. The connection
                        ' string is the same one GetEntityObject reads with, so a record written
                        ' here is read back from the same database.
                        Return Functions.InsertinBook(BookName, myList, Nothing, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Thrown inside the Try, so it is caught by this method's own Catch. The
                    ' caller sees "CLS_PARAMDAL.Insert: No recibí el parámetro de PARAM." instead
                    ' of the bare text.
                    Throw New Exception("No recibí el parámetro de PARAM.")
                End If

            Catch ex As Exception
                ' Every failure, including one raised by InsertinBook, reaches the caller as a
                ' plain Exception with this label in front of the original message.
                Dim msg As String = String.Format("CLS_PARAMDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Rewrites every mapped column of an existing PARAM record and returns the Integer result
        ''' of Functions.UpdateinBook. The entity's Id selects the record, so it must already hold a
        ''' valid key, such as one loaded by GetEntityObject.
        ''' </summary>
        Public Function Update(EntityObject As CLS_PARAMInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim myList As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' Same columns, values and type tags as Insert, in the same order.
                            ' Keep the two lists in step, and in step with GetEntityObject, when
                            ' adding or renaming a column.
                            myList.Add(New CLS_FieldValues("cve272", .TipoFaltas, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num284", .AjusteNeto, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num285", .PagoVales, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve275", .ValesEfectivo, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve276", .ValesFiniquito, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num286", .ValesConfianzaM, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num287", .ValesConfianzaPorc, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num288", .ValesSindicatoM, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num289", .ValesSindicatoPorc, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve281", .DescuentoComedor, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve282", .DosPorcSobreNomina, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num290", .PagofondoAhorro, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num291", .PorcFAConfianza, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num292", .PorcFASindicato, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num293", .CuotaSindicalM, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num294", .CuotaSindicalPorc, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num295", .PrimaDominical, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num296", .PremioPuntualidad, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num302", .PremioAsistencia, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve291", .FaltasPremioAsis, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve292", .AjusteMensual, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve293", .AjusteAnual, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve294", .AjusteIspiAguinaldo, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num297", .SubsNoAcreditable, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve296", .TipofaltasAguin, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve297", .IncapacidadesAguin, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve302", .DesglosarIMSS, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("num299", .RecorrerFaltas1, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num300", .RecorrerFaltas2, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num301", .RecorrerFaltas3, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("num298", .RecorrerFaltas4, ModEnums.FieldType.Numerico))
                            myList.Add(New CLS_FieldValues("cve303", .Desc7DiaConfianza, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve304", .Desc7DiaSindicato, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve305", .PagoConfianza, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve306", .PagoVacaciones, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve307", .PagoBajasPeriodo, ModEnums.FieldType.Caracter))
                            myList.Add(New CLS_FieldValues("cve308", .PagoReingresoPer, ModEnums.FieldType.Caracter))

                        End With
                        ' .Id is taken from EntityObject through the outer With block, so the key
                        ' and the column values always come from the same object.
                        Return Functions.UpdateinBook(BookName, myList, Nothing, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' As in Insert, this is thrown inside the Try and passes through the Catch
                    ' below, so the caller receives it with a label in front of it.
                    Throw New Exception("No recibí el parámetro de PARAM.")
                End If

            Catch ex As Exception
                ' Same wrapping as the other methods: the message is written to the console and a
                ' new Exception is raised with only the message text, so the original exception
                ' type and stack trace do not reach the caller.
                Dim msg As String = String.Format("CLS_PARAMDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
    End Class
End Namespace
