' Los recursos de ReciboNETCore (My.Resources): cada uno es un recurso incrustado
' (carpeta Resources) con el nombre que pide el código. Sólo los que lee el código que se compila.
Imports System.IO
Imports System.Reflection

Namespace My.Resources
    Friend Module Resources

        Private Function Texto(ByVal Nombre As String) As String
            Using Flujo As Stream = GetType(Resources).Assembly.GetManifestResourceStream(Nombre)
                If Flujo Is Nothing Then Throw New Global.System.Resources.MissingManifestResourceException(Nombre)
                Using Lector As New StreamReader(Flujo, Text.Encoding.UTF8)
                    Return Lector.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Script que marca como cancelados los recibos de un mes cuyo UUID está cancelado; CLS_ReciboBAL.UpdateComprobante
        ''' reemplaza en él @YEAR, @MONTH y UuidCancelados.
        ''' </summary>
        Private Function Bytes(ByVal Nombre As String) As Byte()
            Using Flujo As Stream = GetType(Resources).Assembly.GetManifestResourceStream(Nombre)
                If Flujo Is Nothing Then Throw New Global.System.Resources.MissingManifestResourceException(Nombre)
                Using Copia As New MemoryStream
                    Flujo.CopyTo(Copia)
                    Return Copia.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>El ícono de las opciones del menú, del módulo y el fondo de la ventana de ReciboNET.</summary>
        Private Function Imagen() As Global.System.Drawing.Image
            Return Global.System.Drawing.Image.FromStream(New MemoryStream(Bytes("icono.png")))
        End Function

        ''' <summary>Los catálogos del SAT que carga CLS_CatalogosSAT_BAL (una hoja por libro).</summary>
        Friend ReadOnly Property CatalogosSAT() As Byte()
            Get
                Return Bytes("CatalogosSAT.xlsx")
            End Get
        End Property

        Friend ReadOnly Property DropStored_Procedures() As String
            Get
                Return Texto("DropStored_Procedures.sql")
            End Get
        End Property

        Friend ReadOnly Property GetDeducciones() As String
            Get
                Return Texto("GetDeducciones.sql")
            End Get
        End Property

        Friend ReadOnly Property GetPercepciones() As String
            Get
                Return Texto("GetPercepciones.sql")
            End Get
        End Property

        Friend ReadOnly Property GetIncapacidades() As String
            Get
                Return Texto("GetIncapacidades.sql")
            End Get
        End Property

        Friend ReadOnly Property GetHorasExtra() As String
            Get
                Return Texto("GetHorasExtra.sql")
            End Get
        End Property

        Friend ReadOnly Property GetTipoNomina() As String
            Get
                Return Texto("GetTipoNomina.sql")
            End Get
        End Property

        Friend ReadOnly Property USP_RPT_GetConceptos() As String
            Get
                Return Texto("USP_RPT_GetConceptos.sql")
            End Get
        End Property

        Friend ReadOnly Property RPT_USP_GetRecibosTimbrados() As String
            Get
                Return Texto("RPT_USP_GetRecibosTimbrados.sql")
            End Get
        End Property

        ''' <summary>La configuración del PDF de los recibos que la verificación deja en la carpeta eFactTMP.</summary>
        Friend ReadOnly Property facturaPDF() As String
            Get
                Return Texto("facturaPDF.xml")
            End Get
        End Property

        Friend ReadOnly Property ImportRecibos() As Global.System.Drawing.Image
            Get
                Return Imagen()
            End Get
        End Property

        Friend ReadOnly Property Email_Send() As Global.System.Drawing.Image
            Get
                Return Imagen()
            End Get
        End Property

        Friend ReadOnly Property Document_2_Delete() As Global.System.Drawing.Image
            Get
                Return Imagen()
            End Get
        End Property

        Friend ReadOnly Property Document_2_Check() As Global.System.Drawing.Image
            Get
                Return Imagen()
            End Get
        End Property

        Friend ReadOnly Property FondoReciboNet() As Global.System.Drawing.Image
            Get
                Return Imagen()
            End Get
        End Property

        Friend ReadOnly Property recibonet_02() As Global.System.Drawing.Image
            Get
                Return Imagen()
            End Get
        End Property

        Friend ReadOnly Property CANCELACIONRECIBO() As String
            Get
                Return Texto("CANCELACIONRECIBO.sql")
            End Get
        End Property

    End Module
End Namespace
