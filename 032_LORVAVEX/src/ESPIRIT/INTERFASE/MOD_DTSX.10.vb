' Builds an SSIS package as raw XML text, writes it to a .dtsx file at the root of C:, opens it
' with the program the system associates with that extension, waits on a message box, and then
' deletes the file. The package has two connection managers: an ODBC DSN source, and a SQL Server
' OLE DB destination built from servidor and base. It has two tasks: an Execute SQL task that
' truncates prosesoTRAACUCO, and a data flow that copies five columns from TRAACUCO into that
' table. A precedence constraint orders the truncate before the data flow. Many ids, lineage ids
' and DTSIDs written here are referenced again later in the same text, so changing one means
' changing every place that points to it.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing.Printing
Namespace ESPIRIT.INTERFASE
''' <summary>
''' Holds a single routine that emits one fixed package. Only the output file name varies between
''' calls; the content depends on servidor, usuario and base, which this module reads but never
''' sets.
''' </summary>
Module MOD_DTSX
    ''' <summary>
    ''' tabla only names the file written, opened and deleted. The source table TRAACUCO and the
    ''' destination prosesoTRAACUCO are written literally below, so calling with another name still
    ''' produces the same copy job.
    ''' </summary>
    Public Sub ContratosDTSX(ByVal tabla As String)
        ' The path is the drive root plus tabla plus ".dtsx", so tabla "CONTRATOS" gives
        ' C:\CONTRATOS.dtsx. A StreamWriter built from a path overwrites any existing file of that
        ' name. The writer is created before Try, so an exception while creating the file reaches
        ' the caller and not the Catch below.
        Dim DTSX As New System.IO.StreamWriter("C:\" + tabla + ".dtsx")
        ' The WriteLine calls must run in this exact order, because together they form one XML
        ' document. Elements opened on one line are often closed several lines later.
        Try
            '******************* INICIO******************
            DTSX.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1""><DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property><DTS:Property DTS:Name=""VersionComments""></DTS:Property><DTS:Property DTS:Name=""CreatorName"">" + servidor + "\" + usuario + "</DTS:Property><DTS:Property DTS:Name=""CreatorComputerName"">" + servidor + "</DTS:Property><DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 5:48:37 PM</DTS:Property><DTS:Property DTS:Name=""PackageType"">0</DTS:Property><DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property><DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property><DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property><DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property><DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property><DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property><DTS:Property DTS:Name=""VersionGUID"">{F87198D7-B4D8-4869-9B58-B0439353BB49}</DTS:Property><DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property><DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property><DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")
            ' Source connection manager over ODBC, pointing at the DSN odbcPROSESO. The data
            ' reader source finds it by its ObjectName DataReaderSrc, not by DTSID, so renaming it
            ' also requires changing connectionManagerID further down.
            DTSX.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property><DTS:Property DTS:Name=""DTSID"">{16491DE5-653D-443B-A6B1-8A5533A2CE78}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""ConnectionString"">Dsn=" + "odbcPROSESO;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")
            ' Destination connection manager over OLE DB, using servidor as Data Source, base as
            ' Initial Catalog and integrated Windows security. It is used in two ways: by DTSID
            ' from the Execute SQL task, and by ObjectName DestinationConnectionOLEDB from the
            ' destination component. After it, the line switches to package-level execution
            ' properties.
            DTSX.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property><DTS:Property DTS:Name=""DTSID"">{43B54624-31EC-40A0-A5F5-02C5F9B509CD}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""Retain"">0</DTS:Property><DTS:Property DTS:Name=""ConnectionString"">Data Source=" + servidor + ";Initial Catalog=" + base + ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' Package-level logging options, written before the first task executable begins.
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions>")
            ' Opens the Execute SQL task executable. Its properties continue in the next
            ' WriteLine, which also closes it. FailPackageOnFailure 1 makes a failed truncate fail
            ' the whole package.
            DTSX.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' The truncate uses the destination connection through its DTSID and targets the same
            ' table as OpenRowset in the destination component. Both take the database name from
            ' base, so the two always agree. The encoded newlines (&#xA;) put GO on its own line.
            ' TimeOut 0 sets no limit on the statement.
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{E9F9FCDD-CF96-4659-9F58-872702B12000}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=""{43B54624-31EC-40A0-A5F5-02C5F9B509CD}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" + base + "].[dbo].[prosesoTRAACUCO]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/></DTS:ObjectData></DTS:Executable>")
            ' Opens the data flow task executable. It stays open until the closing tags written
            ' after the paths section. Like the SQL task, a failure here fails the package.
            DTSX.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact""></DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' The DTSID given here is the one the precedence constraint points to as its target.
            ' The pipeline element starts the data flow definition, with buffer defaults of up to
            ' 10000 rows or 10485760 bytes and up to 5 engine threads.
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{F50AC380-B80E-4479-B8BE-ABBC732CD8AA}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")
            ' Two components follow: the source with id 1 and the destination with id 27. The path
            ' section then joins them.
            DTSX.WriteLine("<components>")
            ' Data reader source component, which reads through a .NET provider over the ODBC
            ' connection manager declared at the top.
            DTSX.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            DTSX.WriteLine("<properties>")
            ' Source query. SELECT * returns whatever columns TRAACUCO has. Metadata validation is
            ' on, so the five columns declared below must match what the query returns in name,
            ' type and length.
            DTSX.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM TRAACUCO</property>")
            ' Sets the managed class name that loads the data reader source adapter at run time,
            ' and closes the properties block.
            DTSX.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            DTSX.WriteLine("<connections>")
            ' Connects the component to the ODBC manager by its ObjectName.
            DTSX.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")
            DTSX.WriteLine("<outputs>")
            ' Regular output, id 6. The path later starts from this id. Each outputColumn links to
            ' its externalMetadataColumn through externalMetadataColumnId, for example FECHA_I 12
            ' → 14.
            DTSX.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' Output column lineage ids (12, 15, 18, 21, 24) are the keys the destination inputs
            ' use to pick up these values. For every column, a conversion or truncation error
            ' fails the component rather than redirecting the row.
            DTSX.WriteLine("<outputColumn id=""12"" name=""FECHA_I"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            DTSX.WriteLine("<outputColumn id=""15"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            DTSX.WriteLine("<outputColumn id=""18"" name=""CLAVE_CONTRATO"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            ' DURACION is a two-byte integer. The destination declares the same i2 type for it.
            DTSX.WriteLine("<outputColumn id=""21"" name=""DURACION"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            ' The string lengths (20, 20 and 22) have to be identical here, in the external
            ' metadata below, and in the destination's external metadata. Otherwise validation of
            ' the package will not pass.
            DTSX.WriteLine("<outputColumn id=""24"" name=""INICIAL_SUB"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""22"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/></outputColumns><externalMetadataColumns isUsed=""True"">")
            ' Source external metadata describes the columns expected from the query result. Their
            ' ids are the ones that the output columns above reference.
            DTSX.WriteLine("<externalMetadataColumn id=""14"" name=""FECHA_I"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""20"" name=""CLAVE_CONTRATO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""23"" name=""DURACION"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""26"" name=""INICIAL_SUB"" description="""" precision=""0"" scale=""0"" length=""22"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></output>")
            ' Error output, id 8. Its columns repeat the five data columns with new lineage ids
            ' plus two error columns. No path attaches to it, and its external metadata is marked
            ' unused.
            DTSX.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            DTSX.WriteLine("<outputColumn id=""13"" name=""FECHA_I"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""16"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""19"" name=""CLAVE_CONTRATO"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""22"" name=""DURACION"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""25"" name=""INICIAL_SUB"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""22"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorCode and ErrorColumn are marked by specialFlags 1 and 2 respectively. The
            ' destination's error output uses the same pair.
            DTSX.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            DTSX.WriteLine("</outputs>")
            ' Ends the source component. The destination component follows, with ids starting at
            ' 27.
            DTSX.WriteLine("</component>")
            ' OLE DB destination component that writes into prosesoTRAACUCO through the
            ' destination connection manager.
            DTSX.WriteLine("<component id=""27"" name=""Destination - prosesoTRAACUCO"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")
            DTSX.WriteLine("<properties>")
            ' 0 means the command never times out, as the property's own description states.
            DTSX.WriteLine("<property id=""28"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' Target table. It is built from base exactly the way the truncate statement builds
            ' it, so both act on the same table.
            DTSX.WriteLine("<property id=""29"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" + base + "].[dbo].[prosesoTRAACUCO]</property>")
            ' Left empty because the target comes from OpenRowset directly rather than from a
            ' variable.
            DTSX.WriteLine("<property id=""30"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            DTSX.WriteLine("<property id=""31"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")
            ' Code page 1252 applies only when the source gives no code page.
            ' AlwaysUseDefaultCodePage false keeps it from overriding the source.
            DTSX.WriteLine("<property id=""32"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            DTSX.WriteLine("<property id=""33"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            DTSX.WriteLine("<property id=""34"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            ' With KeepIdentity false, identity columns at the destination generate their own
            ' values. With KeepNulls false on the next line, null inputs receive the column
            ' defaults instead.
            DTSX.WriteLine("<property id=""36"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            DTSX.WriteLine("<property id=""37"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' Fast load takes a table lock and checks constraints during the bulk insert.
            DTSX.WriteLine("<property id=""38"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")
            ' 0 gives one commit at the end of the insertion rather than periodic commits.
            DTSX.WriteLine("<property id=""39"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")
            DTSX.WriteLine("<connections>")
            ' Connects to the OLE DB manager by its ObjectName.
            DTSX.WriteLine("<connection id=""35"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")
            DTSX.WriteLine("<inputs>")
            ' Destination input, id 40, which is the path's end. An insert error fails the
            ' component.
            DTSX.WriteLine("<input id=""40"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")
            ' Each inputColumn maps a source lineage id to a destination column. For example,
            ' lineageId 12 (FECHA_I from the source) goes through inputColumn 50 to
            ' externalMetadataColumn 44, which is also named FECHA_I.
            DTSX.WriteLine("<inputColumn id=""50"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""44""/>")
            DTSX.WriteLine("<inputColumn id=""51"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""45""/>")
            DTSX.WriteLine("<inputColumn id=""52"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""46""/>")
            DTSX.WriteLine("<inputColumn id=""53"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""47""/>")
            DTSX.WriteLine("<inputColumn id=""54"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""48""/>")
            ' Destination external metadata lists the columns of prosesoTRAACUCO. Ids 44 to 48 are
            ' the targets referenced by the input columns above.
            DTSX.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")
            DTSX.WriteLine("<externalMetadataColumn id=""44"" name=""FECHA_I"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""45"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""46"" name=""CLAVE_CONTRATO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""47"" name=""DURACION"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            DTSX.WriteLine("<externalMetadataColumn id=""48"" name=""INICIAL_SUB"" description="""" precision=""0"" scale=""0"" length=""22"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></input>")
            DTSX.WriteLine("</inputs>")
            DTSX.WriteLine("<outputs>")
            ' The destination's error output is synchronous with input 40 and carries only the
            ' error code and column. No path uses it.
            DTSX.WriteLine("<output id=""41"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""40"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            DTSX.WriteLine("<outputColumn id=""42"" name=""ErrorCode"" description="""" lineageId=""42"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            DTSX.WriteLine("<outputColumn id=""43"" name=""ErrorColumn"" description="""" lineageId=""43"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            DTSX.WriteLine("</outputs>")
            DTSX.WriteLine("</component>")
            ' Closes the component list. The single path follows.
            DTSX.WriteLine("</components>")
            DTSX.WriteLine("<paths>")
            ' Joins source output 6 to destination input 40. This is the only data route in the
            ' pipeline.
            DTSX.WriteLine("<path id=""49"" name=""DataReader Output"" description="""" startId=""6"" endId=""40""/>")
            ' Closes the pipeline, its object data and the data flow executable opened earlier.
            DTSX.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")
            ' The precedence constraint runs from the SQL task's DTSID (IsFrom -1) to the data
            ' flow's DTSID (IsFrom 0), which puts the truncate before the load. The remaining
            ' properties name the package prosesoTRAACUCO, and the final closing tag ends the root
            ' element opened on the first write.
            DTSX.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=""Value"">0</DTS:Property><DTS:Property DTS:Name=""EvalOp"">2</DTS:Property><DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property><DTS:Property DTS:Name=""Expression""></DTS:Property><DTS:Executable IDREF=""{E9F9FCDD-CF96-4659-9F58-872702B12000}"" DTS:IsFrom=""-1""/><DTS:Executable IDREF=""{F50AC380-B80E-4479-B8BE-ABBC732CD8AA}"" DTS:IsFrom=""0""/><DTS:Property DTS:Name=""ObjectName"">{E13D8BD5-CB75-43FC-9D15-D13352E20DC2}</DTS:Property><DTS:Property DTS:Name=""DTSID"">{E13D8BD5-CB75-43FC-9D15-D13352E20DC2}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName""></DTS:Property></DTS:PrecedenceConstraint><DTS:Property DTS:Name=""ObjectName"">prosesoTRAACUCO</DTS:Property><DTS:Property DTS:Name=""DTSID"">{DD12C4D0-FD49-41E8-B8AA-7A7FEA5E8A89}</DTS:Property><DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property></DTS:Executable>")
            ' Closing flushes the writer's buffer to disk. The file has to be complete before it
            ' is handed to another program.
            DTSX.Close()
            ' Process.Start with a file path opens it with the registered handler for .dtsx and
            ' returns without waiting for that program to finish.
            Process.Start("C:\" + tabla + ".dtsx")
            ' The message box is modal, so execution stops here until the user clicks OK. The text
            ' asks the user to press the button only after the package run has finished, and that
            ' keeps the file from being deleted while it is in use.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " + tabla + ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Kill deletes the generated file, so nothing is left at the drive root after the run.
            Kill("C:\" + tabla + ".dtsx")
        Catch ex As Exception
            ' Any exception from writing, launching or deleting is shown with the module and
            ' method name in front. The method then returns normally, without passing the error
            ' on.
            MessageBox.Show("MOD_DTSX.ContratosDTSX :" + ex.Message)
        End Try
    End Sub
End Module
End Namespace
