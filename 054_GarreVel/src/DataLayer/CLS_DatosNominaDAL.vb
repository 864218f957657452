' Reads, inserts and updates one payroll-data record kept in the "Datos de Nomina" book.
' GetEntityObject resolves the book's header table, selects the row by num_doc and copies its
' columns into a CLS_DatosNominaInfo. Insert and Update do the reverse: they turn the same
' properties into a list of column/value/type triples and pass it to the shared book functions.
' The column-to-property mapping appears three times and must stay in step. Every method reports a
' failure by writing a message prefixed with the class and method name to the console, then
' throwing a new exception that carries only that message text.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer

#Region " Class CLS_DatosNominaDAL "
    Public Class CLS_DatosNominaDAL

        ''' <summary>
        ''' Book key that all three methods pass to Functions, both to find the header table and to
        ''' insert or update rows.
        ''' </summary>
        Public Const BookName As String = "Datos de Nomina"
        Public Const SubSetName As String = "SubSet-Datos de Nomina"
        Public Const HeaderTableName As String = "dbENC73"
        Public Const DetailTableName As String = "dbDET73"

#Region " Public Function GetEntityObject(ByVal Id As Integer) As CLS_DatosNominaInfo "
        ''' <summary>
        ''' Returns a new CLS_DatosNominaInfo even when no row matches, so callers get default
        ''' property values rather than Nothing and must check Id or other fields to detect a miss.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_DatosNominaInfo

            Try
                ' The physical table name is looked up from the book name at run time rather than
                ' taken from HeaderTableName.
                Dim TableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so the formatted query always holds a plain number, for
                ' example Id 42 gives "Select * from <table> where num_doc = 42"; only the first
                ' returned row is used below.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)
                Dim NomI As New CLS_DatosNominaInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Each IIf swaps a DBNull column for a default before CType converts it. IIf
                    ' evaluates both branches, which is harmless here because both are plain
                    ' values.
                    NomI.Id = CType(IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc")), Integer)
                    ' The txt, cve and named columns map one-to-one onto properties, and the same
                    ' names and order appear in Insert and Update; renaming a column means
                    ' changing all three places.
                    NomI.RFC = CType(IIf(IsDBNull(dt.Rows(0)("txt123")), "", dt.Rows(0)("txt123")), String)
                    NomI.PromComisiones = CType(IIf(IsDBNull(dt.Rows(0)("txt124")), "", dt.Rows(0)("txt124")), String)
                    NomI.CuentaBancaria = CType(IIf(IsDBNull(dt.Rows(0)("txt125")), "", dt.Rows(0)("txt125")), String)
                    NomI.ControlInterno = CType(IIf(IsDBNull(dt.Rows(0)("txt126")), "", dt.Rows(0)("txt126")), String)
                    NomI.Extra1 = CType(IIf(IsDBNull(dt.Rows(0)("txt127")), "", dt.Rows(0)("txt127")), String)
                    NomI.Extra2 = CType(IIf(IsDBNull(dt.Rows(0)("txt128")), "", dt.Rows(0)("txt128")), String)
                    NomI.Extra3 = CType(IIf(IsDBNull(dt.Rows(0)("txt129")), "", dt.Rows(0)("txt129")), String)
                    NomI.Descanso1 = CType(IIf(IsDBNull(dt.Rows(0)("txt130")), "", dt.Rows(0)("txt130")), String)
                    NomI.Descanso2 = CType(IIf(IsDBNull(dt.Rows(0)("txt131")), "", dt.Rows(0)("txt131")), String)
                    NomI.TipoNomina = CType(IIf(IsDBNull(dt.Rows(0)("cve116")), "", dt.Rows(0)("cve116")), String)
                    NomI.Turno = CType(IIf(IsDBNull(dt.Rows(0)("cve117")), "", dt.Rows(0)("cve117")), String)
                    NomI.TipoPago = CType(IIf(IsDBNull(dt.Rows(0)("cve118")), "", dt.Rows(0)("cve118")), String)
                    NomI.DerechosAPTU = CType(IIf(IsDBNull(dt.Rows(0)("cve119")), "", dt.Rows(0)("cve119")), String)
                    NomI.CuotaSindical = CType(IIf(IsDBNull(dt.Rows(0)("cve120")), "", dt.Rows(0)("cve120")), String)
                    NomI.Banco = CType(IIf(IsDBNull(dt.Rows(0)("banco")), "", dt.Rows(0)("banco")), String)
                    NomI.NumeroTarjeta = CType(IIf(IsDBNull(dt.Rows(0)("numero_tarjeta")), "", dt.Rows(0)("numero_tarjeta")), String)
                    NomI.Clave = CType(IIf(IsDBNull(dt.Rows(0)("CLABE")), "", dt.Rows(0)("CLABE")), String)
                    ' RegimenCont is the only integer property besides Id, so a null column
                    ' becomes 0 instead of an empty string.
                    NomI.RegimenCont = CType(IIf(IsDBNull(dt.Rows(0)("REGIMEN_CONT")), 0, dt.Rows(0)("REGIMEN_CONT")), Integer)
                    NomI.TurnoActual = CType(IIf(IsDBNull(dt.Rows(0)("TURNO_ACTUAL")), "", dt.Rows(0)("TURNO_ACTUAL")), String)
                End If
                Return NomI
            Catch ex As Exception
                ' The caller sees only this prefixed message; the original exception's type and
                ' stack trace are not attached to the new exception.
                Dim msg As String = String.Format("CLS_DatosNominaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region

#Region " Public Function Insert(ByVal EntityObject As CLS_DatosNominaInfo) As Integer "
        ''' <summary>
        ''' Returns whatever Functions.InsertinBook returns for the new record. A Nothing argument
        ''' throws inside the Try, so the caller receives "CLS_DatosNominaDAL.Insert: No recibí el
        ''' parámetro de DatosNomina.".
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_DatosNominaInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    ' Id is not among the fields, so the book functions decide the new record's
                    ' key.
                    Dim fields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The FieldType tag tells the book functions how to treat each value: free
                        ' text (txt columns, bank data, TURNO_ACTUAL), code (cve columns), or list
                        ' (REGIMEN_CONT).
                        fields.Add(New CLS_FieldValues("txt123", .RFC, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt124", .PromComisiones, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt125", .CuentaBancaria, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt126", .ControlInterno, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt127", .Extra1, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt128", .Extra2, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt129", .Extra3, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt130", .Descanso1, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt131", .Descanso2, FieldType.Text))
                        fields.Add(New CLS_FieldValues("cve116", .TipoNomina, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve117", .Turno, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve118", .TipoPago, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve119", .DerechosAPTU, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve120", .CuotaSindical, FieldType.Code))
                        fields.Add(New CLS_FieldValues("banco", .Banco, FieldType.Text))
                        fields.Add(New CLS_FieldValues("numero_tarjeta", .NumeroTarjeta, FieldType.Text))
                        fields.Add(New CLS_FieldValues("CLABE", .Clave, FieldType.Text))
                        fields.Add(New CLS_FieldValues("REGIMEN_CONT", .RegimenCont, FieldType.List))
                        fields.Add(New CLS_FieldValues("TURNO_ACTUAL", .TurnoActual, FieldType.Text))
                    End With
                    ' Nothing is passed for the argument that follows the header fields, so no
                    ' detail rows are written with the header.
                    Return Functions.InsertinBook(BookName, fields, Nothing, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de DatosNomina.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_DatosNominaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Sends the same 19 field triples as Insert, in the same order, so the two lists must be
        ''' edited together.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_DatosNominaInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    Dim fields As New List(Of CLS_FieldValues)
                    With EntityObject
                        fields.Add(New CLS_FieldValues("txt123", .RFC, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt124", .PromComisiones, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt125", .CuentaBancaria, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt126", .ControlInterno, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt127", .Extra1, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt128", .Extra2, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt129", .Extra3, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt130", .Descanso1, FieldType.Text))
                        fields.Add(New CLS_FieldValues("txt131", .Descanso2, FieldType.Text))
                        fields.Add(New CLS_FieldValues("cve116", .TipoNomina, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve117", .Turno, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve118", .TipoPago, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve119", .DerechosAPTU, FieldType.Code))
                        fields.Add(New CLS_FieldValues("cve120", .CuotaSindical, FieldType.Code))
                        fields.Add(New CLS_FieldValues("banco", .Banco, FieldType.Text))
                        fields.Add(New CLS_FieldValues("numero_tarjeta", .NumeroTarjeta, FieldType.Text))
                        fields.Add(New CLS_FieldValues("CLABE", .Clave, FieldType.Text))
                        fields.Add(New CLS_FieldValues("REGIMEN_CONT", .RegimenCont, FieldType.List))
                        fields.Add(New CLS_FieldValues("TURNO_ACTUAL", .TurnoActual, FieldType.Text))
                    End With
                    ' EntityObject.Id selects which record is updated; an entity with Id 0, such
                    ' as one returned by GetEntityObject for a missing row, carries no matching
                    ' key from this class.
                    Return Functions.UpdateinBook(BookName, fields, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de DatosNomina.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_DatosNominaDAL.Insert: {0}", ex.Message)
                ' As in the other methods, the message goes to the console before the exception is
                ' thrown, so a console log keeps a trace even if the caller swallows the
                ' exception.
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region

    End Class
#End Region

End Namespace
