Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>
    ''' Procedimientos almacenados que guarda el framework (dbPROCEDURES) con sus parámetros
    ''' (dbPROGRAM_PARAMETERS). UpdateBaseStoredProcedure crea en la base el objeto usp_Name que
    ''' llaman los cálculos (p.ej. el cálculo de conceptos de 002).
    ''' </summary>
    Public Class CLS_ProceduresDbBAL

        ''' <summary>El procedimiento por su Id; Nothing si no existe.</summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_ProceduresDbInfo
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, CODE, NAME, DESCRIPTION, STOREDPROCEDURE FROM dbPROCEDURES WHERE ID = @ID", "", "@ID", Id)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_ProceduresDbInfo With {.Id = CInt(dr("ID")), .Code = CLS_Template.Texto(dr("CODE")), .Name = CLS_Template.Texto(dr("NAME")),
                                                  .Description = CLS_Template.Texto(dr("DESCRIPTION")),
                                                  .StoredProcedure = If(IsDBNull(dr("STOREDPROCEDURE")), "", CStr(dr("STOREDPROCEDURE")))}
        End Function

        ''' <summary>Guarda el procedimiento (el del mismo código se reemplaza). Regresa su Id.</summary>
        Public Function Save(ByVal Info As CLS_ProceduresDbInfo) As Integer
            Dim Previo As Object = CLS_Conexion.Escalar("SELECT ID FROM dbPROCEDURES WHERE CODE = @CODE", "", "@CODE", If(Info.Code, "").Trim)
            Dim Nuevo As Boolean = Previo Is Nothing OrElse IsDBNull(Previo)
            Info.Id = If(Nuevo, CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbPROCEDURES", "")), CInt(Previo))
            Dim Parametros As Object() = {"@ID", Info.Id, "@CODE", If(Info.Code, "").Trim, "@NAME", If(Info.Name, "").Trim, "@DESCRIPTION", If(Info.Description, ""),
                                          "@STOREDPROCEDURE", If(Info.StoredProcedure, "")}
            If Nuevo Then
                CLS_Conexion.Ejecutar("INSERT INTO dbPROCEDURES (ID, CODE, NAME, DESCRIPTION, STOREDPROCEDURE) VALUES (@ID, @CODE, @NAME, @DESCRIPTION, @STOREDPROCEDURE)", "", Parametros)
            Else
                CLS_Conexion.Ejecutar("UPDATE dbPROCEDURES SET CODE = @CODE, NAME = @NAME, DESCRIPTION = @DESCRIPTION, STOREDPROCEDURE = @STOREDPROCEDURE WHERE ID = @ID", "", Parametros)
            End If
            Return Info.Id
        End Function

        ''' <summary>Borra el procedimiento, sus parámetros y su procedimiento usp_Name. Regresa cuántos procedimientos borró.</summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Dim Info As CLS_ProceduresDbInfo = GetEntityObjects(Id)
            If Info IsNot Nothing AndAlso NombreValido(Info.Name) Then BorraObjeto(Info.Name)
            Call New CLS_ProgramParametersBAL().DeleteByProcedure(Id)
            Return CLS_Conexion.Ejecutar("DELETE FROM dbPROCEDURES WHERE ID = @ID", "", "@ID", Id)
        End Function

        Private Shared Function NombreValido(ByVal Name As String) As Boolean
            Return Not String.IsNullOrEmpty(Name) AndAlso System.Text.RegularExpressions.Regex.IsMatch("usp_" & Name.Trim, "^[A-Za-z_][A-Za-z0-9_]*$")
        End Function

        ''' <summary>Quita de la base el procedimiento usp_Name si existe (sus parámetros pueden haber cambiado).</summary>
        Private Shared Sub BorraObjeto(ByVal Name As String)
            CLS_Conexion.Ejecutar(String.Format("IF OBJECT_ID(@NOMBRE, 'P') IS NOT NULL DROP PROCEDURE [usp_{0}]", Name.Trim), "", "@NOMBRE", "usp_" & Name.Trim)
        End Sub

        ''' <summary>
        ''' Crea (o reemplaza) en la base del sistema el procedimiento usp_Name con los parámetros guardados
        ''' del procedimiento: los de entrada (ENTRADA) y los de salida (SALIDA, OUTPUT); su cuerpo es el
        ''' T-SQL guardado en StoredProcedure.
        ''' </summary>
        Public Sub UpdateBaseStoredProcedure(ByVal Info As CLS_ProceduresDbInfo)
            If Info Is Nothing OrElse String.IsNullOrEmpty(Info.Name) Then Throw New Exception("UpdateBaseStoredProcedure: el procedimiento no tiene nombre.")
            Dim Nombre As String = "usp_" & Info.Name.Trim
            If Not NombreValido(Info.Name) Then
                Throw New Exception(String.Format("UpdateBaseStoredProcedure: nombre no válido '{0}'.", Nombre))
            End If
            Dim Argumentos As New List(Of String)
            For Each Parametro As CLS_ProgramParametersInfo In New CLS_ProgramParametersBAL().GetEntityObjectsList(Info.Id)
                Dim Argumento As String = Parametro.Name.Trim.TrimStart("@"c)
                If Not System.Text.RegularExpressions.Regex.IsMatch(Argumento, "^[A-Za-z_][A-Za-z0-9_]*$") Then Continue For
                Dim Tipo As String
                Select Case Parametro.FieldType.Trim.ToUpperInvariant
                    Case "NUMERO", "NUMERICO", "IMPORTE", "MONEDA" : Tipo = "float"
                    Case "FECHA" : Tipo = "datetime"
                    Case Else : Tipo = "nvarchar(4000)"
                End Select
                Dim Salida As Boolean = String.Equals(Parametro.Type.Trim, "SALIDA", StringComparison.OrdinalIgnoreCase)
                Argumentos.Add("@" & Argumento & " " & Tipo & If(Salida, " OUTPUT", ""))
            Next
            BorraObjeto(Info.Name)
            CLS_Conexion.Ejecutar(String.Format("CREATE PROCEDURE [{0}] {1}{2}AS{2}{3}", Nombre, String.Join(", ", Argumentos), vbCrLf, Info.StoredProcedure), "")
        End Sub

    End Class

End Namespace
