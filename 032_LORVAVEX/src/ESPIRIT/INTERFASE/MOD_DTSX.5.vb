' Generates a SQL Server Integration Services package as XML text, runs it, and then deletes it.
' AcumuladosDTSX writes the package in this order: the package header, an ODBC source connection,
' an OLE DB destination connection, a task that empties prosesoTRABACUM, a data flow that copies
' the rows of TRABACUM into it, and a precedence constraint that runs the emptying step before the
' copy. Server, user and database names come from the module's servidor, usuario and base values,
' which are read while the text is written, so they must be set before the call. Once the file is
' closed, it is opened through the shell. The user confirms completion in a message box, and then
' the file is deleted.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace ESPIRIT.INTERFASE
Partial Module MOD_DTSX

    ''' <summary>
    ''' tabla is used only to name the generated file, as C:\&lt;tabla&gt;.dtsx, and to quote that
    ''' name in the prompt. It does not choose any table; the source is fixed as TRABACUM and the
    ''' destination as prosesoTRABACUM. For example, tabla = "acum" writes, launches and then
    ''' deletes C:\acum.dtsx. Nothing is returned, and success or failure is reported to the user
    ''' only through message boxes.
    ''' </summary>
    Public Sub AcumuladosDTSX(ByVal tabla As String)
        ' The writer is created before the Try, so a failure to create the file reaches the caller
        ' instead of the message box in the Catch. Such a failure could come from no write access
        ' to the drive root, or from characters in tabla that are not valid in a file name. An
        ' existing file of the same name is overwritten, not appended to. StreamWriter's default
        ' UTF-8 agrees with the XML declaration, which names no encoding.
        Dim instancia As New StreamWriter("C:\" & tabla & ".dtsx")
        Try
            ' Opens the root package executable, which stays open until the final Write closes it
            ' after the precedence constraint. The creator name is servidor, a backslash and
            ' usuario, and the creator computer is servidor alone. These values are inserted
            ' without XML escaping, so they must not contain markup characters such as & or <, or
            ' the file will not parse.
            instancia.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1""><DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property><DTS:Property DTS:Name=""VersionComments""></DTS:Property><DTS:Property DTS:Name=""CreatorName"">" & servidor & "\" & usuario & "</DTS:Property><DTS:Property DTS:Name=""CreatorComputerName"">" & servidor & "</DTS:Property><DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 5:28:29 PM</DTS:Property><DTS:Property DTS:Name=""PackageType"">0</DTS:Property><DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property><DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property><DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property><DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property><DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property><DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property><DTS:Property DTS:Name=""VersionGUID"">{8910DDE7-25B3-49A8-A687-76A177856ED9}</DTS:Property><DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property><DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property><DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property><DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")

            ' Source connection manager: an ADO.NET ODBC connection whose connection string is a
            ' fixed DSN. The source database is therefore whatever that DSN points to on the
            ' machine running the package, not servidor or base. Its ObjectName DataReaderSrc is
            ' the key that the source component's connection entry refers to, so renaming one
            ' requires renaming the other.
            instancia.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property><DTS:Property DTS:Name=""DTSID"">{15CE599F-43CF-4A3E-8DFE-E2BE4D1A5EA7}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")

            ' Destination connection manager: an OLE DB connection to servidor and base using
            ' Windows integrated security, so the account running the package needs rights on that
            ' database. Its ObjectName DestinationConnectionOLEDB is what the destination
            ' component's connection refers to. After the two managers, the same line continues
            ' with package-level execution properties, which sit between the connection managers
            ' and the tasks in the root executable.
            instancia.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property><DTS:Property DTS:Name=""DTSID"">{8D9683B1-CCF3-44DA-BAC9-9FE929CA178A}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""Retain"">0</DTS:Property><DTS:Property DTS:Name=""ConnectionString"">Data Source=" & servidor & ";Initial Catalog=" & base & ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")

            ' Logging options for the package itself. The same block is repeated inside each task,
            ' and no log provider is declared anywhere in the file.
            instancia.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions>")

            ' Opens the first child task, an Execute SQL task; its name, DTSID and statement
            ' follow on the next line. FailPackageOnFailure is 1 and MaxErrorCount is 1, so a
            ' single error in the truncate step marks the whole package as failed. The DTSID given
            ' on the next line is the one that the closing precedence constraint uses as its from
            ' side.
            instancia.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")

            ' The statement is XML-escaped: &#xA; is a line feed, so the task text is "TRUNCATE
            ' TABLE ...", a newline, "GO", and a newline. The connection attribute is the
            ' destination manager's DTSID, so the truncate runs against the same database that is
            ' loaded next. The table name is fixed and does not depend on tabla.
            instancia.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{3E319AE3-5E48-4665-88DE-EA0377E0846F}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=""{8D9683B1-CCF3-44DA-BAC9-9FE929CA178A}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" & base & "].[dbo].[prosesoTRABACUM]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/></DTS:ObjectData></DTS:Executable>")

            ' Opens the second task, the data flow. Its properties mirror those of the SQL task,
            ' including FailPackageOnFailure 1, so a failed copy also fails the package. This
            ' executable stays open through the whole pipeline definition and is closed after the
            ' paths section.
            instancia.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact""></DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")

            ' The DTSID given here is the to side of the precedence constraint at the end, so
            ' changing it in one place but not the other detaches the ordering. The pipeline
            ' settings let each buffer hold up to 10000 rows or 10485760 bytes (10 × 1024 × 1024),
            ' whichever limit is reached first, with up to 5 engine threads.
            instancia.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{75C79C18-68E6-464A-8F62-48A9BD3471C4}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")


            ' Component, column and path ids share one numbering space across the whole pipeline.
            ' The source uses 1 and 5 through 80, the destination uses 81 through 120 and 122
            ' through 144, and the path uses 121. Any column added to either side needs fresh ids
            ' that clash with none of these, and every related lineageId,
            ' externalMetadataColumnId, startId and endId must be updated to match.
            instancia.WriteLine("<components>")

            ' Source component, id 1. Which adapter it is comes from the componentClassID together
            ' with the UserComponentTypeName property below, which names the DataReader source.
            ' Because validateExternalMetadata is True, the declared external columns are compared
            ' with what the query actually returns during validation.
            instancia.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")

            instancia.WriteLine("<properties>")

            ' SELECT * returns the columns in whatever order and with whatever types TRABACUM
            ' defines, while the outputs below declare 23 fixed columns. The table must therefore
            ' have exactly these columns with compatible types, or validation reports a mismatch
            ' before any row moves. Adding a column to TRABACUM means adding an output column, an
            ' error-output twin, an external metadata column, and the matching destination input
            ' and metadata entries.
            instancia.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM TRABACUM</property>")
            ' Names the managed adapter class, which reads the query result through the connection
            ' bound in the next section.
            instancia.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")


            instancia.WriteLine("<connections>")
            ' Binds the source to the connection manager whose ObjectName is DataReaderSrc. The
            ' match is by that name, not by the manager's DTSID.
            instancia.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")


            instancia.WriteLine("<outputs>")
            ' Regular output, id 6. It is the startId of the only path, so these columns are what
            ' reach the destination. Every column below follows one pattern: output column n
            ' points to external metadata column n + 2, and the error output repeats the same name
            ' as n + 1. For ANIO, n = 12, its error twin is 13 and its external metadata entry is
            ' 14.
            instancia.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' ANIO is a 2-byte integer (i2), ORDENINSERT and the amount columns are 8-byte floats
            ' (r8), and the two CLAVE columns are Unicode strings of at most 20 characters (wstr,
            ' length 20). With FailComponent for both errors and truncation, a value that cannot
            ' be converted stops the source instead of being sent to the error output. For
            ' example, a 25-character CLAVE_TRABAJADOR fails the source.
            instancia.WriteLine("<outputColumn id=""12"" name=""ANIO"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            instancia.WriteLine("<outputColumn id=""15"" name=""ORDENINSERT"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            instancia.WriteLine("<outputColumn id=""18"" name=""CLAVE_CONCEPTO"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            instancia.WriteLine("<outputColumn id=""21"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            ' ACUM_ANUAL, ACUM_BIMESTRAL, ACUM_MENSUAL and ACUM_ESPECIAL continue the
            ' step-of-three pattern at ids 24, 27, 30 and 33, with external ids 26, 29, 32 and 35.
            ' All of them are r8, matching the destination's r8 columns, so no conversion happens
            ' between source and destination.
            instancia.WriteLine("<outputColumn id=""24"" name=""ACUM_ANUAL"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/>")
            instancia.WriteLine("<outputColumn id=""27"" name=""ACUM_BIMESTRAL"" description="""" lineageId=""27"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""29""/>")
            instancia.WriteLine("<outputColumn id=""30"" name=""ACUM_MENSUAL"" description="""" lineageId=""30"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""32""/>")
            instancia.WriteLine("<outputColumn id=""33"" name=""ACUM_ESPECIAL"" description="""" lineageId=""33"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""35""/>")
            ' The twelve monthly accumulators, ACUM_ENE through ACUM_DIC, continue the same
            ' sequence: ACUM_ENE is 36 with external 38, and ACUM_DIC is 69 with external 71.
            instancia.WriteLine("<outputColumn id=""36"" name=""ACUM_ENE"" description="""" lineageId=""36"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""38""/>")
            instancia.WriteLine("<outputColumn id=""39"" name=""ACUM_FEB"" description="""" lineageId=""39"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""41""/>")
            instancia.WriteLine("<outputColumn id=""42"" name=""ACUM_MAR"" description="""" lineageId=""42"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""44""/>")
            instancia.WriteLine("<outputColumn id=""45"" name=""ACUM_ABR"" description="""" lineageId=""45"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""47""/>")
            instancia.WriteLine("<outputColumn id=""48"" name=""ACUM_MAY"" description="""" lineageId=""48"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""50""/>")
            instancia.WriteLine("<outputColumn id=""51"" name=""ACUM_JUN"" description="""" lineageId=""51"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""53""/>")
            instancia.WriteLine("<outputColumn id=""54"" name=""ACUM_JUL"" description="""" lineageId=""54"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""56""/>")
            instancia.WriteLine("<outputColumn id=""57"" name=""ACUM_AGO"" description="""" lineageId=""57"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""59""/>")
            instancia.WriteLine("<outputColumn id=""60"" name=""ACUM_SEP"" description="""" lineageId=""60"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""62""/>")
            instancia.WriteLine("<outputColumn id=""63"" name=""ACUM_OCT"" description="""" lineageId=""63"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""65""/>")
            instancia.WriteLine("<outputColumn id=""66"" name=""ACUM_NOV"" description="""" lineageId=""66"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""68""/>")
            instancia.WriteLine("<outputColumn id=""69"" name=""ACUM_DIC"" description="""" lineageId=""69"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""71""/>")
            instancia.WriteLine("<outputColumn id=""72"" name=""AGUINALDO"" description="""" lineageId=""72"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""74""/>")
            instancia.WriteLine("<outputColumn id=""75"" name=""FINIQUITO"" description="""" lineageId=""75"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""77""/>")
            ' PTU, id 78, is the last of the 23 output columns, since ids 12 to 78 in steps of 3
            ' give (78 − 12) / 3 + 1 = 23. This line also closes the column list and opens the
            ' external metadata list, so the tags written by the lines around it must stay paired.
            instancia.WriteLine("<outputColumn id=""78"" name=""PTU"" description="""" lineageId=""78"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""80""/></outputColumns><externalMetadataColumns isUsed=""True"">")

            ' External metadata records the column shape the source is expected to return. Ids 14
            ' to 80 in steps of 3 pair with the output columns above by id, and each entry's name,
            ' type and length must agree with both its output column and TRABACUM.
            instancia.WriteLine("<externalMetadataColumn id=""14"" name=""ANIO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""17"" name=""ORDENINSERT"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""20"" name=""CLAVE_CONCEPTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""23"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""26"" name=""ACUM_ANUAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""29"" name=""ACUM_BIMESTRAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""32"" name=""ACUM_MENSUAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""35"" name=""ACUM_ESPECIAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""38"" name=""ACUM_ENE"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""41"" name=""ACUM_FEB"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""44"" name=""ACUM_MAR"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""47"" name=""ACUM_ABR"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""50"" name=""ACUM_MAY"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""53"" name=""ACUM_JUN"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""56"" name=""ACUM_JUL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""59"" name=""ACUM_AGO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""62"" name=""ACUM_SEP"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""65"" name=""ACUM_OCT"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""68"" name=""ACUM_NOV"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""71"" name=""ACUM_DIC"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""74"" name=""AGUINALDO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""77"" name=""FINIQUITO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""80"" name=""PTU"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/></externalMetadataColumns></output>")

            ' Error output, id 8, flagged isErrorOut. Every regular source column uses
            ' FailComponent and no path starts at id 8, so no rows are routed here. It is still
            ' declared with one twin per regular column (ids 13 to 79) plus the two error columns.
            instancia.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' Error-output twins have externalMetadataColumnId 0, meaning no external column, and
            ' NotUsed dispositions. Their lineage ids, such as 13 for ANIO, are distinct from
            ' those of the regular columns, so the two outputs never share a lineage.
            instancia.WriteLine("<outputColumn id=""13"" name=""ANIO"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""16"" name=""ORDENINSERT"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""19"" name=""CLAVE_CONCEPTO"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""22"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""25"" name=""ACUM_ANUAL"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""28"" name=""ACUM_BIMESTRAL"" description="""" lineageId=""28"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""31"" name=""ACUM_MENSUAL"" description="""" lineageId=""31"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""34"" name=""ACUM_ESPECIAL"" description="""" lineageId=""34"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""37"" name=""ACUM_ENE"" description="""" lineageId=""37"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""40"" name=""ACUM_FEB"" description="""" lineageId=""40"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""43"" name=""ACUM_MAR"" description="""" lineageId=""43"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""46"" name=""ACUM_ABR"" description="""" lineageId=""46"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""49"" name=""ACUM_MAY"" description="""" lineageId=""49"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""52"" name=""ACUM_JUN"" description="""" lineageId=""52"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""55"" name=""ACUM_JUL"" description="""" lineageId=""55"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""58"" name=""ACUM_AGO"" description="""" lineageId=""58"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""61"" name=""ACUM_SEP"" description="""" lineageId=""61"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""64"" name=""ACUM_OCT"" description="""" lineageId=""64"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""67"" name=""ACUM_NOV"" description="""" lineageId=""67"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""70"" name=""ACUM_DIC"" description="""" lineageId=""70"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""73"" name=""AGUINALDO"" description="""" lineageId=""73"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""76"" name=""FINIQUITO"" description="""" lineageId=""76"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""79"" name=""PTU"" description="""" lineageId=""79"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorCode and ErrorColumn are the two extra 4-byte integer columns that an error
            ' output carries, marked by their specialFlags. They take ids 9 and 10 from the low
            ' range so that they do not collide with the n, n + 1, n + 2 triples.
            instancia.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")

            instancia.WriteLine("</outputs>")
            ' Closes the source component; the destination component follows in the same
            ' components list.
            instancia.WriteLine("</component>")

            ' Destination component, id 81: an OLE DB destination that writes through the
            ' DestinationConnectionOLEDB manager into the table named in OpenRowset.
            instancia.WriteLine("<component id=""81"" name=""Destination - prosesoTRABACUM"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")

            instancia.WriteLine("<properties>")

            instancia.WriteLine("<property id=""82"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' The target is dbo.prosesoTRABACUM in base, the same table the preparation task
            ' truncates. A run that completes both tasks therefore leaves only the rows just
            ' copied. base is placed between square brackets without escaping, so it must not
            ' contain a closing bracket, here or in the truncate statement.
            instancia.WriteLine("<property id=""83"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" & base & "].[dbo].[prosesoTRABACUM]</property>")
            instancia.WriteLine("<property id=""84"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            instancia.WriteLine("<property id=""85"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")

            ' 1252 applies to character data only when the source supplies no code page. The
            ' mapped string columns are wstr, and codePage is 0 throughout.
            instancia.WriteLine("<property id=""86"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            ' false keeps any code page supplied with the data, instead of forcing the default
            ' above onto every character column.
            instancia.WriteLine("<property id=""87"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")

            ' AccessMode picks how rows are written. The FastLoad properties that follow take
            ' effect only in fast-load mode, so changing this value changes whether they apply at
            ' all.
            instancia.WriteLine("<property id=""88"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            instancia.WriteLine("<property id=""90"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            instancia.WriteLine("<property id=""91"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' TABLOCK takes a table-level lock for the load, and CHECK_CONSTRAINTS makes the bulk
            ' insert enforce the table's check constraints. A row that breaks a constraint
            ' therefore fails the insert, and the input's FailComponent disposition turns that
            ' into a failure of the destination.
            instancia.WriteLine("<property id=""92"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")

            ' With 0 there is a single commit at the end of the load, so a failure partway through
            ' commits none of the rows inserted by this component.
            instancia.WriteLine("<property id=""93"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")

            instancia.WriteLine("<connections>")
            ' Binds the destination to the connection manager named DestinationConnectionOLEDB,
            ' matched by ObjectName like the source binding.
            instancia.WriteLine("<connection id=""89"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")

            instancia.WriteLine("<inputs>")
            ' Input id 94 is the endId of the path, so it receives the source's regular output.
            ' With errorOrTruncationOperation Insert and FailComponent, a row the database rejects
            ' stops the destination instead of being redirected to the error output.
            instancia.WriteLine("<input id=""94"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")
            ' Each input column reads one upstream lineageId and writes to one destination
            ' external column: id 122 reads lineage 12 (the source's ANIO) into external column 98
            ' (the table's ANIO). The pattern continues as input id = 122 + k, lineage = 12 + 3k
            ' and external id = 98 + k, up to k = 22 for PTU (144, 78, 120). The name attribute is
            ' empty, so the pairing rests entirely on these numbers.
            instancia.WriteLine("<inputColumn id=""122"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""98""/>")
            instancia.WriteLine("<inputColumn id=""123"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""99""/>")
            instancia.WriteLine("<inputColumn id=""124"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""100""/>")
            instancia.WriteLine("<inputColumn id=""125"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""101""/>")
            instancia.WriteLine("<inputColumn id=""126"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""102""/>")
            instancia.WriteLine("<inputColumn id=""127"" name="""" description="""" lineageId=""27"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""103""/>")
            instancia.WriteLine("<inputColumn id=""128"" name="""" description="""" lineageId=""30"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""104""/>")
            instancia.WriteLine("<inputColumn id=""129"" name="""" description="""" lineageId=""33"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""105""/>")
            instancia.WriteLine("<inputColumn id=""130"" name="""" description="""" lineageId=""36"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""106""/>")
            instancia.WriteLine("<inputColumn id=""131"" name="""" description="""" lineageId=""39"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""107""/>")
            instancia.WriteLine("<inputColumn id=""132"" name="""" description="""" lineageId=""42"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""108""/>")
            instancia.WriteLine("<inputColumn id=""133"" name="""" description="""" lineageId=""45"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""109""/>")
            instancia.WriteLine("<inputColumn id=""134"" name="""" description="""" lineageId=""48"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""110""/>")
            instancia.WriteLine("<inputColumn id=""135"" name="""" description="""" lineageId=""51"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""111""/>")
            instancia.WriteLine("<inputColumn id=""136"" name="""" description="""" lineageId=""54"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""112""/>")
            instancia.WriteLine("<inputColumn id=""137"" name="""" description="""" lineageId=""57"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""113""/>")
            instancia.WriteLine("<inputColumn id=""138"" name="""" description="""" lineageId=""60"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""114""/>")
            instancia.WriteLine("<inputColumn id=""139"" name="""" description="""" lineageId=""63"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""115""/>")
            instancia.WriteLine("<inputColumn id=""140"" name="""" description="""" lineageId=""66"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""116""/>")
            instancia.WriteLine("<inputColumn id=""141"" name="""" description="""" lineageId=""69"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""117""/>")
            instancia.WriteLine("<inputColumn id=""142"" name="""" description="""" lineageId=""72"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""118""/>")
            instancia.WriteLine("<inputColumn id=""143"" name="""" description="""" lineageId=""75"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""119""/>")
            instancia.WriteLine("<inputColumn id=""144"" name="""" description="""" lineageId=""78"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""120""/>")
            ' Closes the input columns and opens the destination's external metadata, which
            ' describes the columns of prosesoTRABACUM as the destination expects them.
            instancia.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")

            ' Ids 98 to 120 are the targets of the input columns' externalMetadataColumnId. Their
            ' names must match columns of prosesoTRABACUM, and because validateExternalMetadata is
            ' True, a table with a different shape is reported during validation.
            instancia.WriteLine("<externalMetadataColumn id=""98"" name=""ANIO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""99"" name=""ORDENINSERT"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""100"" name=""CLAVE_CONCEPTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""101"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""102"" name=""ACUM_ANUAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""103"" name=""ACUM_BIMESTRAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""104"" name=""ACUM_MENSUAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""105"" name=""ACUM_ESPECIAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""106"" name=""ACUM_ENE"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""107"" name=""ACUM_FEB"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""108"" name=""ACUM_MAR"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""109"" name=""ACUM_ABR"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""110"" name=""ACUM_MAY"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""111"" name=""ACUM_JUN"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""112"" name=""ACUM_JUL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""113"" name=""ACUM_AGO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""114"" name=""ACUM_SEP"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""115"" name=""ACUM_OCT"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""116"" name=""ACUM_NOV"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""117"" name=""ACUM_DIC"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""118"" name=""AGUINALDO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""119"" name=""FINIQUITO"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            instancia.WriteLine("<externalMetadataColumn id=""120"" name=""PTU"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/></externalMetadataColumns></input>")
            instancia.WriteLine("</inputs>")

            instancia.WriteLine("<outputs>")
            ' Destination error output, id 95, synchronous with input 94 and in exclusion group 1.
            ' No path leaves it and the input's disposition is FailComponent, so it carries no
            ' rows. Its ErrorCode and ErrorColumn entries, 96 and 97, are still declared.
            instancia.WriteLine("<output id=""95"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""94"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            instancia.WriteLine("<outputColumn id=""96"" name=""ErrorCode"" description="""" lineageId=""96"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            instancia.WriteLine("<outputColumn id=""97"" name=""ErrorColumn"" description="""" lineageId=""97"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            instancia.WriteLine("</outputs>")
            instancia.WriteLine("</component>")
            ' Ends the list of the two components; the path section below connects them.
            instancia.WriteLine("</components>")

            instancia.WriteLine("<paths>")
            ' The single path, id 121, joins source output 6 to destination input 94. It is what
            ' carries rows from TRABACUM to prosesoTRABACUM, and without it the destination's
            ' input columns would have no upstream lineage to read.
            instancia.WriteLine("<path id=""121"" name=""DataReader Output"" description="""" startId=""6"" endId=""94""/>")
            ' Closes the pipeline, its ObjectData, and the data-flow executable. The precedence
            ' constraint that follows must sit outside both tasks, directly in the root
            ' executable.
            instancia.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")

            ' The precedence constraint's from side (IsFrom -1) is the preparation task's DTSID,
            ' and its to side (IsFrom 0) is the data flow's DTSID, so the copy is ordered after
            ' the truncate. The rest of the line sets the package's own name, DTSID and
            ' description, and closes the root executable opened by the first WriteLine. Write is
            ' used rather than WriteLine, so the file ends without a line break.
            instancia.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=""Value"">0</DTS:Property><DTS:Property DTS:Name=""EvalOp"">2</DTS:Property><DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property><DTS:Property DTS:Name=""Expression""></DTS:Property><DTS:Executable IDREF=""{3E319AE3-5E48-4665-88DE-EA0377E0846F}"" DTS:IsFrom=""-1""/><DTS:Executable IDREF=""{75C79C18-68E6-464A-8F62-48A9BD3471C4}"" DTS:IsFrom=""0""/><DTS:Property DTS:Name=""ObjectName"">{A7FF1B29-D862-485F-8F7A-21F165CBDB89}</DTS:Property><DTS:Property DTS:Name=""DTSID"">{A7FF1B29-D862-485F-8F7A-21F165CBDB89}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName""></DTS:Property></DTS:PrecedenceConstraint><DTS:Property DTS:Name=""ObjectName"">prosesoTRABACUM</DTS:Property><DTS:Property DTS:Name=""DTSID"">{AC24D7AF-1A6C-42FB-974F-010254C9158B}</DTS:Property><DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property></DTS:Executable>")
            ' Closing flushes the buffered text to disk and releases the file before it is
            ' launched. Starting it while still open could hand an incomplete or locked file to
            ' the program that opens it.
            instancia.Close()
            ' Process.Start on a file path opens it with whatever program the shell associates
            ' with .dtsx on this machine. It returns without waiting for that program or the
            ' package to finish, and if no association exists it throws and the Catch reports the
            ' error.
            Process.Start("C:\" & tabla & ".dtsx")
            ' The modal message box is the only wait between launching and deleting. The code
            ' cannot tell when the package has finished, so it relies on the user pressing OK
            ' after execution of the named file has ended, which is what the message asks.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Kill deletes the generated file. If the user presses OK while the launched program
            ' still holds the file, the deletion can raise an exception, and the Catch reports it.
            Kill("C:\" & tabla & ".dtsx")
        Catch ex As Exception
            ' The writer is closed again here because the exception may have happened before the
            ' Close above; if it happened afterwards, the writer is already closed. Any error from
            ' this second close is swallowed, so the message shown is the original exception's.
            Try
                instancia.Close()
            Catch
            End Try
            ' Reports the failure prefixed with the module and method name. The exception is not
            ' rethrown, so the caller receives no indication of the outcome. If the failure
            ' happened before Kill, a partly or fully written file can remain in C:\.
            MessageBox.Show("MOD_DTSX.AcumuladosDTSX :" & ex.Message.ToString)
        End Try
    End Sub

End Module
End Namespace
