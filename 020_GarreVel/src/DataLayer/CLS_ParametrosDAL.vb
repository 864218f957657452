' Loads and saves one parameter record kept in the "parametros" book through the eBOOK data-layer
' helpers. GetEntityObject finds the physical header table for the book, selects the row by
' num_doc, and copies its columns into a CLS_ParametrosInfo. Insert and Update turn that object
' back into the same ordered list of column, value and field-type entries and hand it to the book
' helpers with no detail rows. The pairing of cve65 to cve73, Mes_Contable, Incluye_Bajas and
' Incluye_Ingresos with the info properties must match in all three methods, or a saved value will
' come back in the wrong property. Each method catches any failure, writes the message to the
' console and rethrows it with the class and method name in front.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_ParametrosDAL

#Region "Consts"

    ''' <summary>
    ''' The helpers take this book name as their key, and GetEntityObject asks for the physical
    ''' header table by this name when it runs.
    ''' </summary>
    Public Const BookName As String = "parametros"
    Public Const SubSetName As String = "SubSet-parametros"
    Public Const HeaderTableName As String = "dbENC45"
    Public Const DetailTableName As String = "dbDET45"

#End Region


    ''' <summary>
    ''' Only the first returned row is read. If no row matches, the result is a new
    ''' CLS_ParametrosInfo with its default values, not Nothing, so callers cannot tell a missing
    ''' record from an empty one by the return value alone.
    ''' </summary>
    Public Function GetEntityObject(ByVal Num_Doc As Integer) As CLS_ParametrosInfo
        Try
            ' The table name comes from the book definition under the system connection string, so
            ' the query follows whatever table the book is mapped to.
            Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

            ' Num_Doc is an Integer, so it is written into the query as plain digits, for example
            ' 7 gives "where num_doc = 7".
            Dim SQL As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Num_Doc)
            Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(SQL, [GLOBAL].CONFIG.SystemConnectionString)

            Dim x As New CLS_ParametrosInfo

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' A DBNull cell becomes "" before it is assigned. IIf evaluates both branches
                ' before choosing one, so the cell is always read, and reading a DBNull cell does
                ' not throw.
                x.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                x.MesInicial = IIf(IsDBNull(dt.Rows(0)("cve65")), "", dt.Rows(0)("cve65"))
                x.MesFinal = IIf(IsDBNull(dt.Rows(0)("cve66")), "", dt.Rows(0)("cve66"))
                x.AnoInicio = IIf(IsDBNull(dt.Rows(0)("cve67")), "", dt.Rows(0)("cve67"))
                x.AnoFinal = IIf(IsDBNull(dt.Rows(0)("cve68")), "", dt.Rows(0)("cve68"))
                x.BimestreInicial = IIf(IsDBNull(dt.Rows(0)("cve69")), "", dt.Rows(0)("cve69"))
                x.BimestreFinal = IIf(IsDBNull(dt.Rows(0)("cve70")), "", dt.Rows(0)("cve70"))
                x.Especial1 = IIf(IsDBNull(dt.Rows(0)("cve71")), "", dt.Rows(0)("cve71"))
                x.Especial2 = IIf(IsDBNull(dt.Rows(0)("cve72")), "", dt.Rows(0)("cve72"))
                x.MesAcomulacion = IIf(IsDBNull(dt.Rows(0)("cve73")), "", dt.Rows(0)("cve73"))
                ' These last three columns keep their own names and are the ones Insert and Update
                ' send as eFT_TextMemo rather than eFT_String.
                x.Mes_Contable = IIf(IsDBNull(dt.Rows(0)("Mes_Contable")), "", dt.Rows(0)("Mes_Contable"))
                x.Incluye_Bajas = IIf(IsDBNull(dt.Rows(0)("Incluye_Bajas")), "", dt.Rows(0)("Incluye_Bajas"))
                x.Incluye_Ingresos = IIf(IsDBNull(dt.Rows(0)("Incluye_Ingresos")), "", dt.Rows(0)("Incluye_Ingresos"))
            End If

            Return x

        Catch ex As Exception
            ' Only the message goes into the new exception, so the original stack trace and
            ' exception type are not passed on to the caller.
            Dim errorMessage As String = String.Format("CLS_ParametrosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
    End Function

    ''' <summary>
    ''' The method returns whatever InsertinBook returns. Id is not in the field list, so the record
    ''' key is left to the book helper.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ParametrosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    'Obtener valores para crear la primera cabecera
                    Dim HeaderData As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The first nine columns are sent as eFT_String, whatever the property
                        ' types are. This order and these names are the same as in Update and
                        ' GetEntityObject.
                        HeaderData.Add(New CLS_FieldValues("cve65", .MesInicial, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve66", .MesFinal, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve67", .AnoInicio, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve68", .AnoFinal, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve69", .BimestreInicial, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve70", .BimestreFinal, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve71", .Especial1, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve72", .Especial2, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve73", .MesAcomulacion, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("Mes_Contable", .Mes_Contable, ModEnums.FieldType.eFT_TextMemo))
                        HeaderData.Add(New CLS_FieldValues("Incluye_Bajas", .Incluye_Bajas, ModEnums.FieldType.eFT_TextMemo))
                        HeaderData.Add(New CLS_FieldValues("Incluye_Ingresos", .Incluye_Ingresos, ModEnums.FieldType.eFT_TextMemo))
                    End With
                    'Insertar el movimiento
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, HeaderData, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                ' This exception is caught by the handler below, so the caller sees it as
                ' "CLS_ParametrosDAL.Insert: " followed by this text.
                Throw New Exception("No recibí el parámetro de Parametros.")
            End If

        Catch ex As Exception
            Dim errorMessage As String = String.Format("CLS_ParametrosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
    End Function

    ''' <summary>
    ''' This builds the same field list as Insert and calls UpdateinBook, which changes the record
    ''' whose Num_Doc is Id.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ParametrosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    'Obtener valores para crear la primera cabecera
                    Dim HeaderData As New List(Of CLS_FieldValues)
                    With EntityObject
                        HeaderData.Add(New CLS_FieldValues("cve65", .MesInicial, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve66", .MesFinal, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve67", .AnoInicio, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve68", .AnoFinal, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve69", .BimestreInicial, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve70", .BimestreFinal, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve71", .Especial1, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve72", .Especial2, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("cve73", .MesAcomulacion, ModEnums.FieldType.eFT_String))
                        HeaderData.Add(New CLS_FieldValues("Mes_Contable", .Mes_Contable, ModEnums.FieldType.eFT_TextMemo))
                        HeaderData.Add(New CLS_FieldValues("Incluye_Bajas", .Incluye_Bajas, ModEnums.FieldType.eFT_TextMemo))
                        HeaderData.Add(New CLS_FieldValues("Incluye_Ingresos", .Incluye_Ingresos, ModEnums.FieldType.eFT_TextMemo))
                    End With
                    'Actualizar el movimiento
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, HeaderData, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de Parametros.")
            End If

        Catch ex As Exception
            Dim errorMessage As String = String.Format("CLS_ParametrosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        End Try
    End Function

End Class
End Namespace
