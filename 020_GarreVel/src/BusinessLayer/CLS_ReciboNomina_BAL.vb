' Describes the payroll-receipt book and the saved queries around it, and runs payroll lookups.
' Two book structures, a standard one and an "_INV" one, share a single template made of header
' fields. Three GetOrCreate methods find a saved report by name, create it if it is missing,
' attach its required filter prompts, and return its Id. The remaining methods pass their
' arguments to the NOMINA and ReciboNomina data-access classes. They either return the resulting
' DataTable or push it to a background callback as step events ("Load"/"INIT", then
' "FINISHED"/"LOADDATA", or "ERROR").
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports GarreVel.DataLayer

Namespace BusinessLayer
''' <summary>
''' Holds no state between calls apart from the public Type and CallBack fields. Each method creates
''' its own data-access object, so instances can be reused freely once CallBack is assigned.
''' </summary>
Public Class CLS_ReciboNomina_BAL

	Public Const m_BookDescription As String = ""
	''' <summary>
	''' Stamped on the template of both book structures, so both report the same version.
	''' </summary>
	Public Const TemplateVersion As String = "1.0.0.6"
	''' <summary>
	''' Serves as the book name, its description, and the header table name for the standard book.
	''' The detail table name is derived from it.
	''' </summary>
	Public Const BookName As String = "ReciboNomina"
	''' <summary>
	''' Name, description and header table of the alternate book built by GetBookStructureINV.
	''' </summary>
	Public Const BookNameNORBERIA As String = "ReciboNomina_INV"
	Public Type As String = "TMP"
	''' <summary>
	''' Receives progress events from GetRecibosDuplicados and GetOnlyImpuestos, so it must be
	''' assigned before either of them is called. GetRecibosFecha ignores this field and uses its
	''' own CallBack argument instead.
	''' </summary>
	Public CallBack As CLS_BackgroundCallBack
	''' <summary>
	''' Builds the book metadata and template for the standard book and packs them, with a fixed
	''' descriptive caption, into a CLS_BookStructure for the given module. Returns Nothing only if
	''' an exception is raised and then rethrown, so a normal return always carries a structure.
	''' </summary>
	Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
		Dim BookStr As CLS_BookStructure = Nothing

		Try

			Dim BookInfo As New CLS_BookInfo
			Dim Via As CLS_Template

			With BookInfo
				.Description = BookName
				.Name = BookName
				.ModuleName = AssemblyName
				.HeaderTableName = BookName
				' Appends "Det" with no separator, giving "ReciboNominaDet". The INV book uses
				' "_Det" instead.
				.DetailTableName = String.Format("{0}Det", BookName)
			End With

			Via = New CLS_Template
			With Via
				.Description = BookName
                ' Every call builds a fresh field collection, so the two book structures never
                ' share field objects. If that builder fails internally it returns Nothing, and
                ' Fields is then left empty without any error.
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
			End With

			' The caption argument is identical in both book builders. Only BookInfo tells the
			' standard book and the INV book apart.
			BookStr = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de ABCTrabajadores", Via)
		Catch ex As Exception
			' Prefixes the message with the method name and keeps the original exception as
			' InnerException, so the stack trace is preserved.
			Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
		End Try

		Return BookStr
	End Function
	''' <summary>
	''' Builds the same structure as GetBookStructure under the "ReciboNomina_INV" name. It reuses
	''' the identical field template, so both books carry the same 36 header fields.
	''' </summary>
	Public Function GetBookStructureINV(ByVal AssemblyName As String) As CLS_BookStructure
		Dim BookStr As CLS_BookStructure = Nothing

		Try

			Dim BookInfo As New CLS_BookInfo
			Dim Via As CLS_Template

			With BookInfo
				.Description = BookNameNORBERIA
				.Name = BookNameNORBERIA
				.ModuleName = AssemblyName
				' Formatting with "{0}" yields BookNameNORBERIA unchanged.
				.HeaderTableName = String.Format("{0}", BookNameNORBERIA)
				' Gives "ReciboNomina_INV_Det", which has an underscore before "Det", unlike the
				' standard book's detail table.
				.DetailTableName = String.Format("{0}_Det", BookNameNORBERIA)
			End With

			Via = New CLS_Template
			With Via
				' The template is described with the standard BookName, not BookNameNORBERIA. Only
				' BookInfo carries the INV name.
				.Description = BookName
				.Fields = GetTemplateFieldCollection()
				.Version = TemplateVersion
			End With

			BookStr = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de ABCTrabajadores", Via)
		Catch ex As Exception
			' This uses the same "GetBookStructure:" prefix as the standard builder, so the
			' message alone does not show which builder failed.
			Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
		End Try

		Return BookStr
	End Function
	''' <summary>
	''' Builds, in display order, the 36 header fields ('E' section) shared by both books. All
	''' fields are editable and 112 wide, and they sit in one column at X = 5. Each next field moves
	''' 20 units down and 5 tab stops later. Length caps the input size per field: for example, 10
	''' for codes, 20 for RFCs, and 500 for long text.
	''' </summary>
	Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection

		Try

			Dim TempfieldColl As New CLS_Template_Field_Collection
			Dim TmpField As New CLS_Template_Fields
			' Despite its name, Coord_X holds the running vertical position given to each field's
			' Coord_Y. The local Coord_Y is only the fixed step of 20 added to it after each
			' field.
			Dim Coord_X As Integer = 20
			Dim Coord_Y As Integer = 20
			' NextY is the tab-index step added to eTab after each field. Both running values
			' start at their own step size.
			Dim NextY As Integer = 5
			Dim eTab As Integer = 5

			TmpField = New CLS_Template_Fields
			With TmpField
				' The horizontal position is fixed, and the running value goes into the field's
				' Coord_Y. This stacks the fields in a single column.
				.Coord_X = 5
				.Coord_Y = Coord_X
				.Description = "Version"
				.FieldName = "Version"
				.FieldType = "TEXTO"
				.Length = 10
				.Read_Only = False
				' Every field in this collection is tagged 'E', so the template defines header
				' entries only and no detail columns.
				.SectionType = "E"c
				.TabIndex = eTab
				.Width = 112
			End With
			TempfieldColl.Add(TmpField)

			' Advances the layout after each Add. Trace: Version sits at Y 20 with tab 5, Serie at
			' Y 40 with tab 10, and Folio at Y 60 with tab 15. In general the nth field lands at Y
			' 20n with tab 5n.
			Coord_X += Coord_Y : eTab += NextY
			TmpField = New CLS_Template_Fields
			With TmpField
				.Coord_X = 5
				.Coord_Y = Coord_X
				.Description = "Serie"
				.FieldName = "Serie"
				.FieldType = "TEXTO"
				.Length = 50
				.Read_Only = False
				.SectionType = "E"c
				.TabIndex = eTab
				.Width = 112
			End With
			TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Folio"
                .FieldName = "Folio"
                .FieldType = "TEXTO"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Fecha"
                .FieldName = "Fecha"
                ' FECHA, TEXTO and NUMERO are the type codes used by this template, and they are
                ' the same codes used for report filter prompts below.
                .FieldType = "FECHA"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "UUID"
                .FieldName = "UUID"
                .FieldType = "TEXTO"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "SATSello"
                .FieldName = "SATSello"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "NoCertificado"
                .FieldName = "NoCertificado"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "FechaTimbrado"
                .FieldName = "FechaTimbrado"
                .FieldType = "FECHA"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)


            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Subtotal"
                .FieldName = "Subtotal"
                ' Subtotal, Descuento, Total and TipodeCambio are the only fields typed NUMERO.
                ' Amount-like fields such as ValorUnitario and Importe further down stay TEXTO.
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Descuento"
                .FieldName = "Descuento"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Total"
                .FieldName = "Total"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Moneda"
                .FieldName = "Moneda"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "TipodeCambio"
                .FieldName = "TipodeCambio"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "TipoComprobante"
                .FieldName = "TipoComprobante"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "MetodoPago"
                .FieldName = "MetodoPago"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)


            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "LugarExpedicion"
                .FieldName = "LugarExpedicion"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "TipoRelacion"
                .FieldName = "TipoRelacion"
                .FieldType = "TEXTO"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "CfdiRelacionadoUUID"
                .FieldName = "CfdiRelacionadoUUID"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            ' This entry uses the same FieldName as the 16th field but has length 50 instead of
            ' 500. As the 19th field it is placed at Y 380 with tab 95.
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "LugarExpedicion"
                .FieldName = "LugarExpedicion"
                .FieldType = "TEXTO"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "EmisorRFC"
                .FieldName = "EmisorRFC"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "EmisorRazonSocial"
                .FieldName = "EmisorRazonSocial"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "RegimenFiscal"
                .FieldName = "RegimenFiscal"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "ReceptorRFC"
                .FieldName = "ReceptorRFC"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Nombre"
                .FieldName = "Nombre"
                .FieldType = "TEXTO"
                .Length = 200
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "SNombre"
                .FieldName = "SNombre"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "ApellidoP"
                .FieldName = "ApellidoP"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "ApellidoM"
                .FieldName = "ApellidoM"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "UsoCFDI"
                .FieldName = "UsoCFDI"
                .FieldType = "TEXTO"
                .Length = 50
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "ClaveProdServ"
                .FieldName = "ClaveProdServ"
                .FieldType = "TEXTO"
                .Length = 25
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Cantidad"
                .FieldName = "Cantidad"
                .FieldType = "TEXTO"
                .Length = 25
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "ClaveUnidad"
                .FieldName = "ClaveUnidad"
                .FieldType = "TEXTO"
                .Length = 25
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Descripcion"
                .FieldName = "Descripcion"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "ValorUnitario"
                .FieldName = "ValorUnitario"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)


            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Importe"
                .FieldName = "Importe"
                .FieldType = "TEXTO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)

            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "Cancelado"
                .FieldName = "Cancelado"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)


            Coord_X += Coord_Y : eTab += NextY
            TmpField = New CLS_Template_Fields
            With TmpField
                ' FechaCancelacion is the 36th and last field, so it ends at Y 720 with tab 180.
                ' It is TEXTO, unlike Fecha and FechaTimbrado, which are FECHA.
                .Coord_X = 5
                .Coord_Y = Coord_X
                .Description = "FechaCancelacion"
                .FieldName = "FechaCancelacion"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = eTab
                .Width = 112
            End With
            TempfieldColl.Add(TmpField)


            ' Returning inside the Try means that reaching the end of the method is possible only
            ' through the empty Catch.
            Return TempfieldColl
		Catch ex As Exception
		End Try

		' Any exception while the fields are being built is swallowed and Nothing is returned.
		' Callers then receive a template whose Fields is Nothing rather than an error.
		Return Nothing
    End Function

    ''' <summary>
    ''' Ensures a saved report named "NOMIEXCELRECIBO" exists, with its SQL taken from the
    ''' NOMIEXCEL_RECIBOV2 resource and three required filters: start date, end date and company
    ''' RFC. Returns the report Id when it is known, otherwise the result of Save, and 0 if neither
    ''' is set.
    ''' </summary>
    Public Function GetOrCreateGetGenericGetNominaExcel() As Integer
        Dim rta As Integer = 0
        Dim ObjDal = New CLS_MAESTRA
        Dim Procedimiento As String = My.Resources.NOMIEXCEL_RECIBOV2

        Dim ReportBal = New CLS_ReportBAL
        Dim NombreConsulta As String = "NOMIEXCELRECIBO"
        ' The lookup is by name, so the name string is the key that lets repeated calls find the
        ' same report instead of creating new ones.
        Dim ObjReport As CLS_ReportInfo = ReportBal.GetReport(NombreConsulta)
        If ObjReport Is Nothing OrElse ObjReport.Id <= 0 Then
            ObjReport = New CLS_ReportInfo
            ' Only a report that is not found, or has no positive Id, is marked for saving here.
            ' An existing report is saved again only if its stored ActualizarPorChk flag is
            ' already true.
            ObjReport.ActualizarPorChk = True ''crearlo una sola vez 
        End If
        ' Name, description, type and SQL are overwritten on every call. These changes persist
        ' only when the save below runs.
        ObjReport.Name = NombreConsulta
        ObjReport.Description = "Nomina Excel Recibo"
        ObjReport.ReportType = 1
        ObjReport.SQLStatement = Procedimiento
        ' The filter names must match the parameter names used by the SQL resource. They are
        ' passed to Save alongside the report and are not attached to ObjReport itself.
        Dim Parametros As New List(Of CLS_ReportQuestionInfo)
        Dim ParametroFechaIni As New CLS_ReportQuestionInfo
        With ParametroFechaIni
            .FilterName = "@FECHA_I"
            .FilterPrompt = "Fecha Inicial"
            .FieldType = "FECHA"
            .CompareOperator = "="
            .Obligatorio = True
        End With
        Parametros.Add(ParametroFechaIni)

        Dim ParametroFechaFin As New CLS_ReportQuestionInfo
        With ParametroFechaFin
            .FilterName = "@FECHA_F"
            .FilterPrompt = "Fecha Final"
            .FieldType = "FECHA"
            .CompareOperator = "="
            .Obligatorio = True
        End With
        Parametros.Add(ParametroFechaFin)

        Dim ParametroRFC As New CLS_ReportQuestionInfo
        With ParametroRFC
            .FilterName = "@RFC"
            .FilterPrompt = "RFC de la empresa"
            .FieldType = "TEXTO"
            .CompareOperator = "="
            .Obligatorio = True
        End With
        Parametros.Add(ParametroRFC)

        ' When this is skipped (an existing report whose flag is false), the parameter list built
        ' above is discarded.
        If ObjReport.ActualizarPorChk Then
            rta = ReportBal.Save(ObjReport, Parametros)
        End If
        ' A positive Id on the object overrides the value returned by Save. So an existing report
        ' returns its own Id whether or not it was saved, and a new one returns its Id only if one
        ' has been set on the object by this point.
        If ObjReport.Id > 0 Then
            rta = ObjReport.Id
        End If
        Return rta
    End Function
    ''' <summary>
    ''' Same get-or-create sequence and filters as GetOrCreateGetGenericGetNominaExcel, under its
    ''' own report name and SQL resource. The description text is identical, so the two reports can
    ''' be told apart only by name.
    ''' </summary>
    Public Function GetOrCreateGetGenericGetNominaExcelSAT() As Integer
        Dim rta As Integer = 0
        Dim ObjDal = New CLS_MAESTRA
        Dim Procedimiento As String = My.Resources.NOMIEXCEL_RECIBOV2_SAT

        Dim ReportBal = New CLS_ReportBAL
        ' A distinct name means this report is looked up and stored separately from
        ' "NOMIEXCELRECIBO".
        Dim NombreConsulta As String = "NOMIEXCELRECIBOSAT"
        Dim ObjReport As CLS_ReportInfo = ReportBal.GetReport(NombreConsulta)
        If ObjReport Is Nothing OrElse ObjReport.Id <= 0 Then
            ObjReport = New CLS_ReportInfo
            ObjReport.ActualizarPorChk = True ''crearlo una sola vez 
        End If
        ObjReport.Name = NombreConsulta
        ObjReport.Description = "Nomina Excel Recibo"
        ObjReport.ReportType = 1
        ObjReport.SQLStatement = Procedimiento
        Dim Parametros As New List(Of CLS_ReportQuestionInfo)
        Dim ParametroFechaIni As New CLS_ReportQuestionInfo
        With ParametroFechaIni
            .FilterName = "@FECHA_I"
            .FilterPrompt = "Fecha Inicial"
            .FieldType = "FECHA"
            .CompareOperator = "="
            .Obligatorio = True
        End With
        Parametros.Add(ParametroFechaIni)

        Dim ParametroFechaFin As New CLS_ReportQuestionInfo
        With ParametroFechaFin
            .FilterName = "@FECHA_F"
            .FilterPrompt = "Fecha Final"
            .FieldType = "FECHA"
            .CompareOperator = "="
            .Obligatorio = True
        End With
        Parametros.Add(ParametroFechaFin)

        Dim ParametroRFC As New CLS_ReportQuestionInfo
        With ParametroRFC
            .FilterName = "@RFC"
            .FilterPrompt = "RFC de la empresa"
            .FieldType = "TEXTO"
            .CompareOperator = "="
            .Obligatorio = True
        End With
        Parametros.Add(ParametroRFC)

        If ObjReport.ActualizarPorChk Then
            rta = ReportBal.Save(ObjReport, Parametros)
        End If
        If ObjReport.Id > 0 Then
            rta = ObjReport.Id
        End If
        Return rta
    End Function
    ''' <summary>
    ''' Get-or-create for the "NOMINASIMPORTADAS" report, filtered by numeric month and year rather
    ''' than a date range. Each prompt gets a help list Id from CLS_MesesBAL. Returns the report Id
    ''' under the same rules as the other GetOrCreate methods.
    ''' </summary>
    Public Function GetOrCreateGetNominasImmportadas() As Integer
        Dim sqlMeses As New CLS_MesesBAL
        Dim rta As Integer = 0
        Dim ObjDal = New CLS_MAESTRA
        Dim Procedimiento As String = My.Resources.NOMINASIMPORTADASPORFECHAPAGO

        Dim ReportBal = New CLS_ReportBAL
        Dim NombreConsulta As String = "NOMINASIMPORTADAS"
        Dim ObjReport As CLS_ReportInfo = ReportBal.GetReport(NombreConsulta)
        If ObjReport Is Nothing OrElse ObjReport.Id <= 0 Then
            ObjReport = New CLS_ReportInfo
            ObjReport.ActualizarPorChk = True ''crearlo una sola vez 
        End If
        ObjReport.Name = NombreConsulta
        ObjReport.Description = "RECIBOS DE NOMINA POR FECHA DE PAGO "
        ObjReport.ReportType = 1
        ObjReport.SQLStatement = Procedimiento
        Dim Parametros As New List(Of CLS_ReportQuestionInfo)
        ' The variable names are carried over from the date-range reports, but this prompt is the
        ' numeric @MES filter.
        Dim ParametroFechaIni As New CLS_ReportQuestionInfo
        With ParametroFechaIni
            .FilterName = "@MES"
            .FilterPrompt = "MES"
            .FieldType = "NUMERO"
            .CompareOperator = "="
            .Obligatorio = True
            ' The help Ids are fetched on every call, even when the report already exists and the
            ' save is skipped.
            .HelpId = sqlMeses.GetHelpIdMeses
        End With
        Parametros.Add(ParametroFechaIni)

        Dim ParametroFechaFin As New CLS_ReportQuestionInfo
        With ParametroFechaFin
            .FilterName = "@ANIO"
            .FilterPrompt = "AÑO"
            .FieldType = "NUMERO"
            .CompareOperator = "="
            .Obligatorio = True
            .HelpId = sqlMeses.GetHelpIdAnio
        End With
        Parametros.Add(ParametroFechaFin)

        If ObjReport.ActualizarPorChk Then
            rta = ReportBal.Save(ObjReport, Parametros)
        End If
        If ObjReport.Id > 0 Then
            rta = ObjReport.Id
        End If
        Return rta
    End Function
    ''' <summary>
    ''' Runs the receipt query for a year and month and reports through the CallBack argument, not
    ''' the class field. The Type argument likewise shadows the public Type field inside this
    ''' method. Exceptions are never rethrown; they reach the caller only as an "ERROR" event.
    ''' </summary>
    Public Sub GetRecibosFecha(ByVal CallBack As CLS_BackgroundCallBack,
                               ByVal Anio As Integer,
                               ByVal Mes As Integer,
                               ByVal Type As Integer,
                               ByVal Business As String,
                               ByVal ShowCancel As Boolean,
                               ByVal Origen As Integer)
        Try
            Dim Sql = New CLS_NOMINA_DAL
            ' The "Load" step is fired before the query, so listeners can show progress while the
            ' data-access call blocks.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})
            Dim tbl = Sql.GetRecibosFecha(Anio, Mes, Type, Business, ShowCancel, Origen)
            ' Delivers the result table together with the "FINISHED" step in a single event.
            ' GetOnlyImpuestos instead splits the data and the finish into two events.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = tbl})
        Catch ex As Exception
            ' Only the exception message is forwarded. The exception object and its stack trace
            ' are not passed on.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the stored SAT XML for one UUID. Returns an empty string when no row matches and the
    ''' XmlSat value of the first row otherwise.
    ''' </summary>
    Public Function GetXMLRecibo(ByVal uuID As String,
                                 ByVal Origen As Integer) As String
        Try
            Dim Sql = New CLS_NOMINA_DAL
            ' Wraps the UUID in single quotes and doubles any embedded quote, turning abc'd into
            ' 'abc''d'. A Nothing UUID becomes two quote characters, i.e. a quoted empty value.
            Dim Tb2 = Sql.GetXMLRecibo(String.Format("'{0}'", If(uuID, String.Empty).Replace("'", "''")), Origen)
            ' Returning an empty string when there are no rows spares callers a null check.
            ' GetXMLRecibos returns Nothing in the same case.
            If Tb2.Rows.Count = 0 Then Return String.Empty
            ' CStr throws on a DBNull value. A null XmlSat therefore ends up in the Catch instead
            ' of returning empty.
            Return CStr(Tb2.Rows(0)("XmlSat"))

        Catch ex As Exception
            ' The original exception is not kept as InnerException, and the message prefix names
            ' GetRecibosFecha rather than this method.
            Throw New Exception(String.Format("GetRecibosFecha:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetXMLRecibo for several receipts at once, returning every row instead of one
    ''' XML string.
    ''' </summary>
    Public Function GetXMLRecibos(ByVal uuIDs As String,
                                  ByVal Origen As Integer) As DataTable
        Try
            Dim Sql = New CLS_NOMINA_DAL
            ' The argument is passed through without quoting, so the caller must supply it already
            ' in the quoted form that GetXMLRecibo builds for a single UUID.
            Dim Tb2 = Sql.GetXMLRecibo(uuIDs, Origen)
            ' No matching rows gives Nothing, not an empty table, so callers must check for
            ' Nothing before reading Rows.
            If Tb2.Rows.Count = 0 Then Return Nothing
            Return Tb2
        Catch ex As Exception
            Throw New Exception(String.Format("GetRecibosFecha:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Returns the years available for the given RFC, or Nothing when there are none. A call with
    ''' only an RFC binds to this overload rather than the optional one, because VB prefers the
    ''' candidate that needs no default arguments.
    ''' </summary>
    Public Function GetYearImport(ByVal RFC As String) As DataTable
        Try
            Dim Sql = New CLS_NOMINA_DAL
            Dim Tb2 = Sql.GetYears(RFC)
            If Tb2.Rows.Count = 0 Then Return Nothing
            Return Tb2
        Catch ex As Exception
            Throw New Exception(String.Format("GetYearImport:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Variant that also forwards a type code to GetYears. It is reached only when tIPO is passed
    ''' explicitly, and it shares the Nothing-on-empty rule and the error prefix of the one-argument
    ''' overload.
    ''' </summary>
    Public Function GetYearImport(ByVal RFC As String, Optional tIPO As Integer = 0) As DataTable
        Try
            Dim Sql = New CLS_NOMINA_DAL
            Dim Tb2 = Sql.GetYears(RFC, tIPO)
            If Tb2.Rows.Count = 0 Then Return Nothing
            Return Tb2
        Catch ex As Exception
            Throw New Exception(String.Format("GetYearImport:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Sends a status value for one receipt UUID to the ReciboNomina data layer.
    ''' </summary>
    Public Function EstatusRecibo(ByVal Estatus As String, ByVal UUID As String) As DataTable
        Try
            Dim Sql = New CLS_ReciboNomina_DAL
            ' The function result is never assigned, so a successful call always returns Nothing.
            ' Only the side effect of this DAL call has any effect.
            Sql.EstatusRecibo(Estatus, UUID)

        Catch ex As Exception
            Throw New Exception(String.Format("GetYearImport:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Queries duplicate receipts for a year and company and reports through the class CallBack
    ''' field. If that field is Nothing, the first FireEvent fails and the Catch fails too, so the
    ''' exception escapes to the caller.
    ''' </summary>
    Public Sub GetRecibosDuplicados(ByVal Anio As Integer,
                                   ByVal Business As String,
                                   ByVal ShowCancel As Boolean)
        Try
            Dim Sql = New CLS_NOMINA_DAL
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})
            ' Only the year and company are passed to the query. ShowCancel does not reach the
            ' data layer.
            Dim tbl = Sql.Duplicadosv2(Anio, Business)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = tbl})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try
    End Sub
    ''' <summary>
    ''' Loads only the tax figures for a company, year and month, reported through the class
    ''' CallBack field in three steps: INIT, then LOADDATA with the table, then FINISHED.
    ''' </summary>
    Public Sub GetOnlyImpuestos(ByVal Anio As Integer, ByVal Mes As Integer, ByVal Business As String)
        Try
            Dim Sql = New CLS_NOMINA_DAL
            ' INIT carries both a general and a detail message for the progress display, unlike
            ' the bare "Load" step used elsewhere.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Consultando Recibos", .MssgDet = "Calculando Conceptos"})
            ' The data-access method takes Business first, then Anio and Mes, which is a different
            ' order from this method's own signature.
            Dim tbl = Sql.GetOnlyImpuestos(Business, Anio, Mes)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = tbl})
            ' FINISHED carries no table, so listeners must keep the table received with LOADDATA.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            ' Same error event shape as the other callback methods: the message goes into
            ' MssgError and the exception is not rethrown.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try
    End Sub

End Class
End Namespace
