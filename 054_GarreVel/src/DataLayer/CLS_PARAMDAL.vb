' Reads and writes one record of the "PARAM" book by translating between a CLS_PARAMInfo object
' and the book's columns. GetEntityObject resolves the book's header table, selects the row whose
' num_doc equals the given Id, and copies its columns onto a new object, turning NULLs into "".
' Insert and Update go the other way. They build the same list of column, value and type entries
' from the object's properties and hand it to InsertinBook or UpdateinBook, and Update also passes
' the object's Id. All three methods use the configured system connection string. On failure each
' prints a prefixed message to the console and throws a new Exception with that text.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance fields, only constants, so one instance can serve any number of calls. The
    ''' column-to-property pairs in GetEntityObject, Insert and Update must stay identical, or a
    ''' value written by one method will not come back through another.
    ''' </summary>
    Public Class CLS_PARAMDAL
        ''' <summary>
        ''' BookName is the key given to GetHeaderTableName, InsertinBook and UpdateinBook, so
        ''' changing it points all three methods at a different book at once.
        ''' </summary>
        Public Const BookName As String = "PARAM"
        Public Const SubSetName As String = "SubSet-PARAM"
        Public Const HeaderTableName As String = "dbENC195"
        Public Const DetailTableName As String = "dbDET195"

        ''' <summary>
        ''' Returns a CLS_PARAMInfo filled from the header row whose num_doc equals Id. When no row
        ''' matches, or no table comes back, it returns a freshly constructed object rather than
        ''' Nothing. Callers therefore cannot test for Nothing to detect a missing record and must
        ''' look at the object's properties instead.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_PARAMInfo

            Try
                'Obtener el nombre de las tablas que pertenecen al libro
                Dim tblHeader As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' Because Id is an Integer, the formatted SQL contains only digits and possibly a
                ' minus sign. For Id = 12 and a header table named T, the text becomes "Select *
                ' from T where num_doc = 12".
                Dim DT As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", tblHeader, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim entityObject As New EntityObjects.CLS_PARAMInfo
                ' Only the first row is read. If several rows share the same num_doc, the rest are
                ' ignored.
                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    With entityObject
                        ' The SQL filters on num_doc while this line reads "Num_Doc". DataRow
                        ' lookup by column name falls back to a case-insensitive match, so both
                        ' refer to the same column. A NULL here assigns "" to Id in the same way
                        ' as the other columns.
                        .Id = If(IsDBNull(DT.Rows(0)("Num_Doc")), "", DT.Rows(0)("Num_Doc")) 'El consecutivo interno es unico por libro, y es conveniente que sea un entero
                        ' Every line below follows the same pattern: a NULL column becomes "", and
                        ' any other value is assigned exactly as read. The If result is converted
                        ' to the property's type on assignment. A value the property cannot hold
                        ' raises a conversion error, which the Catch below wraps.
                        .TipoFaltas = If(IsDBNull(DT.Rows(0)("cve272")), "", DT.Rows(0)("cve272"))
                        .AjusteNeto = If(IsDBNull(DT.Rows(0)("num284")), "", DT.Rows(0)("num284"))
                        .PagoVales = If(IsDBNull(DT.Rows(0)("num285")), "", DT.Rows(0)("num285"))
                        .ValesEfectivo = If(IsDBNull(DT.Rows(0)("cve275")), "", DT.Rows(0)("cve275"))
                        .ValesFiniquito = If(IsDBNull(DT.Rows(0)("cve276")), "", DT.Rows(0)("cve276"))
                        .ValesConfianzaM = If(IsDBNull(DT.Rows(0)("num286")), "", DT.Rows(0)("num286"))
                        .ValesConfianzaPorc = If(IsDBNull(DT.Rows(0)("num287")), "", DT.Rows(0)("num287"))
                        .ValesSindicatoM = If(IsDBNull(DT.Rows(0)("num288")), "", DT.Rows(0)("num288"))
                        .ValesSindicatoPorc = If(IsDBNull(DT.Rows(0)("num289")), "", DT.Rows(0)("num289"))
                        .DescuentoComedor = If(IsDBNull(DT.Rows(0)("cve281")), "", DT.Rows(0)("cve281"))
                        .DosPorcSobreNomina = If(IsDBNull(DT.Rows(0)("cve282")), "", DT.Rows(0)("cve282"))
                        .PagofondoAhorro = If(IsDBNull(DT.Rows(0)("num290")), "", DT.Rows(0)("num290"))
                        .PorcFAConfianza = If(IsDBNull(DT.Rows(0)("num291")), "", DT.Rows(0)("num291"))
                        .PorcFASindicato = If(IsDBNull(DT.Rows(0)("num292")), "", DT.Rows(0)("num292"))
                        .CuotaSindicalM = If(IsDBNull(DT.Rows(0)("num293")), "", DT.Rows(0)("num293"))
                        .CuotaSindicalPorc = If(IsDBNull(DT.Rows(0)("num294")), "", DT.Rows(0)("num294"))
                        .PrimaDominical = If(IsDBNull(DT.Rows(0)("num295")), "", DT.Rows(0)("num295"))
                        .PremioPuntualidad = If(IsDBNull(DT.Rows(0)("num296")), "", DT.Rows(0)("num296"))
                        ' PremioAsistencia reads num302, placed between num296 and cve291 rather
                        ' than in numeric order. Insert and Update use the same placement.
                        .PremioAsistencia = If(IsDBNull(DT.Rows(0)("num302")), "", DT.Rows(0)("num302"))
                        .FaltasPremioAsis = If(IsDBNull(DT.Rows(0)("cve291")), "", DT.Rows(0)("cve291"))
                        .AjusteMensual = If(IsDBNull(DT.Rows(0)("cve292")), "", DT.Rows(0)("cve292"))
                        .AjusteAnual = If(IsDBNull(DT.Rows(0)("cve293")), "", DT.Rows(0)("cve293"))
                        .AjusteIspiAguinaldo = If(IsDBNull(DT.Rows(0)("cve294")), "", DT.Rows(0)("cve294"))
                        .SubsNoAcreditable = If(IsDBNull(DT.Rows(0)("num297")), "", DT.Rows(0)("num297"))
                        .TipofaltasAguin = If(IsDBNull(DT.Rows(0)("cve296")), "", DT.Rows(0)("cve296"))
                        .IncapacidadesAguin = If(IsDBNull(DT.Rows(0)("cve297")), "", DT.Rows(0)("cve297"))
                        ' cve302 and num302 are separate columns because the prefix is part of the
                        ' name, so DesglosarIMSS and PremioAsistencia never read the same value.
                        .DesglosarIMSS = If(IsDBNull(DT.Rows(0)("cve302")), "", DT.Rows(0)("cve302"))
                        ' RecorrerFaltas1 to RecorrerFaltas3 come from num299 to num301, while
                        ' RecorrerFaltas4 comes from num298. The property numbering does not
                        ' follow the column numbering, and Insert and Update keep this same
                        ' mapping.
                        .RecorrerFaltas1 = If(IsDBNull(DT.Rows(0)("num299")), "", DT.Rows(0)("num299"))
                        .RecorrerFaltas2 = If(IsDBNull(DT.Rows(0)("num300")), "", DT.Rows(0)("num300"))
                        .RecorrerFaltas3 = If(IsDBNull(DT.Rows(0)("num301")), "", DT.Rows(0)("num301"))
                        .RecorrerFaltas4 = If(IsDBNull(DT.Rows(0)("num298")), "", DT.Rows(0)("num298"))
                        .Desc7DiaConfianza = If(IsDBNull(DT.Rows(0)("cve303")), "", DT.Rows(0)("cve303"))
                        .Desc7DiaSindicato = If(IsDBNull(DT.Rows(0)("cve304")), "", DT.Rows(0)("cve304"))
                        .PagoConfianza = If(IsDBNull(DT.Rows(0)("cve305")), "", DT.Rows(0)("cve305"))
                        .PagoVacaciones = If(IsDBNull(DT.Rows(0)("cve306")), "", DT.Rows(0)("cve306"))
                        .PagoBajasPeriodo = If(IsDBNull(DT.Rows(0)("cve307")), "", DT.Rows(0)("cve307"))
                        .PagoReingresoPer = If(IsDBNull(DT.Rows(0)("cve308")), "", DT.Rows(0)("cve308"))
                    End With
                End If
                ' Reached both when the first row was copied and when no row was found, in which
                ' case the object keeps whatever its constructor set.
                Return entityObject

            Catch ex As Exception
                ' A failure in the table lookup, the query or any conversion above becomes a
                ' message prefixed with "CLS_PARAMDAL.GetEntityObject: " and followed by the
                ' original text.
                Dim msg As String = String.Format("CLS_PARAMDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                ' The new Exception carries only the message text, and the caught exception is not
                ' attached to it. Callers therefore see a plain Exception whatever the underlying
                ' error type was.
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds one CLS_FieldValues per persisted property and returns the Integer that
        ''' InsertinBook gives back. EntityObject.Id is not read and does not appear in the field
        ''' list, so any Id already set on the object plays no part in the insert.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EntityObjects.CLS_PARAMInfo) As Integer
            ' The Nothing check sits inside the Try, so a missing argument reaches the caller as
            ' "CLS_PARAMDAL.Insert: No recibí el parámetro de PARAM." rather than as the bare
            ' text.
            Try
                'Verificación de la entrada
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de PARAM.")

                'Crear la lista de parámetros
                Dim Fields As New List(Of Common.DataLayer.CLS_FieldValues)
                ' Each entry pairs a column name, the property's value and a field type. Columns
                ' whose names start with "cve" are tagged FLD_DICTIONARY, and those starting with
                ' "num" are tagged FLD_AMMOUNT. The order matches the order in which
                ' GetEntityObject reads the same columns.
                With EntityObject
                    ' TipoFaltas goes to cve272, the column GetEntityObject reads it from. A
                    ' property's column must be the same in the read and in both writes.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve272", .TipoFaltas, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    ' The num columns read back by GetEntityObject are all passed here as
                    ' FLD_AMMOUNT, including the ones whose property names end in Porc.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num284", .AjusteNeto, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num285", .PagoVales, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve275", .ValesEfectivo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve276", .ValesFiniquito, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num286", .ValesConfianzaM, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num287", .ValesConfianzaPorc, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num288", .ValesSindicatoM, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num289", .ValesSindicatoPorc, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve281", .DescuentoComedor, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve282", .DosPorcSobreNomina, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num290", .PagofondoAhorro, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num291", .PorcFAConfianza, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num292", .PorcFASindicato, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num293", .CuotaSindicalM, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num294", .CuotaSindicalPorc, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num295", .PrimaDominical, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num296", .PremioPuntualidad, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    ' PremioAsistencia is written to num302 in the same out-of-numeric-order
                    ' position it holds in GetEntityObject.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num302", .PremioAsistencia, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve291", .FaltasPremioAsis, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve292", .AjusteMensual, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve293", .AjusteAnual, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve294", .AjusteIspiAguinaldo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num297", .SubsNoAcreditable, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve296", .TipofaltasAguin, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve297", .IncapacidadesAguin, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve302", .DesglosarIMSS, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    ' RecorrerFaltas1 to RecorrerFaltas3 go to num299 to num301 and
                    ' RecorrerFaltas4 goes to num298, which mirrors the read mapping.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num299", .RecorrerFaltas1, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num300", .RecorrerFaltas2, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num301", .RecorrerFaltas3, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    ' RecorrerFaltas4 is the only one of the four whose column, num298, sorts
                    ' before the other three.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num298", .RecorrerFaltas4, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve303", .Desc7DiaConfianza, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve304", .Desc7DiaSindicato, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve305", .PagoConfianza, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve306", .PagoVacaciones, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve307", .PagoBajasPeriodo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    ' Insert ends with cve308. Any new column added here must also be added to
                    ' Update's list and read back in GetEntityObject.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve308", .PagoReingresoPer, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                End With

                ' Only the book name, the field list, Nothing and the connection string are
                ' passed, and no table name is given. The helper's result is returned without
                ' being checked here.
                Dim NewIdTable = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Fields, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' The Integer returned here is whatever InsertinBook produced for this write.
                Return NewIdTable
            Catch ex As Exception
                ' Uses the same wrapping as GetEntityObject but with the "CLS_PARAMDAL.Insert"
                ' prefix, so a database error surfaces as that prefix followed by the original
                ' message.
                Dim msg As String = String.Format("CLS_PARAMDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Takes the same input as Insert and writes it into the record that Id names. It rejects
        ''' Nothing with the same message, and its errors carry the "CLS_PARAMDAL.Insert" prefix as well.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EntityObjects.CLS_PARAMInfo) As Integer
            Try
                'Verificación de la entrada
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de PARAM.")

                'Crear la lista de parámetros
                Dim Fields As New List(Of Common.DataLayer.CLS_FieldValues)
                ' This list must match Insert's entry for entry. A column added to Insert only
                ' would never be passed to UpdateinBook, so its stored value would not change on
                ' update.
                With EntityObject
                    ' TipoFaltas goes to cve272 here as well, tagged FLD_DICTIONARY exactly as in
                    ' Insert.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve272", .TipoFaltas, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num284", .AjusteNeto, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num285", .PagoVales, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve275", .ValesEfectivo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve276", .ValesFiniquito, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num286", .ValesConfianzaM, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num287", .ValesConfianzaPorc, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num288", .ValesSindicatoM, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num289", .ValesSindicatoPorc, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve281", .DescuentoComedor, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve282", .DosPorcSobreNomina, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num290", .PagofondoAhorro, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num291", .PorcFAConfianza, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num292", .PorcFASindicato, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num293", .CuotaSindicalM, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num294", .CuotaSindicalPorc, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num295", .PrimaDominical, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num296", .PremioPuntualidad, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    ' PremioAsistencia writes num302 in the same position it holds in Insert and
                    ' in the read.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num302", .PremioAsistencia, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve291", .FaltasPremioAsis, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve292", .AjusteMensual, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve293", .AjusteAnual, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve294", .AjusteIspiAguinaldo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num297", .SubsNoAcreditable, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve296", .TipofaltasAguin, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve297", .IncapacidadesAguin, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve302", .DesglosarIMSS, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num299", .RecorrerFaltas1, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num300", .RecorrerFaltas2, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num301", .RecorrerFaltas3, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    ' RecorrerFaltas4 is written to num298 here as in Insert, which keeps the
                    ' update consistent with what GetEntityObject reads back.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("num298", .RecorrerFaltas4, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_AMMOUNT))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve303", .Desc7DiaConfianza, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve304", .Desc7DiaSindicato, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve305", .PagoConfianza, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve306", .PagoVacaciones, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve307", .PagoBajasPeriodo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                    ' Update's list ends with cve308, just as Insert's does. Compare the two lists
                    ' whenever a column changes.
                    Fields.Add(New Common.DataLayer.CLS_FieldValues("cve308", .PagoReingresoPer, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.FLD_DICTIONARY))
                End With

                ' Update passes UpdateinBook what Insert passes, for the record that the Id of
                ' EntityObject names. The value returned is whatever UpdateinBook reports for
                ' that write.
                Dim NewIdTable = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Fields, Nothing, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' The same local name used in Insert holds UpdateinBook's result, which is
                ' returned as it is.
                Return NewIdTable
            Catch ex As Exception
                ' Any failure, including a rejected Nothing argument or an error from
                ' UpdateinBook, is printed to the console with this prefix before being rethrown.
                Dim msg As String = String.Format("CLS_PARAMDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                ' As in the other methods, only the message text travels with the new Exception.
                ' The caught exception's type and stack trace are not passed on to the caller.
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
