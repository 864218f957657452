' Saves a program-section button as an upsert keyed on configuration, section and prompt. An
' existing match is updated in place and keeps its Id; otherwise a new row gets the next Id. The
' resulting Id is written into the passed info object and also returned.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>Botones de las secciones de programa (dbBUTTONS).</summary>
    Public Class CLS_Button

        ''' <summary>
        ''' Guarda el botón: el de la misma configuración, sección y leyenda se reemplaza, si no se
        ''' agrega. Regresa su Id.
        ''' </summary>
        Public Function Save(ByVal Info As CLS_ButtonInfo) As Integer
            ' Null section and prompt values are compared as "", the same values later written by
            ' the INSERT or UPDATE, so a saved button is found again on the next call.
            Dim Previo As Object = CLS_Conexion.Escalar("SELECT ID FROM dbBUTTONS WHERE ID_CONFIGURACION = @ID_CONFIGURACION AND SECCION = @SECCION AND PROMPT = @PROMPT", "",
                                                        "@ID_CONFIGURACION", Info.IdConfiguracion, "@SECCION", If(Info.ProgramSectionName, ""), "@PROMPT", If(Info.Prompt, ""))
            ' When no row matches, Escalar gives back Nothing or DBNull, and either one means an
            ' insert.
            Dim Nuevo As Boolean = Previo Is Nothing OrElse IsDBNull(Previo)
            ' A new button takes the current maximum Id plus 1 (max 9 gives 10), or 1 on an empty
            ' table.
            Info.Id = If(Nuevo, CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbBUTTONS", "")), CInt(Previo))
            ' ProcessType is stored as its integer value, and null strings are stored as "".
            Dim Parametros As Object() = {"@ID", Info.Id, "@PROGRAMA", If(Info.ProgramName, ""), "@SECCION", If(Info.ProgramSectionName, ""), "@PROMPT", If(Info.Prompt, ""),
                                          "@DESCRIPCION", If(Info.Description, ""), "@TIPO", CInt(Info.ProcessType), "@EXE", If(Info.ExeFullPath, ""),
                                          "@PARAMETROS", If(Info.ExeParameters, ""), "@ID_CONFIGURACION", Info.IdConfiguracion}
            If Nuevo Then
                CLS_Conexion.Ejecutar("INSERT INTO dbBUTTONS (ID, PROGRAMA, SECCION, PROMPT, DESCRIPCION, TIPO, EXE, PARAMETROS, ID_CONFIGURACION) " &
                                      "VALUES (@ID, @PROGRAMA, @SECCION, @PROMPT, @DESCRIPCION, @TIPO, @EXE, @PARAMETROS, @ID_CONFIGURACION)", "", Parametros)
            Else
                ' The UPDATE also rewrites the configuration, section and prompt, with the same
                ' values that matched the row.
                CLS_Conexion.Ejecutar("UPDATE dbBUTTONS SET PROGRAMA = @PROGRAMA, SECCION = @SECCION, PROMPT = @PROMPT, DESCRIPCION = @DESCRIPCION, TIPO = @TIPO, " &
                                      "EXE = @EXE, PARAMETROS = @PARAMETROS, ID_CONFIGURACION = @ID_CONFIGURACION WHERE ID = @ID", "", Parametros)
            End If
            Return Info.Id
        End Function

    End Class

End Namespace
