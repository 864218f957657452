' Builds an SSIS package as XML text, runs it and then deletes it. The package copies the rows of
' SELECT * FROM PUESTO, read through the ODBC data source odbcPROSESO, into
' [base].[dbo].[prosesoPUESTO] on the SQL Server named by servidor. One routine writes the package
' top-down in a single pass: package properties, the two connection managers, an Execute SQL task
' that truncates the destination table, a Data Flow task whose pipeline holds one reader source
' and one OLE DB destination, and a precedence constraint that runs the truncate first. The
' module-level values servidor, usuario and base are spliced into the text as they are at call
' time. Ids, lineageIds, DTSIDs and connection names in the XML point at one another inside the
' same text, so any edit must keep each pair in step.
Imports LORVAVEX.ESPIRIT.INTERFASE
Imports Microsoft.VisualBasic

Namespace ESPIRIT.INTERFASE
Partial Module MOD_DTSX
    ''' <summary>
    ''' Writes C:\&lt;tabla&gt;.dtsx, opens it through the shell, waits for the user to dismiss a
    ''' message box and then deletes the file. tabla only shapes the file name and the message text;
    ''' the query, the destination table and every column are fixed in the strings below. For tabla
    ''' = "PUESTO" the file is C:\PUESTO.dtsx.
    ''' </summary>
    Public Sub PuestosDTSX(ByVal tabla As String)
        ' The writer is created before the Try, so an exception from opening the path goes to the
        ' caller instead of to the message-box handler at the bottom. The String constructor
        ' overwrites an existing file of the same name and writes UTF-8, which matches the XML
        ' declaration that names no encoding.
        Dim DTSX As IO.StreamWriter = New IO.StreamWriter("C:\" + tabla + ".dtsx")
        ' Everything from the first write to the file deletion sits in one Try. Any exception in
        ' that span is shown only as a message box and the sub then returns normally, so a caller
        ' cannot tell a successful run from a failed one.
        Try
            'INICIO EL DOCUMENTO
            DTSX.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1""><DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property><DTS:Property DTS:Name=""VersionComments""></DTS:Property><DTS:Property DTS:Name=""CreatorName"">" + servidor + "\" + usuario + "</DTS:Property><DTS:Property DTS:Name=""CreatorComputerName"">" + servidor + "</DTS:Property><DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 10:26:49 AM</DTS:Property><DTS:Property DTS:Name=""PackageType"">0</DTS:Property><DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property><DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property><DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property><DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property><DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property><DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property><DTS:Property DTS:Name=""VersionGUID"">{98DBBFE7-20B1-41BD-8B48-050DA8483ADF}</DTS:Property><DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property><DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property><DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")
            'SET CONEXION DE ORIGEN
            DTSX.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property><DTS:Property DTS:Name=""DTSID"">{0969C460-02AD-4727-9F68-4CF580150B98}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")
            'SET CONECCION DESTINO
            DTSX.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property><DTS:Property DTS:Name=""DTSID"">{E8E0CD43-D13A-44D3-BF89-BC6241E9F2A6}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""Retain"">0</DTS:Property><DTS:Property DTS:Name=""ConnectionString"">Data Source=" + servidor + ";Initial Catalog=" + base + ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            'SET LOGGING OPTIONS
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions>")
            'SET ESTRUCTURA DE CONTROL DE FLUJO
            DTSX.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            'SET TAREA DDL PREparation SQL
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{BB9A2AF5-75AD-44A3-8580-E1A25C934B3C}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=""{E8E0CD43-D13A-44D3-BF89-BC6241E9F2A6}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" + base + "].[dbo].[prosesoPUESTO]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/></DTS:ObjectData></DTS:Executable>")
            'SET TAREA DE FLUJO
            DTSX.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact""></DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' Second half of the Data Flow task header: its name, its DTSID (the target of the
            ' closing precedence constraint) and the opening pipeline element. A buffer holds at
            ' most 10000 rows and 10485760 bytes, which is 10 × 1024 × 1024, or 10 MB.
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{CEC1938C-21C2-40D0-8524-E3EE13FB0064}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")
            ' Both pipeline components go inside this element, which closes just before the paths
            ' section. Ids are never repeated across the pipeline: the source uses 1–38, and the
            ' destination and the path use 39–74.
            DTSX.WriteLine("<components>")
            'SET EL ORIGEN DE DATOS CON LA QUERY
            DTSX.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            'propiedades
            DTSX.WriteLine("<properties>")
            ' The source query is fixed and is not built from tabla. The nine output columns
            ' declared below describe what this SELECT * returns, and validateExternalMetadata is
            ' True. If the PUESTO table's columns change, the output, error-output and
            ' external-metadata lists here and the destination's lists must all change together.
            DTSX.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM PUESTO</property>")
            ' Binds the generic component class above to the DataReader source adapter, so this
            ' component reads rows through the managed connection rather than OLE DB.
            DTSX.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            'conecciones
            DTSX.WriteLine("<connections>")
            ' connectionManagerID must equal the ObjectName "DataReaderSrc" given to the ODBC
            ' connection manager near the top of the package; that name is how the source reaches
            ' its DSN.
            DTSX.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")
            'salidas
            DTSX.WriteLine("<outputs>")
            ' Output 6 carries the rows that read correctly; the path near the end starts from
            ' this id. Row dispositions are NotUsed at the output level because each column sets
            ' its own.
            DTSX.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' Each source column takes three consecutive ids. n is the output column, and its
            ' lineageId is also n, which the destination input uses to pick it up. n+1 is its twin
            ' in the error output, and n+2 is its external metadata entry. For CLAVE_PUESTO these
            ' are 12, 13 and 14. A conversion or truncation error on any column fails the
            ' component instead of redirecting the row.
            DTSX.WriteLine("<outputColumn id=""12"" name=""CLAVE_PUESTO"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            DTSX.WriteLine("<outputColumn id=""15"" name=""CLAVE_FACTORES"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            DTSX.WriteLine("<outputColumn id=""18"" name=""CLAVE_SG"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            ' DESCRIPCION is a Unicode string of up to 60 characters; this length, its external
            ' metadata entry and the destination entry must stay equal.
            DTSX.WriteLine("<outputColumn id=""21"" name=""DESCRIPCION"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            ' SUELDO is r8, an 8-byte floating-point value, so its length is 0; numeric types
            ' carry no length.
            DTSX.WriteLine("<outputColumn id=""24"" name=""SUELDO"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/>")
            ' PLAZAS is i2, a 2-byte signed integer, so it can only hold -32768 to 32767. A value
            ' outside that range would be a conversion error, and per errorRowDisposition that
            ' fails the component.
            DTSX.WriteLine("<outputColumn id=""27"" name=""PLAZAS"" description="""" lineageId=""27"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""29""/>")
            DTSX.WriteLine("<outputColumn id=""30"" name=""CUENTA"" description="""" lineageId=""30"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""32""/>")
            ' DETALLE and DETALLE2 are the widest columns, at 510 characters each.
            DTSX.WriteLine("<outputColumn id=""33"" name=""DETALLE"" description="""" lineageId=""33"" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""35""/>")
            ' After DETALLE2 the column list ends, and the external metadata block opened here
            ' records the shape the source is expected to return. Each entry's id matches an
            ' externalMetadataColumnId above, for example 38 for DETALLE2.
            DTSX.WriteLine("<outputColumn id=""36"" name=""DETALLE2"" description="""" lineageId=""36"" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""38""/></outputColumns><externalMetadataColumns isUsed=""True"">")
            ' Id 14 is the n+2 slot of CLAVE_PUESTO, output column 12.
            DTSX.WriteLine("<externalMetadataColumn id=""14"" name=""CLAVE_PUESTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_FACTORES"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""20"" name=""CLAVE_SG"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""23"" name=""DESCRIPCION"" description="""" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0""/>")
            ' SUELDO and PLAZAS keep the same r8 and i2 types here as their output columns 24 and
            ' 27.
            DTSX.WriteLine("<externalMetadataColumn id=""26"" name=""SUELDO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""29"" name=""PLAZAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""32"" name=""CUENTA"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""35"" name=""DETALLE"" description="""" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0""/>")
            ' Closes the normal output; the error output follows as its sibling under outputs.
            DTSX.WriteLine("<externalMetadataColumn id=""38"" name=""DETALLE2"" description="""" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></output>")
            'ERROR
            DTSX.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' Error-output columns mirror the nine data columns with the n+1 ids, and their
            ' externalMetadataColumnId is 0, which matches no external metadata id written here.
            ' No path starts at output 8, and every data column fails the component on error, so
            ' no rows are routed here.
            DTSX.WriteLine("<outputColumn id=""13"" name=""CLAVE_PUESTO"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' Column order matches the data output, so the ids run 13, 16, 19 … 37 in step with
            ' 12, 15, 18 … 36.
            DTSX.WriteLine("<outputColumn id=""16"" name=""CLAVE_FACTORES"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""19"" name=""CLAVE_SG"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""22"" name=""DESCRIPCION"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""25"" name=""SUELDO"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""28"" name=""PLAZAS"" description="""" lineageId=""28"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""31"" name=""CUENTA"" description="""" lineageId=""31"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""34"" name=""DETALLE"" description="""" lineageId=""34"" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""37"" name=""DETALLE2"" description="""" lineageId=""37"" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorCode and ErrorColumn, ids 9 and 10, have no matching source column; they are
            ' the extra fields an error output carries, set apart by their specialFlags values.
            DTSX.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' External metadata is marked unused for this output, since its columns describe error
            ' rows and not the source table.
            DTSX.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            DTSX.WriteLine("</outputs>")
            ' Ends the source; everything up to the next closing component tag is the destination,
            ' whose ids start at 39.
            DTSX.WriteLine("</component>")
            'FIN DEL SOURCE --------------------------------------------------------------
            'SET DE TABLA DESTINO OLEDB
            DTSX.WriteLine("<component id=""39"" name=""Destination - prosesoPUESTO"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")
            ' Destination property ids are 40–46 and 48–51; id 47 belongs to the destination's
            ' connection.
            DTSX.WriteLine("<properties>")
            DTSX.WriteLine("<property id=""40"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' The destination table is [base].[dbo].[prosesoPUESTO], the same name the preparation
            ' task truncates. Both strings splice base in the same way, so moving the load to
            ' another table means changing both.
            DTSX.WriteLine("<property id=""41"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" + base + "].[dbo].[prosesoPUESTO]</property>")
            DTSX.WriteLine("<property id=""42"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            ' Left empty; the target is named only through OpenRowset two lines up.
            DTSX.WriteLine("<property id=""43"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")
            ' Code page 1252 applies only when the source gives no code page, and
            ' AlwaysUseDefaultCodePage set to false leaves that choice to the source. Every column
            ' here is wstr with codePage 0, so the character data stays Unicode either way.
            DTSX.WriteLine("<property id=""44"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            DTSX.WriteLine("<property id=""45"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            DTSX.WriteLine("<property id=""46"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            ' With FastLoadKeepIdentity and the next property both false, identity columns in
            ' prosesoPUESTO get values generated at the destination, and source nulls become the
            ' destination's column defaults.
            DTSX.WriteLine("<property id=""48"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            DTSX.WriteLine("<property id=""49"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' TABLOCK takes a table lock for the bulk insert, and CHECK_CONSTRAINTS makes the load
            ' check the table's constraints. With a commit size of 0 on the next line, the whole
            ' load commits once at the end.
            DTSX.WriteLine("<property id=""50"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")
            DTSX.WriteLine("<property id=""51"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")
            DTSX.WriteLine("<connections>")
            ' connectionManagerID must match the ObjectName "DestinationConnectionOLEDB" of the
            ' OLE DB connection manager. That manager's connection string is built from servidor
            ' and base and uses Windows integrated security.
            DTSX.WriteLine("<connection id=""47"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")
            DTSX.WriteLine("<inputs>")
            ' Input 52 is where the path ends. FailComponent on the Insert operation means that a
            ' row the destination cannot insert stops the component rather than going to error
            ' output 53.
            DTSX.WriteLine("<input id=""52"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")
            ' Each input column points back to a source column by lineageId (the n ids 12, 15 …
            ' 36) and forward to a destination metadata entry (56–64). Columns are therefore
            ' mapped by id pairs, and the name is left empty. Here input 66 carries lineage 12,
            ' CLAVE_PUESTO, into external column 56, CLAVE_PUESTO.
            DTSX.WriteLine("<inputColumn id=""66"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""56""/>")
            DTSX.WriteLine("<inputColumn id=""67"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""57""/>")
            DTSX.WriteLine("<inputColumn id=""68"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""58""/>")
            DTSX.WriteLine("<inputColumn id=""69"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""59""/>")
            ' Input 70 maps SUELDO, lineage 24, to external column 60; the type is r8 on both
            ' sides.
            DTSX.WriteLine("<inputColumn id=""70"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""60""/>")
            DTSX.WriteLine("<inputColumn id=""71"" name="""" description="""" lineageId=""27"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""61""/>")
            DTSX.WriteLine("<inputColumn id=""72"" name="""" description="""" lineageId=""30"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""62""/>")
            DTSX.WriteLine("<inputColumn id=""73"" name="""" description="""" lineageId=""33"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""63""/>")
            ' The last mapping, DETALLE2, takes lineage 36 to external column 64. The mapping ids
            ' 66–74 follow the same order as the source columns.
            DTSX.WriteLine("<inputColumn id=""74"" name="""" description="""" lineageId=""36"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""64""/>")
            DTSX.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")
            ' Entries 56–64 describe prosesoPUESTO with the same names, types and lengths as the
            ' source's entries 14–38. A column added on one side needs a matching entry and an
            ' input column here.
            DTSX.WriteLine("<externalMetadataColumn id=""56"" name=""CLAVE_PUESTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""57"" name=""CLAVE_FACTORES"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""58"" name=""CLAVE_SG"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""59"" name=""DESCRIPCION"" description="""" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""60"" name=""SUELDO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""61"" name=""PLAZAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""62"" name=""CUENTA"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""63"" name=""DETALLE"" description="""" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""64"" name=""DETALLE2"" description="""" precision=""0"" scale=""0"" length=""510"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></input>")
            DTSX.WriteLine("</inputs>")
            DTSX.WriteLine("<outputs>")
            ' Error output 53 is synchronous to input 52, sits in exclusion group 1 and carries
            ' only ErrorCode and ErrorColumn. No path leaves it, and the input fails the component
            ' on insert errors, so nothing is redirected to it.
            DTSX.WriteLine("<output id=""53"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""52"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            DTSX.WriteLine("<outputColumn id=""54"" name=""ErrorCode"" description="""" lineageId=""54"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' Ids 54 and 55 use their own values as lineageIds, in the same way as the source's n
            ' ids.
            DTSX.WriteLine("<outputColumn id=""55"" name=""ErrorColumn"" description="""" lineageId=""55"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            DTSX.WriteLine("</outputs>")
            DTSX.WriteLine("</component>")
            'FIN DEL DESTIN--------------------------------------------------------------
            DTSX.WriteLine("</components>")
            'SET DE ORIGEN + DESTINO DE LA INFO (PUNTERO)
            DTSX.WriteLine("<paths>")
            ' The single path 65 joins source output 6 to destination input 52; it is the only
            ' link that carries rows between the two components.
            DTSX.WriteLine("<path id=""65"" name=""DataReader Output"" description="""" startId=""6"" endId=""52""/>")
            ' Closes the pipeline and the Data Flow task but leaves the package root open. The
            ' final Write then adds the precedence constraint between the preparation task's DTSID
            ' (IsFrom -1) and the Data Flow task's DTSID (IsFrom 0), so the truncate runs before
            ' the load. It also adds the package's own name and DTSID and closes the root
            ' Executable.
            DTSX.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")
            'FINALIZA EJECUCION
            DTSX.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=""Value"">0</DTS:Property><DTS:Property DTS:Name=""EvalOp"">2</DTS:Property><DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property><DTS:Property DTS:Name=""Expression""></DTS:Property><DTS:Executable IDREF=""{BB9A2AF5-75AD-44A3-8580-E1A25C934B3C}"" DTS:IsFrom=""-1""/><DTS:Executable IDREF=""{CEC1938C-21C2-40D0-8524-E3EE13FB0064}"" DTS:IsFrom=""0""/><DTS:Property DTS:Name=""ObjectName"">{72698215-B9E1-447A-871E-7CEB0082A895}</DTS:Property><DTS:Property DTS:Name=""DTSID"">{72698215-B9E1-447A-871E-7CEB0082A895}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName""></DTS:Property></DTS:PrecedenceConstraint><DTS:Property DTS:Name=""ObjectName"">prosesoPUESTO</DTS:Property><DTS:Property DTS:Name=""DTSID"">{20416185-6205-458F-A6BB-50F657EC89A2}</DTS:Property><DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property></DTS:Executable>")
            ' Close flushes the buffered text and releases the file; it has to come before
            ' Process.Start so the opened program sees the complete package.
            DTSX.Close()
            'EJECUTANDO EL DTSX
            Process.Start("C:\" + tabla + ".dtsx")
            ' Process.Start hands the path to whatever program Windows associates with .dtsx and
            ' returns without waiting. This modal box is the only wait: the Kill below runs as
            ' soon as the user clicks OK, so the box must stay open until the package run ends.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " + tabla + ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            'SE BORRA EL DTSX DEL DISCO
            Kill("C:\" + tabla + ".dtsx")
        Catch ex As Exception
            ' Shows the method name and the exception message only. The exception is not rethrown,
            ' and this also covers failures from Process.Start and from Kill.
            MessageBox.Show("MOD_DTSX.PuestosDTSX :" + ex.Message)
        End Try
    End Sub
End Module
End Namespace
