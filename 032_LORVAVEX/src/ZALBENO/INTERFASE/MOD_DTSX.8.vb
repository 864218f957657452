' Builds a SQL Server Integration Services package as XML text, writes it to C:\ under the name
' passed in, opens it with whatever program the system associates with .dtsx files, waits for the
' user to confirm, then deletes it. The package holds an ODBC source connection and an OLE DB
' destination connection. It runs an Execute SQL task that empties prosesoTRABESCO, and then a
' data flow that copies two columns from TRABESCO into that table. The written pieces refer to
' each other only through literal strings that must stay in step: connection ObjectNames and
' DTSIDs, component lineage and metadata ids, and the task DTSIDs in the precedence constraint.
' The server, user and database come from servidor, usuario and base.
Imports System.IO

Namespace ZALBENO.INTERFASE
Partial Module MOD_DTSX

    ''' <summary>
    ''' The tabla argument only names the file; the query, the target table and every column are
    ''' fixed, so any tabla value produces the same package. The file path is built three times from
    ''' the same expression, and all three must stay identical.
    ''' </summary>
    Public Sub EscolaridadDTSX(ByVal tabla As String)
        ' The writer is created before Try, so a failure to create the file (an invalid name, or
        ' no rights on C:\) reaches the caller instead of the message box below. This constructor
        ' overwrites an existing file and writes UTF-8, which matches an XML declaration that
        ' names no encoding.
        Dim writer As StreamWriter = New StreamWriter("C:\" & tabla & ".dtsx")
        Try 'Prosesos
            writer.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1""><DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property><DTS:Property DTS:Name=""VersionComments""></DTS:Property><DTS:Property DTS:Name=""CreatorName"">" & servidor & "\" & usuario & "</DTS:Property><DTS:Property DTS:Name=""CreatorComputerName"">" & servidor & "</DTS:Property><DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 5:50:58 PM</DTS:Property><DTS:Property DTS:Name=""PackageType"">0</DTS:Property><DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property><DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property><DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property><DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property><DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property><DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property><DTS:Property DTS:Name=""VersionGUID"">{FE067CFF-2165-4CF3-A2F6-120517DBBF64}</DTS:Property><DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property><DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property><DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")
            ' The destination connection is looked up by its DTSID, but this source connection is
            ' referenced by ObjectName DataReaderSrc from the source component's connection. It
            ' opens through the managed ODBC provider with DSN odbcPROSESO, so that DSN must exist
            ' on the machine that runs the package.
            writer.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property><DTS:Property DTS:Name=""DTSID"">{EC9D4715-BFFB-4BE1-AC41-931B075DE7AB}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")
            ' Connects to database base on servidor with Windows integrated security. Its
            ' ObjectName is referenced by the destination component, and its DTSID is referenced
            ' by the SQL task. After the connection managers, this line continues with the
            ' package-level execution properties.
            writer.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property><DTS:Property DTS:Name=""DTSID"">{7341AFB4-1358-4CB2-ADF2-3358FA184255}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""Retain"">0</DTS:Property><DTS:Property DTS:Name=""ConnectionString"">Data Source=" & servidor & ";Initial Catalog=" & base & ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' Package-level logging block; each task repeats the same block inside itself.
            writer.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions>")
            ' Opens the Execute SQL task. FailPackageOnFailure is set to 1 here and on the data
            ' flow, so a failure in either task stops the package instead of letting the next step
            ' run.
            writer.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' SQLTask:Connection must equal the DTSID of DestinationConnectionOLEDB. The newlines
            ' in the statement are written as &#xA;, because a literal line break inside an XML
            ' attribute is read back as a space, which would join the statement and GO on one
            ' line. This task's DTSID is the one referenced first in the precedence constraint.
            writer.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{80BB4CC4-1EED-4257-9EFE-83A929E89554}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=""{7341AFB4-1358-4CB2-ADF2-3358FA184255}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" & base & "].[dbo].[prosesoTRABESCO]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/></DTS:ObjectData></DTS:Executable>")
            ' Opens the second executable, the data flow task. Its execution properties are the
            ' same as the SQL task's.
            writer.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact""></DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' The DTSID written here is the target end of the precedence constraint written at the
            ' end, so changing one means changing the other. The pipeline buffers hold at most
            ' 10000 rows or 10485760 bytes (10 × 1024 × 1024), whichever limit is reached first.
            writer.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{C8FB7961-ADAA-4AC3-9CA2-6C02A64E801E}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")

            ' Inside the pipeline, components, properties, connections, inputs, outputs, columns
            ' and the path all share one id numbering. The numbers used here run up to 39, so a
            ' new element needs a number that no other element in the pipeline uses.
            writer.WriteLine("<components>")

            'Fuente

            writer.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            writer.WriteLine("<properties>")
            ' The query returns every column of TRABESCO, but only CLAVE_ESCOLARIDAD and
            ' CLAVE_TRABAJADOR are declared below. The result set must match these declared
            ' columns, because the component validates against its external metadata.
            writer.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM TRABESCO</property>")
            ' This type name is what makes the generic managed component act as the DataReader
            ' source adapter; componentClassID alone does not choose the adapter.
            writer.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            writer.WriteLine("<connections>")
            ' connectionManagerID must equal the ObjectName of the first connection manager
            ' exactly.
            writer.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")
            writer.WriteLine("<outputs>")
            ' Output 6 is the regular output, and the path's startId points at it. Renumbering
            ' this output means updating the path as well.
            writer.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' The lineageId (12) is what the destination input uses to pick this column.
            ' externalMetadataColumnId 14 ties it to the external column of the same name. A
            ' conversion error or truncation fails the component instead of redirecting the row.
            writer.WriteLine("<outputColumn id=""12"" name=""CLAVE_ESCOLARIDAD"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            ' Same pattern for the second key: lineage 15, linked to external column 17, Unicode
            ' string of length 20.
            writer.WriteLine("<outputColumn id=""15"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/></outputColumns><externalMetadataColumns isUsed=""True"">")
            ' The external metadata describes the source as declared: a Unicode string of length
            ' 20. A longer value in TRABESCO hits the truncation rule on the output column and
            ' fails the component.
            writer.WriteLine("<externalMetadataColumn id=""14"" name=""CLAVE_ESCOLARIDAD"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            ' Closes the external metadata and the regular output.
            writer.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></output>")

            ' Error output 8 repeats the two data columns under their own lineage ids (13, 16) and
            ' adds ErrorCode and ErrorColumn. No path leaves from it, and the data columns already
            ' fail the component on error, so no rows reach it.
            writer.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            writer.WriteLine("<outputColumn id=""13"" name=""CLAVE_ESCOLARIDAD"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            writer.WriteLine("<outputColumn id=""16"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorCode and ErrorColumn have no external metadata (id 0); the runtime fills them
            ' per failed row, and specialFlags tells them apart from the data columns.
            writer.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            writer.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            writer.WriteLine("</outputs>")
            ' Ends the source component. The destination component that follows is numbered from
            ' 18, after the highest id used in the source.
            writer.WriteLine("</component>")

            'Destino
            writer.WriteLine("<component id=""18"" name=""Destination - prosesoTRABESCO"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")
            writer.WriteLine("<properties>")
            writer.WriteLine("<property id=""19"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' The target table is built from base in the same way as the TRUNCATE statement. If
            ' one changes, the other must change too, or rows would load into a table that was not
            ' emptied.
            writer.WriteLine("<property id=""20"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" & base & "].[dbo].[prosesoTRABESCO]</property>")
            writer.WriteLine("<property id=""21"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            writer.WriteLine("<property id=""22"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")
            writer.WriteLine("<property id=""23"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            writer.WriteLine("<property id=""24"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            writer.WriteLine("<property id=""25"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            writer.WriteLine("<property id=""27"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            writer.WriteLine("<property id=""28"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' TABLOCK takes a table lock for the bulk load, and CHECK_CONSTRAINTS keeps constraint
            ' checking on during it; both apply only under fast load.
            writer.WriteLine("<property id=""29"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")
            ' With a commit size of 0, all inserted rows are committed once, at the end of the
            ' load.
            writer.WriteLine("<property id=""30"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")
            writer.WriteLine("<connections>")
            ' connectionManagerID must equal the ObjectName of the second connection manager
            ' exactly.
            writer.WriteLine("<connection id=""26"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")
            writer.WriteLine("<inputs>")
            ' Input 31 is the endpoint of the only path. An insert error fails the component, so
            ' the destination's error output never receives rows.
            writer.WriteLine("<input id=""31"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")
            ' Maps by lineage, not by name (the name is empty). Lineage 12, the source's
            ' CLAVE_ESCOLARIDAD, goes to external column 35, the table's CLAVE_ESCOLARIDAD.
            writer.WriteLine("<inputColumn id=""38"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""35""/>")
            ' Likewise, lineage 15 (CLAVE_TRABAJADOR from the source) goes to external column 36
            ' (CLAVE_TRABAJADOR in prosesoTRABESCO). Only these two columns are loaded; any other
            ' columns of the table get their defaults or null.
            writer.WriteLine("<inputColumn id=""39"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""36""/>")
            writer.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")
            ' The destination's external metadata must match the real columns of prosesoTRABESCO,
            ' or validation of the data flow fails before any row moves.
            writer.WriteLine("<externalMetadataColumn id=""35"" name=""CLAVE_ESCOLARIDAD"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            writer.WriteLine("<externalMetadataColumn id=""36"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></input>")
            writer.WriteLine("</inputs>")
            writer.WriteLine("<outputs>")
            ' The error output is synchronous with input 31, so its rows would share that input's
            ' buffer. exclusionGroup 1 keeps each row on only one output of that group.
            writer.WriteLine("<output id=""32"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""31"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            writer.WriteLine("<outputColumn id=""33"" name=""ErrorCode"" description="""" lineageId=""33"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            writer.WriteLine("<outputColumn id=""34"" name=""ErrorColumn"" description="""" lineageId=""34"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            writer.WriteLine("</outputs>")
            writer.WriteLine("</component>")


            ' Ends the component list. Only the source and the destination exist, with no
            ' transformation between them.
            writer.WriteLine("</components>")

            'Ruta
            writer.WriteLine("<paths>")
            ' This path joins source output 6 to destination input 31 and is the only link between
            ' the components. Its id 37 also comes from the shared pipeline numbering.
            writer.WriteLine("<path id=""37"" name=""DataReader Output"" description="""" startId=""6"" endId=""31""/>")
            ' Closes, in order, the paths, the pipeline, the task's ObjectData and the data flow
            ' executable; the nesting must mirror the opening tags.
            writer.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")


            ' The constraint marks the SQL task's DTSID as the from side (IsFrom -1) and the data
            ' flow as the to side (IsFrom 0), so the truncation runs before the load. Both IDREFs
            ' must equal the DTSIDs written for the two tasks. The same line writes the package
            ' name, its DTSID and description, and closes the root element.
            writer.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=""Value"">0</DTS:Property><DTS:Property DTS:Name=""EvalOp"">2</DTS:Property><DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property><DTS:Property DTS:Name=""Expression""></DTS:Property><DTS:Executable IDREF=""{80BB4CC4-1EED-4257-9EFE-83A929E89554}"" DTS:IsFrom=""-1""/><DTS:Executable IDREF=""{C8FB7961-ADAA-4AC3-9CA2-6C02A64E801E}"" DTS:IsFrom=""0""/><DTS:Property DTS:Name=""ObjectName"">{71F4C63B-1A51-4412-8C5B-3A25CFA41540}</DTS:Property><DTS:Property DTS:Name=""DTSID"">{71F4C63B-1A51-4412-8C5B-3A25CFA41540}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName""></DTS:Property></DTS:PrecedenceConstraint><DTS:Property DTS:Name=""ObjectName"">prosesoTRABESCO</DTS:Property><DTS:Property DTS:Name=""DTSID"">{E84DEA01-C55F-4D7E-A764-A0132456EBBC}</DTS:Property><DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property></DTS:Executable>")

            ' Closing flushes the buffered XML and releases the file, which must happen before the
            ' file is opened below; otherwise the program that opens it could read a partial or
            ' locked file.
            writer.Close() 'Cerramos el escritor

            ' Starting a document path opens it with the program associated with .dtsx on this
            ' machine. The call returns as soon as that program starts, without waiting for the
            ' package to finish.
            System.Diagnostics.Process.Start("C:\" & tabla & ".dtsx")

            ' The message box blocks until OK is pressed, and it is the only wait between
            ' launching the package and deleting it. The text therefore asks the user to press
            ' only after the execution has ended.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The package is deleted after each run, so every call writes it again from scratch.
            FileSystem.Kill("C:\" & tabla & ".dtsx")
        Catch ex As Exception
            ' Every exception raised after the file is created (writing, launching or deleting) is
            ' shown with the method name as a prefix and then swallowed, so the caller cannot tell
            ' whether the package ran.
            MessageBox.Show("MOD_DTSX.EscolaridadDTSX :" & ex.Message)
        End Try
    End Sub


End Module
End Namespace
