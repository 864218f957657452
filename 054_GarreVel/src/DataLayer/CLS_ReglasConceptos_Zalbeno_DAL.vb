' Reads and writes the "Reglas conceptos" book, which is a header row plus its detail rows, and
' maintains the book's tables. GetEntityObject looks up the book's physical header and detail
' table names, reads the header row and every detail row with the matching num_doc, and maps them
' into an info object whose Detalle list holds the detail entries. Insert and Update go the other
' way: they flatten the object into one list of name/value/type triples for the header and one
' such list per detail entry, then pass both to the shared book functions. Record reads and writes
' use the instance connection string, while table-name lookups, truncation and column renaming
' always use the system connection from global configuration.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer


Namespace DataLayer
Public Class CLS_ReglasConceptos_Zalbeno_DAL
    ''' <summary>
    ''' Key used to look up this book's physical table names and to find its folio row in
    ''' DBCONF_BLOQ, so it must match the book's registered description exactly.
    ''' </summary>
    Public Const BookName As String = "Reglas conceptos"
    ''' <summary>
    ''' Evaluates to "SubSet-Reglas conceptos".
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbRulesConcepts"
    ''' <summary>
    ''' AlterColumns renames the columns of the detail table registered for the book it is given.
    ''' </summary>
    Public Const DetailTableName As String = "dbRulesConceptsDet"
    ''' <summary>
    ''' Connection used for record reads and writes; the constructors fill it and the
    ''' ConnectionString property can replace it at any time.
    ''' </summary>
    Private m_ConnectionString As String
    ''' <summary>
    ''' Defaults to the system connection from global configuration.
    ''' </summary>
    Public Sub New()
        m_ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
    End Sub
    ''' <summary>
    ''' Con is an Object that is converted to a string for the blank check, so Nothing, an empty
    ''' string or whitespace all fall back to the system connection; any other value is used as the
    ''' connection string.
    ''' </summary>
    Public Sub New(Con As Object)
        If String.IsNullOrWhiteSpace(Con) Then
            m_ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        Else
            m_ConnectionString = Con
        End If
    End Sub
    ''' <summary>
    ''' Changing this affects only later GetEntityObject, Insert and Update calls; table-name
    ''' lookups, TrucateBook and AlterColumns keep using the system connection.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Always returns a new object, even when no header row matches Id, in which case its header
    ''' fields keep their defaults and only detail rows, if any, are added.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ReglasConceptos_Zalbeno_INFO
        Try
            ' Table names are resolved through the book registry on the system connection, even
            ' though the queries below run on m_ConnectionString.
            Dim Header As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim Det As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim dt As DataTable
            Dim Obj As CLS_ReglasConceptos_Zalbeno_INFO

            ' Id is an Integer formatted straight into the SQL text; for example Id 5 gives
            ' "Select * from <header> where num_doc = 5". Only the first returned row is mapped.
            dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", Header, Id), m_ConnectionString)
            Obj = New CLS_ReglasConceptos_Zalbeno_INFO
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' IIf evaluates both branches, which is harmless here because reading a DBNull
                ' cell does not throw; null text columns become "" and null flag columns become
                ' False.
                Obj.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")) = True, "", dt.Rows(0)("Num_Doc"))
                Obj.CLAVE_CONCEPTO = IIf(IsDBNull(dt.Rows(0)("CLAVE_CONCEPTO")) = True, "", dt.Rows(0)("CLAVE_CONCEPTO"))
                Obj.CONCEPTO = IIf(IsDBNull(dt.Rows(0)("CONCEPTO")) = True, "", dt.Rows(0)("CONCEPTO"))
                Obj.TIPO = IIf(IsDBNull(dt.Rows(0)("TIPO")) = True, "", dt.Rows(0)("TIPO"))
                Obj.EXISTECONCEPTO = IIf(IsDBNull(dt.Rows(0)("EXISTECONCEPTO")) = True, False, dt.Rows(0)("EXISTECONCEPTO"))
                Obj.EXCLUSIVO_TRABAJADOR = IIf(IsDBNull(dt.Rows(0)("EXCLUSIVO_TRABAJADOR")) = True, "", dt.Rows(0)("EXCLUSIVO_TRABAJADOR"))
                Obj.DOBLE_REFERENCIA = IIf(IsDBNull(dt.Rows(0)("DOBLE_REFERENCIA")) = True, "", dt.Rows(0)("DOBLE_REFERENCIA"))
                Obj.CONSERVARTODO = IIf(IsDBNull(dt.Rows(0)("CONSERVARTODO")) = True, False, dt.Rows(0)("CONSERVARTODO"))
                Obj.CATALOGO = IIf(IsDBNull(dt.Rows(0)("CATALOGO")) = True, "", dt.Rows(0)("CATALOGO"))
            End If

            ' The num_doc>0 guard means an Id of 0 or below never returns detail rows, even if
            ' such rows exist.
            dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", Det, Id), m_ConnectionString)
            Dim lista = New List(Of CLS_ReglasConceptos_Zalbeno_Det_INFO)
            Dim o As CLS_ReglasConceptos_Zalbeno_Det_INFO
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Detail columns carry a _DET suffix where they share a name with header columns,
                ' matching the names set up by AlterColumns and written by Insert and Update.
                For Each item As DataRow In dt.Rows
                    o = New CLS_ReglasConceptos_Zalbeno_Det_INFO
                    o.CLAVE_CONCEPTO = IIf(IsDBNull(item("CLAVE_CONCEPTO_DET")) = True, "", item("CLAVE_CONCEPTO_DET"))
                    o.CONCEPTO = IIf(IsDBNull(item("CONCEPTO_DET")) = True, "", item("CONCEPTO_DET"))
                    o.TIPO = IIf(IsDBNull(item("TIPO_DET")) = True, "", item("TIPO_DET"))
                    o.OPERACION = IIf(IsDBNull(item("OPERACION")) = True, False, item("OPERACION"))
                    o.CONSERVAR = IIf(IsDBNull(item("CONSERVAR")) = True, False, item("CONSERVAR"))
                    o.EXISTCONCEPTO = IIf(IsDBNull(item("EXISTCONCEPTO")) = True, False, item("EXISTCONCEPTO"))
                    o.CATALOGO = IIf(IsDBNull(item("CATALOGO_DET")) = True, "", item("CATALOGO_DET"))
                    Obj.Detalle.Add(o)
                Next
            End If
            Return Obj
        Catch ex As Exception
            ' The new exception keeps only the original message, prefixed with a method label, and
            ' the message is also written to the console.
            Dim ms As String = String.Format("ReglasConceptos_DAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ms)
            Throw New Exception(ms)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns for the new record; a Nothing argument is rejected and
    ''' reported through the same wrapped-exception path as other failures.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ReglasConceptos_Zalbeno_INFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                'Preparamos el encabezado 
                Dim Header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                ' Field order and names must match the header table columns; each entry pairs a
                ' column name with its value and the field type used to format it.
                With EntityObject
                    Header.Add(New CLS_FieldValues("CLAVE_CONCEPTO", .CLAVE_CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Int))
                    Header.Add(New CLS_FieldValues("CONCEPTO", .CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                    Header.Add(New CLS_FieldValues("TIPO", .TIPO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                    Header.Add(New CLS_FieldValues("EXISTECONCEPTO", .EXISTECONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                    Header.Add(New CLS_FieldValues("EXCLUSIVO_TRABAJADOR", .EXCLUSIVO_TRABAJADOR, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                    Header.Add(New CLS_FieldValues("DOBLE_REFERENCIA", .DOBLE_REFERENCIA, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                    Header.Add(New CLS_FieldValues("CONSERVARTODO", .CONSERVARTODO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                    Header.Add(New CLS_FieldValues("CATALOGO", .CATALOGO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                End With

                'Preparamos el detalle
                Dim Detail As New List(Of List(Of CLS_FieldValues))
                Dim dt As List(Of CLS_FieldValues)
                ' Each detail entry becomes its own list, so Detail holds one list per row, in the
                ' order of EntityObject.Detalle; an empty Detalle gives an empty Detail list.
                For Each item As CLS_ReglasConceptos_Zalbeno_Det_INFO In EntityObject.Detalle
                    dt = New List(Of CLS_FieldValues)
                    With item
                        dt.Add(New CLS_FieldValues("CLAVE_CONCEPTO_DET", .CLAVE_CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Int))
                        dt.Add(New CLS_FieldValues("CONCEPTO_DET", .CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        dt.Add(New CLS_FieldValues("TIPO_DET", .TIPO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        dt.Add(New CLS_FieldValues("OPERACION", .OPERACION, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                        dt.Add(New CLS_FieldValues("CONSERVAR", .CONSERVAR, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                        dt.Add(New CLS_FieldValues("EXISTCONCEPTO", .EXISTCONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        dt.Add(New CLS_FieldValues("CATALOGO_DET", .CATALOGO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                    End With
                    Detail.Add(dt)
                Next
                ' The book name, not a table name, is passed so the shared function resolves the
                ' tables itself.
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Header, Detail, m_ConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Reglas Conceptos")
            End If
        Catch ex As Exception
            Dim ms As String = String.Format("ReglasConceptos_DAL.Insert: {0}", ex.Message)
            Console.WriteLine(ms)
            Throw New Exception(ms)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail lists as Insert and sends them to UpdateinBook together
    ''' with the record's Id, returning its result.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ReglasConceptos_Zalbeno_INFO) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    'Preparamos el encabezado 
                    Dim Header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    ' This nested With targets the same object as the outer one, so .Id below,
                    ' after it closes, still refers to EntityObject.
                    With EntityObject
                        Header.Add(New CLS_FieldValues("CLAVE_CONCEPTO", .CLAVE_CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Int))
                        Header.Add(New CLS_FieldValues("CONCEPTO", .CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        Header.Add(New CLS_FieldValues("TIPO", .TIPO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        Header.Add(New CLS_FieldValues("EXISTECONCEPTO", .EXISTECONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                        Header.Add(New CLS_FieldValues("EXCLUSIVO_TRABAJADOR", .EXCLUSIVO_TRABAJADOR, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        Header.Add(New CLS_FieldValues("DOBLE_REFERENCIA", .DOBLE_REFERENCIA, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        Header.Add(New CLS_FieldValues("CONSERVARTODO", .CONSERVARTODO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                        Header.Add(New CLS_FieldValues("CATALOGO", .CATALOGO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                    End With

                    'Preparamos el detalle de conceptos
                    Dim Detail As New List(Of List(Of CLS_FieldValues))
                    Dim dt As List(Of CLS_FieldValues)
                    For Each item As CLS_ReglasConceptos_Zalbeno_Det_INFO In EntityObject.Detalle
                        dt = New List(Of CLS_FieldValues)
                        With item
                            dt.Add(New CLS_FieldValues("CLAVE_CONCEPTO_DET", .CLAVE_CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Int))
                            dt.Add(New CLS_FieldValues("CONCEPTO_DET", .CONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                            dt.Add(New CLS_FieldValues("TIPO_DET", .TIPO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                            dt.Add(New CLS_FieldValues("OPERACION", .OPERACION, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                            dt.Add(New CLS_FieldValues("CONSERVAR", .CONSERVAR, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Bool))
                            dt.Add(New CLS_FieldValues("EXISTCONCEPTO", .EXISTCONCEPTO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                            dt.Add(New CLS_FieldValues("CATALOGO_DET", .CATALOGO, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.str))
                        End With
                        Detail.Add(dt)
                    Next
                    ' .Id selects which stored record is replaced by the header and detail lists
                    ' just built.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Header, Detail, .Id, m_ConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de Reglas Conceptos.")
            End If
        Catch ex As Exception
            Dim ms As String = String.Format("ReglasConceptos_DAL.Update: {0}", ex.Message)
            Console.WriteLine(ms)
            Throw New Exception(ms)
        End Try
    End Function
    ''' <summary>
    ''' Empties the book's header and detail tables and resets its folio counter to 1, all in one
    ''' batch on the system connection, ignoring the instance connection string.
    ''' </summary>
    Public Sub TrucateBook()
        Try
            ' CLS_MAESTRA resolves the book's physical table names from its registration.
            Dim PlantDal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }

            ' The three statements are concatenated with separating spaces and sent as one
            ' command, so they run in this order within a single call.
            Dim sql As String = String.Empty
            sql &= String.Format("TRUNCATE TABLE {0} ", PlantDal.GetHeaderTableName(BookName))
            sql &= String.Format("TRUNCATE TABLE {0} ", PlantDal.GetDetailTableName(BookName))

            'Actualizamos el folio que lleva el libro
            sql &= String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", BookName)
            SqlHelper.ExecuteNonQuery(sql, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("TrucateBook:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Returns the detail table name registered for this book, looked up on the system connection.
    ''' </summary>
    Public Function GetNameTableDet() As String
        Try
            Dim dal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }

            Return dal.GetDetailTableName(BookName)
        Catch ex As Exception
            Throw New Exception(String.Format("GetNameTableDet:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the header table name registered for this book, looked up the same way as
    ''' GetNameTableDet.
    ''' </summary>
    Public Function GetNameTableHeader() As String
        Try
            Dim dal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }

            Return dal.GetHeaderTableName(BookName)
        Catch ex As Exception
            Throw New Exception(String.Format("GetNameTableDet:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' The BookName parameter hides the class constant, so the table renamed is the one registered
    ''' for the name passed in. Being Overridable, a derived class can replace the rename script.
    ''' </summary>
    Public Overridable Sub AlterColumns(BookName As String)
        Try
            Dim dal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
                }

            Dim TableName As String = dal.GetDetailTableName(BookName)

            ' An empty lookup result means no table is registered, and the method does nothing.
            If Not String.IsNullOrEmpty(TableName) Then
                ' The rename runs only while the old CLAVE_CONCEPTO column exists, so repeat calls
                ' are harmless: the first call renames all four columns, and a second finds no
                ' CLAVE_CONCEPTO and skips the block.
                SqlHelper.ExecuteNonQuery(String.Format(
                    "IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.Columns WHERE TABLE_NAME = '{0}' AND COLUMN_NAME = 'CLAVE_CONCEPTO')  
                    BEGIN  
                    EXEC sp_RENAME '{0}.CLAVE_CONCEPTO' , 'CLAVE_CONCEPTO_DET', 'COLUMN'
                    EXEC sp_RENAME '{0}.CONCEPTO' , 'CONCEPTO_DET', 'COLUMN'
                    EXEC sp_RENAME '{0}.TIPO' , 'TIPO_DET', 'COLUMN'
                    EXEC sp_RENAME '{0}.CATALOGO' , 'CATALOGO_DET', 'COLUMN' 
                   END ",
            TableName), [GLOBAL].CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            ' Wraps any lookup or SQL failure with the method label.
            Throw New Exception(String.Format("AlterColumns:{0}", ex.Message))

        End Try
    End Sub

End Class
End Namespace
