' Writes an SSIS package file to the root of drive C:, opens it with whatever program the shell
' associates with .dtsx, waits on a dialog, and then deletes the file. The package has two steps.
' First it empties the prosesoDEPARTAM table in the database named by the module-level value base.
' Then it copies every row of DEPARTAM, read through the ODBC DSN odbcPROSESO, into that table.
' The XML is built as literal string fragments in strict document order, so each WriteLine depends
' on the elements opened by the ones before it. The module-level values servidor, usuario and base
' must be set before the call.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Namespace ZALBENO.INTERFASE
Partial Module MOD_DTSX
#Region "CATALOGOS"

#Region "DEPARTAMENTOS"
    ''' <summary>
    ''' The tabla argument is used only for the file name and the dialog text. The source query, the
    ''' target table and the package name are fixed, so any tabla value still loads departments.
    ''' Calling it twice with the same tabla overwrites the earlier file.
    ''' </summary>
    Public Sub DepartamentosDTSX(ByVal tabla As String)
        'CREO LA INTERFASE DTSX PARA EJECUTARLO
        Dim sw As StreamWriter = New StreamWriter("C:\" + tabla + ".dtsx")
        ' The Try covers the writes, the launch and the delete. Any failure there is only reported
        ' in a message box and never rethrown, so the caller cannot tell that the load did not
        ' happen.
        Try
            sw.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1""><DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property><DTS:Property DTS:Name=""VersionComments""></DTS:Property><DTS:Property DTS:Name=""CreatorName"">" + servidor + "\" + usuario + "</DTS:Property><DTS:Property DTS:Name=""CreatorComputerName"">" + servidor + "</DTS:Property><DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 10:23:41 AM</DTS:Property><DTS:Property DTS:Name=""PackageType"">0</DTS:Property><DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property><DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property><DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property><DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property><DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property><DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property><DTS:Property DTS:Name=""VersionGUID"">{2539E527-6189-4F79-BE7E-977221531581}</DTS:Property><DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property><DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property><DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")
            'TAREAS PRELIMINARES AL DTSX
            sw.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property><DTS:Property DTS:Name=""DTSID"">{B2BBAC6C-C3AE-492E-A68A-D4C85380B10B}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")
            ' The OLE DB connection string is built from servidor and base with Windows integrated
            ' security, so the package runs under the identity of whoever executes it. After the
            ' connection manager closes, this same line also writes the package-level execution
            ' properties, which belong to the root element and not to the connection.
            sw.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property><DTS:Property DTS:Name=""DTSID"">{DA01C6A5-DFD2-4610-A394-CED9AC97A47E}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""Retain"">0</DTS:Property><DTS:Property DTS:Name=""ConnectionString"">Data Source=" + servidor + ";Initial Catalog=" + base + ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' This block holds the logging options of the package itself. Each executable below
            ' writes its own identical block.
            sw.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions>")
            ' This opens the Execute SQL task that runs first. FailPackageOnFailure is 1, so a
            ' failed TRUNCATE stops the package before any rows are copied. The existing table
            ' contents are then left as they were.
            sw.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' SQLTask:Connection must equal the DTSID of the destination connection manager
            ' written above. The precedence constraint in the final write refers to this task's
            ' own DTSID. If a GUID is changed, every copy of it must change too. The &#xA;
            ' entities put line breaks inside the attribute, so GO stands on its own line.
            sw.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{112D9431-CC4B-4207-9B8B-138F15ECCC49}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=""{DA01C6A5-DFD2-4610-A394-CED9AC97A47E}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" + base + "].[dbo].[prosesoDEPARTAM]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/></DTS:ObjectData></DTS:Executable>")
            'DESTINO DE LA DTSX
            'DESTINO DE LA DTSX
            'DESTINO DE LA DTSX
            'DESTINO DE LA DTSX
            'DESTINO DE LA DTSX
            'DESTINO DE LA DTSX
            'DESTINO DE LA DTSX
            sw.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact""></DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' This names the data flow task and gives it the DTSID that the precedence constraint
            ' at the end points to. The buffer settings allow up to 10000 rows per buffer and
            ' 10485760 bytes, which is 10 × 1024 × 1024, or 10 MiB, per buffer.
            sw.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{D3564341-BEC0-493C-8FBE-031974923FD0}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")
            ' Component, output, input, column and path ids share one numbering space inside this
            ' pipeline: 1 to 54 are taken. Any new element needs an unused id, and every reference
            ' to it must be updated to match.
            sw.WriteLine("<components>")
            'ORIGEN
            sw.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            ' The source component reads through the connection manager named DataReaderSrc, which
            ' is the ODBC connection declared near the top.
            sw.WriteLine("<properties>")
            ' SELECT * returns whatever columns DEPARTAM has. Because validateExternalMetadata is
            ' True, the five columns declared below must match that table's column names, types
            ' and lengths. If the table gains, loses or changes a column, the package fails
            ' validation.
            sw.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM DEPARTAM</property>")
            ' This property tells the pipeline which managed adapter class implements the source
            ' component.
            sw.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            sw.WriteLine("<connections>")
            ' The connectionManagerID must match the ObjectName DataReaderSrc given to the ODBC
            ' connection manager. That is how the component finds its connection.
            sw.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")
            sw.WriteLine("<outputs>")
            ' Output 6 is the normal source output, and the path near the end links it to the
            ' destination. Each of its output columns carries a lineageId that the destination
            ' input columns refer to.
            sw.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' Each source column pairs an output column with an external metadata column. Here
            ' lineage 12 describes external column 14. A conversion error or truncation on any
            ' column fails the whole component, not just the row, because both dispositions are
            ' FailComponent.
            sw.WriteLine("<outputColumn id=""12"" name=""CLAVE_DEPARTAMENTO"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            sw.WriteLine("<outputColumn id=""15"" name=""CLAVE_CENTR_COSTO"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            ' DESCRIPCION and SUPERVISOR are declared 60 characters long. The other three columns
            ' are 20, and the destination metadata repeats the same lengths.
            sw.WriteLine("<outputColumn id=""18"" name=""DESCRIPCION"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            sw.WriteLine("<outputColumn id=""21"" name=""CUENTA"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            sw.WriteLine("<outputColumn id=""24"" name=""SUPERVISOR"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/></outputColumns><externalMetadataColumns isUsed=""True"">")
            ' The external metadata columns 14 to 26 describe DEPARTAM as the source sees it.
            ' Their lengths and types must agree with the output columns above.
            sw.WriteLine("<externalMetadataColumn id=""14"" name=""CLAVE_DEPARTAMENTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_CENTR_COSTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""20"" name=""DESCRIPCION"" description="""" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""23"" name=""CUENTA"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""26"" name=""SUPERVISOR"" description="""" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></output>")
            ' Error output 8 mirrors the five data columns under new lineage ids, 13 to 25. No
            ' path connects it, so its rows go nowhere. Since every data column fails the
            ' component, no rows are routed here anyway.
            sw.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            sw.WriteLine("<outputColumn id=""13"" name=""CLAVE_DEPARTAMENTO"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            sw.WriteLine("<outputColumn id=""16"" name=""CLAVE_CENTR_COSTO"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            sw.WriteLine("<outputColumn id=""19"" name=""DESCRIPCION"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            sw.WriteLine("<outputColumn id=""22"" name=""CUENTA"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            sw.WriteLine("<outputColumn id=""25"" name=""SUPERVISOR"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorCode and ErrorColumn are the two extra integer columns that every error output
            ' carries, marked by specialFlags 1 and 2.
            sw.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            sw.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            sw.WriteLine("</outputs>")
            sw.WriteLine("</component>")
            'DESTINO
            'DESTINO
            'DESTINO
            'DESTINO
            sw.WriteLine("<component id=""27"" name=""Destination - prosesoDEPARTAM"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")
            ' The destination writes through DestinationConnectionOLEDB into the same database
            ' that the preparation task truncates.
            sw.WriteLine("<properties>")
            sw.WriteLine("<property id=""28"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' OpenRowset names the target table with the same bracketed base-qualified name as the
            ' TRUNCATE statement. Both must change together, or the package empties one table and
            ' loads another.
            sw.WriteLine("<property id=""29"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" + base + "].[dbo].[prosesoDEPARTAM]</property>")
            sw.WriteLine("<property id=""30"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            sw.WriteLine("<property id=""31"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")
            ' Code page 1252 is used only when the provider cannot report a column's code page.
            ' All columns here are wstr, which is Unicode.
            sw.WriteLine("<property id=""32"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            sw.WriteLine("<property id=""33"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' The FastLoad properties that follow take effect only in fast-load access mode, as
            ' their own descriptions state.
            sw.WriteLine("<property id=""34"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            sw.WriteLine("<property id=""36"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' With FastLoadKeepNulls false, a NULL from DEPARTAM is replaced by the destination
            ' column's default where one exists.
            sw.WriteLine("<property id=""37"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' TABLOCK takes a table lock for the load. CHECK_CONSTRAINTS makes the bulk insert
            ' enforce the table's constraints, so a violating row fails the insert.
            sw.WriteLine("<property id=""38"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")
            ' With a commit size of 0, all rows are committed once at the end. A failure partway
            ' through therefore leaves none of the new rows committed.
            sw.WriteLine("<property id=""39"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")
            sw.WriteLine("<connections>")
            ' This refers to the OLE DB connection manager by its ObjectName,
            ' DestinationConnectionOLEDB.
            sw.WriteLine("<connection id=""35"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")
            sw.WriteLine("<inputs>")
            ' Input 40 is the end point of the path below. An insert error fails the component,
            ' which in turn fails the data flow task.
            sw.WriteLine("<input id=""40"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")
            ' Input columns pair a source lineage id with a destination external column. Here
            ' lineage 12, CLAVE_DEPARTAMENTO, maps to external column 44, and 15→45, 18→46, 21→47
            ' and 24→48 follow the same pattern. A column left out of this list is not loaded.
            sw.WriteLine("<inputColumn id=""50"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""44""/>")
            sw.WriteLine("<inputColumn id=""51"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""45""/>")
            sw.WriteLine("<inputColumn id=""52"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""46""/>")
            sw.WriteLine("<inputColumn id=""53"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""47""/>")
            sw.WriteLine("<inputColumn id=""54"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""48""/>")
            sw.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")
            ' The external metadata columns 44 to 48 describe prosesoDEPARTAM. Their names, types
            ' and lengths must match the real table for validation to pass.
            sw.WriteLine("<externalMetadataColumn id=""44"" name=""CLAVE_DEPARTAMENTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""45"" name=""CLAVE_CENTR_COSTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""46"" name=""DESCRIPCION"" description="""" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""47"" name=""CUENTA"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            sw.WriteLine("<externalMetadataColumn id=""48"" name=""SUPERVISOR"" description="""" precision=""0"" scale=""0"" length=""60"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></input>")
            sw.WriteLine("</inputs>")
            sw.WriteLine("<outputs>")
            ' The destination's error output shares exclusion group 1 with input 40 through
            ' synchronousInputId. It has no path attached.
            sw.WriteLine("<output id=""41"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""40"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            sw.WriteLine("<outputColumn id=""42"" name=""ErrorCode"" description="""" lineageId=""42"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            sw.WriteLine("<outputColumn id=""43"" name=""ErrorColumn"" description="""" lineageId=""43"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            sw.WriteLine("</outputs>")
            sw.WriteLine("</component>")
            ' This closes the component list. The paths that follow wire components together by
            ' their output and input ids.
            sw.WriteLine("</components>")
            sw.WriteLine("<paths>")
            'RUTAS
            sw.WriteLine("<path id=""49"" name=""DataReader Output"" description="""" startId=""6"" endId=""40""/>")
            ' This closes the pipeline, its object data and the data flow executable, in that
            ' nesting order.
            sw.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")
            'FINALIZAR
            'FINALIZAR
            'FINALIZAR
            'FINALIZAR
            'FINALIZAR
            sw.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=""Value"">0</DTS:Property><DTS:Property DTS:Name=""EvalOp"">2</DTS:Property><DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property><DTS:Property DTS:Name=""Expression""></DTS:Property><DTS:Executable IDREF=""{112D9431-CC4B-4207-9B8B-138F15ECCC49}"" DTS:IsFrom=""-1""/><DTS:Executable IDREF=""{D3564341-BEC0-493C-8FBE-031974923FD0}"" DTS:IsFrom=""0""/><DTS:Property DTS:Name=""ObjectName"">{0927BE31-6246-4A2D-86AD-CCA243FB6702}</DTS:Property><DTS:Property DTS:Name=""DTSID"">{0927BE31-6246-4A2D-86AD-CCA243FB6702}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName""></DTS:Property></DTS:PrecedenceConstraint><DTS:Property DTS:Name=""ObjectName"">prosesoDEPARTAM</DTS:Property><DTS:Property DTS:Name=""DTSID"">{9EE538F8-AB54-472D-BA5C-BC6E48BE7D2D}</DTS:Property><DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property></DTS:Executable>")
            'fin
            sw.Close()
            ' Close must come first, so that the buffered XML is flushed and the file is complete
            ' before another program opens it. Process.Start hands the path to the shell's .dtsx
            ' association and returns without waiting for that program to finish.
            Process.Start("C:\" + tabla + ".dtsx")
            ' The modal dialog is the only pause between launching the package and deleting it.
            ' The text asks the user to press the button once the file has finished executing,
            ' because nothing in this code checks when execution ends.
            System.Windows.Forms.MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " + tabla + ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Kill runs as soon as the dialog is dismissed. The file is then removed whether or
            ' not the package has finished using it.
            Kill("C:\" + tabla + ".dtsx")
        Catch ex As Exception
            ' The message is prefixed with the module and method name so the failing routine can
            ' be identified from the dialog alone.
            MessageBox.Show("MOD_DTSX.DepartamentosDTSX :" + ex.Message)
        End Try
    End Sub
#End Region

#End Region

End Module
End Namespace
