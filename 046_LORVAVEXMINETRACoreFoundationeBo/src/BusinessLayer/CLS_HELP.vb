' Reads and writes help entries in dbTAB_EST. FindBy turns the set members of a CLS_TabEstInfo
' filter into AND-ed equality conditions. Save inserts with the next TAB_ID when Id is 0 and
' updates by Id otherwise. Both write statements take the single array built by Parametros, so
' they must keep using the same parameter names.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>Ayudas (F4) de los books: dbTAB_EST.</summary>
    Public Class CLS_HELP

        ''' <summary>Ayudas con la descripción (o clave) dada.</summary>
        Public Function FindBy(ByVal Filtro As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            ' "1 = 1" keeps the WHERE valid when no filter member is set, in which case every
            ' entry is returned ordered by TAB_ID.
            Dim Condiciones As New List(Of String) From {"1 = 1"}
            Dim Parametros As New List(Of Object)
            ' Only a positive Id filters; 0 or a negative value is ignored.
            If Filtro.Id > 0 Then Condiciones.Add("TAB_ID = @ID") : Parametros.AddRange({"@ID", Filtro.Id})
            If Not String.IsNullOrEmpty(Filtro.Description) Then Condiciones.Add("DESCRIP = @DESCRIP") : Parametros.AddRange({"@DESCRIP", Filtro.Description})
            If Not String.IsNullOrEmpty(Filtro.Code) Then Condiciones.Add("CLAVE = @CLAVE") : Parametros.AddRange({"@CLAVE", Filtro.Code})
            Dim dt As DataTable = CLS_Conexion.Tabla(String.Format("SELECT TAB_ID, CLAVE, DESCRIP, TABNOM, CAMPO1, CAMPO2, HEADER1, HEADER2, ESTATUS FROM dbTAB_EST WHERE {0} ORDER BY TAB_ID",
                                                                   String.Join(" AND ", Condiciones)), "", Parametros.ToArray())
            Dim Lista As New List(Of CLS_TabEstInfo)
            For Each dr As DataRow In dt.Rows
                ' A NULL ESTATUS is read as 1 before the cast to eStatus.
                Lista.Add(New CLS_TabEstInfo With {
                    .Id = CInt(dr("TAB_ID")), .Code = CLS_Template.Texto(dr("CLAVE")), .Description = CLS_Template.Texto(dr("DESCRIP")),
                    .TableName = CLS_Template.Texto(dr("TABNOM")), .Field1 = CLS_Template.Texto(dr("CAMPO1")), .Field2 = CLS_Template.Texto(dr("CAMPO2")),
                    .Header1 = CLS_Template.Texto(dr("HEADER1")), .Header2 = CLS_Template.Texto(dr("HEADER2")),
                    .Status = CType(If(IsDBNull(dr("ESTATUS")), 1, CInt(dr("ESTATUS"))), CLS_TabEstInfo.eStatus)})
            Next
            Return Lista
        End Function

        ''' <summary>Guarda la ayuda (nueva si Id = 0). Regresa su Id.</summary>
        Public Function Save(ByVal Info As CLS_TabEstInfo) As Integer
            If Info.Id = 0 Then
                ' The new id is MAX(TAB_ID) + 1, or 1 on an empty table. It is assigned before
                ' Parametros is built, so the INSERT receives it.
                Info.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(TAB_ID), 0) + 1 FROM dbTAB_EST", ""))
                CLS_Conexion.Ejecutar("INSERT INTO dbTAB_EST (TAB_ID, CLAVE, DESCRIP, TABNOM, CAMPO1, CAMPO2, HEADER1, HEADER2, ESTATUS) " &
                                      "VALUES (@ID, @CLAVE, @DESCRIP, @TABNOM, @CAMPO1, @CAMPO2, @HEADER1, @HEADER2, @ESTATUS)", "", Parametros(Info))
            Else
                ' An Id with no matching row changes nothing, yet Save still returns that Id.
                CLS_Conexion.Ejecutar("UPDATE dbTAB_EST SET CLAVE = @CLAVE, DESCRIP = @DESCRIP, TABNOM = @TABNOM, CAMPO1 = @CAMPO1, CAMPO2 = @CAMPO2, " &
                                      "HEADER1 = @HEADER1, HEADER2 = @HEADER2, ESTATUS = @ESTATUS WHERE TAB_ID = @ID", "", Parametros(Info))
            End If
            Return Info.Id
        End Function

        Private Shared Function Parametros(ByVal Info As CLS_TabEstInfo) As Object()
            ' Nothing strings are stored as "" rather than NULL, and the status goes in as its
            ' integer value.
            Return {"@ID", Info.Id, "@CLAVE", If(Info.Code, ""), "@DESCRIP", If(Info.Description, ""), "@TABNOM", If(Info.TableName, ""),
                    "@CAMPO1", If(Info.Field1, ""), "@CAMPO2", If(Info.Field2, ""), "@HEADER1", If(Info.Header1, ""), "@HEADER2", If(Info.Header2, ""),
                    "@ESTATUS", CInt(Info.Status)}
        End Function

    End Class

End Namespace
