' Writes an SSIS package to disk, opens it, and deletes it once the user says the run has
' finished. The package first empties prosesoTRABAUSE in the database named by the module value
' base, then reloads it from a TRABAUSE query read over an ODBC data source. AusentismosDTSX
' builds the whole XML by concatenating strings in a single pass. The order of the WriteLine calls
' is therefore the order of elements in the file, and each call must leave the open tags in the
' state the following calls expect. The method reads the module-level values servidor, usuario and
' base but does not set them. tabla only names the temporary file and appears in the messages. The
' package holds two tasks, a truncate task and a data flow, joined by one precedence constraint
' that runs them in that order.
Namespace ESPIRIT.INTERFASE
Partial Module MOD_DTSX

    ''' <summary>
    ''' Builds the file C:\&lt;tabla&gt;.dtsx, so tabla = "TRABAUSE" gives C:\TRABAUSE.dtsx. The
    ''' package inside is the same whatever tabla is: its ObjectName is fixed to prosesoTRABAUSE,
    ''' and the source and destination table names are literals. Only servidor, usuario and base
    ''' change the content. They are placed into the XML and the SQL without escaping, so they must
    ''' not contain characters that XML treats specially, such as &amp; or &lt;, or the written
    ''' package will not parse.
    ''' </summary>
    Public Sub AusentismosDTSX(ByVal tabla As String)
        ' Creating the writer sits outside the Try, so a failure to create the file, for example
        ' when writes to the drive root are refused, reaches the caller instead of the message box
        ' below. StreamWriter(path) replaces any existing file of that name and writes UTF-8. This
        ' matches the XML declaration, which names no encoding and so is read as UTF-8.
        Dim sw As New System.IO.StreamWriter("C:\" & tabla & ".dtsx")
        ' Everything from the first write through the final delete is covered. Any exception in
        ' that span ends at the single message box in the Catch, and the Sub then returns
        ' normally, so a caller cannot tell whether the package ran.
        Try
            '------------------DTS package------------------
            sw.WriteLine("<?xml version=" & Chr(34) & "1.0" & _
                         Chr(34) & "?><DTS:Executable xmlns:DTS=" & Chr(34) & _
                         "www.microsoft.com/SqlServer/Dts" & Chr(34) & " DTS:ExecutableType=" & Chr(34) & _
                         "MSDTS.Package.1" & Chr(34) & "><DTS:Property DTS:Name=" & Chr(34) & _
                         "PackageFormatVersion" & Chr(34) & ">2</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "VersionComments" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CreatorName" & Chr(34) & ">" & servidor & "\" & usuario & "</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CreatorComputerName" & Chr(34) & ">" & servidor & "</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CreationDate" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                         "7" & Chr(34) & ">7/2/2008 5:40:26 PM</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "PackageType" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ProtectionLevel" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "MaxConcurrentExecutables" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "PackagePriorityClass" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "VersionMajor" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "VersionMinor" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "VersionBuild" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "VersionGUID" & Chr(34) & ">{B2C06D49-AB8D-4FAF-83A7-7A968AEA69BC}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "EnableConfig" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CheckpointFileName" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "SaveCheckpoints" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CheckpointUsage" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "SuppressConfigurationWarnings" & Chr(34) & ">0</DTS:Property>")
            '------------------Connection Manager------------------
            sw.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=" & Chr(34) & _
                         "DelayValidation" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ObjectName" & Chr(34) & ">DataReaderSrc</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "DTSID" & Chr(34) & ">{0F7CE41F-C24F-4781-8CBC-CE01137DF92A}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "Description" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CreationName" & Chr(34) & ">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=" & Chr(34) & _
                         "ConnectionString" & Chr(34) & ">Dsn=odbcPROSESO;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")
            ' Second connection manager. Its DTSID is the value the preparation task names in
            ' SQLTask:Connection. Its ObjectName, DestinationConnectionOLEDB, is what destination
            ' connection 35 names, just as source connection 5 names DataReaderSrc from the
            ' previous line. Its connection string points at server servidor and catalog base with
            ' Integrated Security=SSPI, so the Windows identity running the package is used and no
            ' password is written into the file. The text after the manager closes belongs to the
            ' still-open package element: these are the package's own execution properties.
            sw.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=" & Chr(34) & _
                         "DelayValidation" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ObjectName" & Chr(34) & ">DestinationConnectionOLEDB</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "DTSID" & Chr(34) & ">{9F0D13A3-4E4D-4E71-B4C5-0202E915493B}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "Description" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CreationName" & Chr(34) & ">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=" & Chr(34) & _
                         "Retain" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ConnectionString" & Chr(34) & ">Data Source=" & servidor & ";Initial Catalog=" & base & _
                         ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager><DTS:Property DTS:Name=" & Chr(34) & _
                         "ForceExecValue" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ExecValue" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                         "3" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ForceExecutionResult" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "Disabled" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "FailPackageOnFailure" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "FailParentOnFailure" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "MaxErrorCount" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ISOLevel" & Chr(34) & ">1048576</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "LocaleID" & Chr(34) & ">2058</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "TransactionOption" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "DelayValidation" & Chr(34) & ">0</DTS:Property>")
            '------------------Log Genericos------------------
            sw.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=" & Chr(34) & _
                         "LoggingMode" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "FilterKind" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "EventFilter" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                         "8" & Chr(34) & "></DTS:Property></DTS:LoggingOptions>")
            '------------------SQL Preparation------------------
            sw.WriteLine("<DTS:Executable DTS:ExecutableType=" & Chr(34) & _
                         "Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask" & _
                         ", Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91" & Chr(34) & _
                         "><DTS:Property DTS:Name=" & Chr(34) & _
                         "ExecutionLocation" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ExecutionAddress" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "TaskContact" & Chr(34) & ">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ForceExecValue" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ExecValue" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                         "3" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ForceExecutionResult" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "Disabled" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "FailPackageOnFailure" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "FailParentOnFailure" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "MaxErrorCount" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "ISOLevel" & Chr(34) & ">1048576</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "LocaleID" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "TransactionOption" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "DelayValidation" & Chr(34) & ">0</DTS:Property>")
            ' Finishes the preparation task. The statement runs against the destination connection
            ' above and empties the target before any row is loaded. Inside the attribute, &#xA;
            ' is an XML-escaped line feed, so the task receives the TRUNCATE and GO on separate
            ' lines. FailPackageOnFailure=1 (set just above) stops the package when the truncate
            ' fails, and MaxErrorCount=1 means a single error is enough. The DTSID here is the one
            ' the precedence constraint at the end names as its starting task.
            sw.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=" & Chr(34) & _
                         "LoggingMode" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "FilterKind" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "EventFilter" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                         "8" & Chr(34) & "></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=" & Chr(34) & _
                         "ObjectName" & Chr(34) & ">Preparation SQL Task</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "DTSID" & Chr(34) & ">{8BEBF51F-4C44-4B6C-BEBB-38E5B0588999}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "Description" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "CreationName" & Chr(34) & ">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                         "DisableEventHandlers" & Chr(34) & ">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=" & Chr(34) & _
                         "{9F0D13A3-4E4D-4E71-B4C5-0202E915493B}" & Chr(34) & " SQLTask:TimeOut=" & Chr(34) & _
                         "0" & Chr(34) & " SQLTask:IsStoredProc=" & Chr(34) & _
                         "False" & Chr(34) & " SQLTask:SqlStmtSourceType=" & Chr(34) & _
                         "DirectInput" & Chr(34) & " SQLTask:SqlStatementSource=" & Chr(34) & _
                         "TRUNCATE TABLE [" & base & "].[dbo].[prosesoTRABAUSE]&#xA;GO&#xA;" & Chr(34) & _
                         " SQLTask:ResultType=" & Chr(34) & _
                         "ResultSetType_None" & Chr(34) & " xmlns:SQLTask=" & Chr(34) & _
                         "www.microsoft.com/sqlserver/dts/tasks/sqltask" & Chr(34) & "/></DTS:ObjectData></DTS:Executable>")
            '------------------Data Flow------------------
            sw.WriteLine("<DTS:Executable DTS:ExecutableType=" & Chr(34) & _
                "DTS.Pipeline" & Chr(34) & "><DTS:Property DTS:Name=" & Chr(34) & _
                "ExecutionLocation" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "ExecutionAddress" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "TaskContact" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "ForceExecValue" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "ExecValue" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                "3" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "ForceExecutionResult" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "Disabled" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "FailPackageOnFailure" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "FailParentOnFailure" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "MaxErrorCount" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "ISOLevel" & Chr(34) & ">1048576</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "LocaleID" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "TransactionOption" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "DelayValidation" & Chr(34) & ">0</DTS:Property>")
            ' Completes the data flow task's header. Its DTSID is the value the precedence
            ' constraint names as the task that runs second. The text then opens ObjectData and
            ' the pipeline element, which stay open until the closing write after the paths. A
            ' buffer is limited by both 10000 rows and 10485760 bytes, which is 10 × 1024 × 1024,
            ' or 10 MB. engineThreads 5 is the thread hint the pipeline is given.
            sw.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=" & Chr(34) & _
                "LoggingMode" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "FilterKind" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "EventFilter" & Chr(34) & " DTS:DataType=" & Chr(34) & _
                "8" & Chr(34) & "></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=" & Chr(34) & _
                "ObjectName" & Chr(34) & ">Data Flow Task</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "DTSID" & Chr(34) & ">{390BEEB1-FA8B-4139-A122-8F323E0F5639}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "Description" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "CreationName" & Chr(34) & ">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                "DisableEventHandlers" & Chr(34) & ">0</DTS:Property><DTS:ObjectData><pipeline id=" & Chr(34) & _
                "0" & Chr(34) & " name=" & Chr(34) & _
                "pipelineXml" & Chr(34) & " description=" & Chr(34) & _
                "pipelineXml" & Chr(34) & " defaultBufferMaxRows=" & Chr(34) & _
                "10000" & Chr(34) & " engineThreads=" & Chr(34) & _
                "5" & Chr(34) & " defaultBufferSize=" & Chr(34) & _
                "10485760" & Chr(34) & " BLOBTempStoragePath=" & Chr(34) & _
                "" & Chr(34) & " bufferTempStoragePath=" & Chr(34) & _
                "" & Chr(34) & " runInOptimizedMode=" & Chr(34) & _
                "true" & Chr(34) & ">")
            ' The collection holds two components, the source with id 1 and the destination with
            ' id 27. Every id inside the pipeline, whether component, output, input, column or
            ' path, is unique within it. Later elements refer back to these numbers, so changing
            ' one id means changing each place that refers to it.
            sw.WriteLine("<components>")
            ' Source component. Its componentClassID, together with UserComponentTypeName further
            ' down, selects the managed data-reader source that reads through connection 5.
            ' Because validateExternalMetadata is True, the stored column list below is checked
            ' against what the query returns. The TRABAUSE table seen through the ODBC source must
            ' therefore still expose these five columns with matching types.
            sw.WriteLine("<component id=" & Chr(34) & _
                "1" & Chr(34) & " name=" & Chr(34) & _
                "Source - Query" & Chr(34) & " componentClassID=" & Chr(34) & _
                "{BF01D463-7089-41EE-8F05-0A6DC17CE633}" & Chr(34) & " description=" & Chr(34) & _
                "Extracts data from a relational database by using a .NET provider." & Chr(34) & " localeId=" & Chr(34) & _
                "-1" & Chr(34) & " usesDispositions=" & Chr(34) & _
                "true" & Chr(34) & " validateExternalMetadata=" & Chr(34) & _
                "True" & Chr(34) & " version=" & Chr(34) & _
                "1" & Chr(34) & " pipelineVersion=" & Chr(34) & _
                "0" & Chr(34) & " contactInfo=" & Chr(34) & _
                "Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1" & Chr(34) & ">")
            ' The properties block holds two entries, the query and the adapter type name; the
            ' second entry closes it.
            sw.WriteLine("<properties>")
            ' The query text the source runs over the DataReaderSrc connection, so the name
            ' TRABAUSE is resolved by that ODBC data source and not by the destination database.
            ' SELECT * makes the returned column set depend on the table. It must keep matching
            ' the five output columns declared below: FECHA, CLAVE_TRABAJADOR, CLAVE_AUSENTISMO,
            ' TIEMPO and CLAVE_CAUSA.
            sw.WriteLine("<property id=" & Chr(34) & _
                "7" & Chr(34) & " name=" & Chr(34) & _
                "SqlCommand" & Chr(34) & " dataType=" & Chr(34) & _
                "System.String" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies the SQL statement used by the component to extract data." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "Notify" & Chr(34) & ">SELECT * FROM TRABAUSE</property>")
            ' Names the managed adapter type that the generic source component hosts; without it
            ' the componentClassID alone does not say which reader to load. The closing properties
            ' tag at the end of this string ends the source's property list.
            sw.WriteLine("<property id=" & Chr(34) & _
                "11" & Chr(34) & " name=" & Chr(34) & _
                "UserComponentTypeName" & Chr(34) & " dataType=" & Chr(34) & _
                "System.String" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            ' The source's connections block holds one entry, closed on the next line.
            sw.WriteLine("<connections>")
            ' Connection 5 binds the source to a connection manager by ObjectName (DataReaderSrc),
            ' not by DTSID. Renaming that manager means changing this attribute too.
            sw.WriteLine("<connection id=" & Chr(34) & _
                "5" & Chr(34) & " name=" & Chr(34) & _
                "IDbConnection" & Chr(34) & " description=" & Chr(34) & _
                "Managed connection manager" & Chr(34) & " connectionManagerID=" & Chr(34) & _
                "DataReaderSrc" & Chr(34) & "/></connections>")
            ' The source has two outputs: 6, the normal output that the single path leaves from,
            ' and 8, its error output.
            sw.WriteLine("<outputs>")
            ' Output 6 is the output path 49 starts from. synchronousInputId 0 means it is tied to
            ' no input: the source creates its own rows rather than passing through rows from an
            ' input. Its five columns follow.
            sw.WriteLine("<output id=" & Chr(34) & _
                "6" & Chr(34) & " name=" & Chr(34) & _
                "DataReader Output" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " exclusionGroup=" & Chr(34) & _
                "0" & Chr(34) & " synchronousInputId=" & Chr(34) & _
                "0" & Chr(34) & " deleteOutputOnPathDetached=" & Chr(34) & _
                "false" & Chr(34) & " hasSideEffects=" & Chr(34) & _
                "false" & Chr(34) & " dangling=" & Chr(34) & _
                "false" & Chr(34) & " isErrorOut=" & Chr(34) & _
                "false" & Chr(34) & " isSorted=" & Chr(34) & _
                "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & "><outputColumns>")
            ' FECHA as a timestamp. Its id and lineageId are both 12. Destination input column 50
            ' refers to lineage 12, which is how this value reaches the table.
            ' externalMetadataColumnId 14 points at the FECHA entry in the external list that
            ' follows the output columns. A conversion error or truncation here fails the
            ' component instead of sending the row to error output 8.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "12" & Chr(34) & " name=" & Chr(34) & _
                "FECHA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "12" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "dbTimeStamp" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "14" & Chr(34) & "/>")
            ' CLAVE_TRABAJADOR is a Unicode string of at most 20 characters, with lineage 15 and
            ' external column 17. A 21-character value counts as a truncation. With FailComponent
            ' that fails the source, and so the data flow and the whole package, because the task
            ' has FailPackageOnFailure=1.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "15" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_TRABAJADOR" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "15" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "17" & Chr(34) & "/>")
            ' CLAVE_AUSENTISMO holds at most 2 characters, with lineage 18 and external column 20.
            ' For example, a value "ABC" (3 characters) counts as a truncation and fails the load,
            ' in the same way as CLAVE_TRABAJADOR.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "18" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_AUSENTISMO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "18" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "2" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "20" & Chr(34) & "/>")
            ' TIEMPO is an eight-byte floating-point number (r8), with lineage 21 and external
            ' column 23. Its length stays 0 because fixed-width types take no length.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "21" & Chr(34) & " name=" & Chr(34) & _
                "TIEMPO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "21" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "r8" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "23" & Chr(34) & "/>")
            ' CLAVE_CAUSA is a string of up to 20 characters, with lineage 24 and external column
            ' 26. This string also closes the output column list and opens the external metadata
            ' list. isUsed True makes validation compare the output columns against that list.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "24" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_CAUSA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "24" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "26" & Chr(34) & "/></outputColumns><externalMetadataColumns isUsed=" & Chr(34) & _
                "True" & Chr(34) & ">")
            ' External column 14 records what the query is expected to return for FECHA. It must
            ' agree in type with output column 12; if the two differ, validation flags the
            ' component.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "14" & Chr(34) & " name=" & Chr(34) & _
                "FECHA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "dbTimeStamp" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' External description for CLAVE_TRABAJADOR, id 17, with the same 20-character length
            ' as output column 15.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "17" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_TRABAJADOR" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' External description for CLAVE_AUSENTISMO, id 20, with length 2 to match output
            ' column 18.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "20" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_AUSENTISMO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "2" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' External description for TIEMPO, id 23, as r8 to match output column 21.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "23" & Chr(34) & " name=" & Chr(34) & _
                "TIEMPO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "r8" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' External description for CLAVE_CAUSA, id 26. This string also closes the external
            ' list and output 6.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "26" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_CAUSA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/></externalMetadataColumns></output>")
            ' Error output 8 (isErrorOut true). No entry in the paths list starts from it, and
            ' every column of output 6 uses FailComponent, so a failing row stops the load and is
            ' not routed here. It is declared because the source component carries an error output
            ' alongside its normal one.
            sw.WriteLine("<output id=" & Chr(34) & _
                "8" & Chr(34) & " name=" & Chr(34) & _
                "DataReader Error Output" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " exclusionGroup=" & Chr(34) & _
                "0" & Chr(34) & " synchronousInputId=" & Chr(34) & _
                "0" & Chr(34) & " deleteOutputOnPathDetached=" & Chr(34) & _
                "false" & Chr(34) & " hasSideEffects=" & Chr(34) & _
                "false" & Chr(34) & " dangling=" & Chr(34) & _
                "false" & Chr(34) & " isErrorOut=" & Chr(34) & _
                "true" & Chr(34) & " isSorted=" & Chr(34) & _
                "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & "><outputColumns>")
            ' Error copy of FECHA with its own lineage 13, that is, its normal column id plus 1.
            ' externalMetadataColumnId 0 matches none of the external ids, so it is tied to no
            ' external column. The blank errorOrTruncationOperation and NotUsed dispositions mean
            ' no error handling is set on the error copy itself.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "13" & Chr(34) & " name=" & Chr(34) & _
                "FECHA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "13" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "dbTimeStamp" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Error copy of CLAVE_TRABAJADOR. It follows the same plus-one pattern: lineage 15
            ' becomes 16.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "16" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_TRABAJADOR" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "16" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Error copy of CLAVE_AUSENTISMO: 18 becomes 19, with the same length of 2.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "19" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_AUSENTISMO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "19" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "2" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Error copy of TIEMPO: 21 becomes 22, still r8.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "22" & Chr(34) & " name=" & Chr(34) & _
                "TIEMPO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "22" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "r8" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Error copy of CLAVE_CAUSA: 24 becomes 25, length 20.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "25" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_CAUSA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "25" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' ErrorCode is one of two integer columns that the error output adds to the copied
            ' data columns. specialFlags separates them: it is 1 here and 2 for ErrorColumn.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "9" & Chr(34) & " name=" & Chr(34) & _
                "ErrorCode" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "9" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "i4" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "1" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' ErrorColumn, the second added integer column, marked with specialFlags 2. This
            ' string closes the error columns and the error output. Its external list is marked
            ' unused (isUsed False), so validation has nothing to compare for this output.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "10" & Chr(34) & " name=" & Chr(34) & _
                "ErrorColumn" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "10" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "i4" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "2" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/></outputColumns><externalMetadataColumns isUsed=" & Chr(34) & _
                "False" & Chr(34) & "/></output>")
            ' Ends the source's outputs; nothing after this belongs to output 6 or 8.
            sw.WriteLine("</outputs>")
            ' Ends source component 1. The destination component follows inside the same
            ' components element.
            sw.WriteLine("</component>")
            ' Destination component 27, an OLE DB destination that writes through connection 35.
            ' As on the source, validateExternalMetadata True makes validation compare its stored
            ' column list with the real prosesoTRABAUSE table.
            sw.WriteLine("<component id=" & Chr(34) & _
                "27" & Chr(34) & " name=" & Chr(34) & _
                "Destination - prosesoTRABAUSE" & Chr(34) & " componentClassID=" & Chr(34) & _
                "{E2568105-9550-4F71-A638-B7FE42E66922}" & Chr(34) & " description=" & Chr(34) & _
                "OLE DB Destination" & Chr(34) & " localeId=" & Chr(34) & _
                "-1" & Chr(34) & " usesDispositions=" & Chr(34) & _
                "true" & Chr(34) & " validateExternalMetadata=" & Chr(34) & _
                "True" & Chr(34) & " version=" & Chr(34) & _
                "4" & Chr(34) & " pipelineVersion=" & Chr(34) & _
                "0" & Chr(34) & " contactInfo=" & Chr(34) & _
                "OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4" & Chr(34) & ">")
            ' The destination's property block runs through FastLoadMaxInsertCommitSize, whose
            ' string closes it.
            sw.WriteLine("<properties>")
            ' CommandTimeout is left at 0, the no-limit value its own description gives, so a long
            ' load is not cut off by a timeout.
            sw.WriteLine("<property id=" & Chr(34) & _
                "28" & Chr(34) & " name=" & Chr(34) & _
                "CommandTimeout" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Int32" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "The number of seconds before a command times out.  A value of 0 indicates an infinite time-out." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">0</property>")
            ' The table the destination opens. It is the same [base].[dbo].[prosesoTRABAUSE] that
            ' the preparation task truncates. If one name changes, the other must change with it,
            ' or the package would empty one table and fill another.
            sw.WriteLine("<property id=" & Chr(34) & _
                "29" & Chr(34) & " name=" & Chr(34) & _
                "OpenRowset" & Chr(34) & " dataType=" & Chr(34) & _
                "System.String" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies the name of the database object used to open a rowset." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">[" & base & "].[dbo].[prosesoTRABAUSE]</property>")
            ' Left empty because AccessMode 3 loads the table named in OpenRowset, not a table
            ' named in a variable.
            sw.WriteLine("<property id=" & Chr(34) & _
                "30" & Chr(34) & " name=" & Chr(34) & _
                "OpenRowsetVariable" & Chr(34) & " dataType=" & Chr(34) & _
                "System.String" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies the variable that contains the name of the database object used to open a rowset." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & "></property>")
            ' Also empty: no SQL command is used, since AccessMode 3 loads the named table
            ' directly.
            sw.WriteLine("<property id=" & Chr(34) & _
                "31" & Chr(34) & " name=" & Chr(34) & _
                "SqlCommand" & Chr(34) & " dataType=" & Chr(34) & _
                "System.String" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "The SQL command to be executed." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & "></property>")
            ' Code page 1252 is only the fallback for character data that lacks code-page
            ' information. All three string columns here are wstr with codePage 0, so this value
            ' does not change how they are written.
            sw.WriteLine("<property id=" & Chr(34) & _
                "32" & Chr(34) & " name=" & Chr(34) & _
                "DefaultCodePage" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Int32" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies the column code page to use when code page information is unavailable from the data source." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">1252</property>")
            ' False means the fallback above is used only where no code page is known, instead of
            ' for all character data.
            sw.WriteLine("<property id=" & Chr(34) & _
                "33" & Chr(34) & " name=" & Chr(34) & _
                "AlwaysUseDefaultCodePage" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Boolean" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Forces the use of the DefaultCodePage property value when describing character data." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">false</property>")
            ' AccessMode 3 loads the OpenRowset table in fast-load mode. That mode is what makes
            ' the FastLoad* properties below take effect; under another mode they would be
            ' ignored.
            sw.WriteLine("<property id=" & Chr(34) & _
                "34" & Chr(34) & " name=" & Chr(34) & _
                "AccessMode" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Int32" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies the mode used to access the database." & Chr(34) & " typeConverter=" & Chr(34) & _
                "AccessMode" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">3</property>")
            ' False lets the destination generate identity values rather than take them from the
            ' source. This only matters if prosesoTRABAUSE has an identity column.
            sw.WriteLine("<property id=" & Chr(34) & _
                "36" & Chr(34) & " name=" & Chr(34) & _
                "FastLoadKeepIdentity" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Boolean" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">false</property>")
            ' With false, a NULL coming from TRABAUSE is replaced by the destination column's
            ' default where one exists, instead of being stored as NULL.
            sw.WriteLine("<property id=" & Chr(34) & _
                "37" & Chr(34) & " name=" & Chr(34) & _
                "FastLoadKeepNulls" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Boolean" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">false</property>")
            ' TABLOCK locks the whole table for the bulk insert. CHECK_CONSTRAINTS has the load
            ' check the table's constraints, so a row that breaks one makes the insert fail. That
            ' in turn triggers the input's FailComponent disposition.
            sw.WriteLine("<property id=" & Chr(34) & _
                "38" & Chr(34) & " name=" & Chr(34) & _
                "FastLoadOptions" & Chr(34) & " dataType=" & Chr(34) & _
                "System.String" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies options to be used with fast load.  Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">TABLOCK,CHECK_CONSTRAINTS</property>")
            ' 0 gives a single commit at the end of the insert, so all rows of a run are committed
            ' together rather than in batches. The string also closes the destination's
            ' properties.
            sw.WriteLine("<property id=" & Chr(34) & _
                "39" & Chr(34) & " name=" & Chr(34) & _
                "FastLoadMaxInsertCommitSize" & Chr(34) & " dataType=" & Chr(34) & _
                "System.Int32" & Chr(34) & " state=" & Chr(34) & _
                "default" & Chr(34) & " isArray=" & Chr(34) & _
                "false" & Chr(34) & " description=" & Chr(34) & _
                "Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & _
                "" & Chr(34) & " UITypeEditor=" & Chr(34) & _
                "" & Chr(34) & " containsID=" & Chr(34) & _
                "false" & Chr(34) & " expressionType=" & Chr(34) & _
                "None" & Chr(34) & ">0</property></properties>")
            ' The destination's connections block has one entry, closed on the next line.
            sw.WriteLine("<connections>")
            ' Connection 35 binds the destination to the manager whose ObjectName is
            ' DestinationConnectionOLEDB. That is the same server and catalog the truncate runs
            ' against.
            sw.WriteLine("<connection id=" & Chr(34) & _
                "35" & Chr(34) & " name=" & Chr(34) & _
                "OleDbConnection" & Chr(34) & " description=" & Chr(34) & _
                "The OLE DB runtime connection used to access the database." & Chr(34) & " connectionManagerID=" & Chr(34) & _
                "DestinationConnectionOLEDB" & Chr(34) & "/></connections>")
            ' The destination's single input, 40, is where path 49 ends.
            sw.WriteLine("<inputs>")
            ' Input 40 receives the source rows. errorRowDisposition FailComponent on the Insert
            ' operation means a row the table rejects fails the component, and with it the
            ' package, instead of going to error output 41.
            sw.WriteLine("<input id=" & Chr(34) & _
                "40" & Chr(34) & " name=" & Chr(34) & _
                "Destination Input" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " hasSideEffects=" & Chr(34) & _
                "true" & Chr(34) & " dangling=" & Chr(34) & _
                "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "Insert" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & "><inputColumns>")
            ' The first mapping takes lineage 12 (FECHA from output 6) into destination column 44.
            ' readOnly means the value passes through unchanged. The link to the source is the
            ' lineageId; the empty name is not used for matching.
            sw.WriteLine("<inputColumn id=" & Chr(34) & _
                "50" & Chr(34) & " name=" & Chr(34) & _
                "" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "12" & Chr(34) & " usageType=" & Chr(34) & _
                "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "44" & Chr(34) & "/>")
            ' Maps lineage 15 (CLAVE_TRABAJADOR) into destination column 45.
            sw.WriteLine("<inputColumn id=" & Chr(34) & _
                "51" & Chr(34) & " name=" & Chr(34) & _
                "" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "15" & Chr(34) & " usageType=" & Chr(34) & _
                "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "45" & Chr(34) & "/>")
            ' Maps lineage 18 (CLAVE_AUSENTISMO) into destination column 46.
            sw.WriteLine("<inputColumn id=" & Chr(34) & _
                "52" & Chr(34) & " name=" & Chr(34) & _
                "" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "18" & Chr(34) & " usageType=" & Chr(34) & _
                "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "46" & Chr(34) & "/>")
            ' Maps lineage 21 (TIEMPO) into destination column 47.
            sw.WriteLine("<inputColumn id=" & Chr(34) & _
                "53" & Chr(34) & " name=" & Chr(34) & _
                "" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "21" & Chr(34) & " usageType=" & Chr(34) & _
                "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "47" & Chr(34) & "/>")
            ' Maps lineage 24 (CLAVE_CAUSA) into destination column 48. This gives five mappings,
            ' one for each source output column, so every source value has a destination column.
            sw.WriteLine("<inputColumn id=" & Chr(34) & _
                "54" & Chr(34) & " name=" & Chr(34) & _
                "" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "24" & Chr(34) & " usageType=" & Chr(34) & _
                "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "48" & Chr(34) & "/>")
            ' Closes the input column list and opens the description of the destination table's
            ' columns. isUsed True makes validation check those columns against the table.
            sw.WriteLine("</inputColumns><externalMetadataColumns isUsed=" & Chr(34) & _
                "True" & Chr(34) & ">")
            ' Destination FECHA, id 44, is a timestamp like source column 12. Because the types
            ' already match, no conversion step is needed between the two components.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "44" & Chr(34) & " name=" & Chr(34) & _
                "FECHA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "dbTimeStamp" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Destination CLAVE_TRABAJADOR, id 45, has length 20, the same as the source column. A
            ' value that passed the source's length check therefore fits here too.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "45" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_TRABAJADOR" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Destination CLAVE_AUSENTISMO, id 46, has length 2, the same as the source.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "46" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_AUSENTISMO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "2" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Destination TIEMPO, id 47, is r8 like the source.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "47" & Chr(34) & " name=" & Chr(34) & _
                "TIEMPO" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "r8" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' Destination CLAVE_CAUSA, id 48, has length 20. This string closes the external list
            ' and input 40.
            sw.WriteLine("<externalMetadataColumn id=" & Chr(34) & _
                "48" & Chr(34) & " name=" & Chr(34) & _
                "CLAVE_CAUSA" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "20" & Chr(34) & " dataType=" & Chr(34) & _
                "wstr" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & "/></externalMetadataColumns></input>")
            ' Ends the destination's inputs; only its error output remains to be declared.
            sw.WriteLine("</inputs>")
            ' The destination declares one output, its error output.
            sw.WriteLine("<outputs>")
            ' Error output 41 is synchronous with input 40 (synchronousInputId 40), so it could
            ' only carry rows rejected by that input. Since no path starts from it and the input
            ' uses FailComponent, it receives nothing in this package.
            sw.WriteLine("<output id=" & Chr(34) & _
                "41" & Chr(34) & " name=" & Chr(34) & _
                "OLE DB Destination Error Output" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " exclusionGroup=" & Chr(34) & _
                "1" & Chr(34) & " synchronousInputId=" & Chr(34) & _
                "40" & Chr(34) & " deleteOutputOnPathDetached=" & Chr(34) & _
                "false" & Chr(34) & " hasSideEffects=" & Chr(34) & _
                "false" & Chr(34) & " dangling=" & Chr(34) & _
                "false" & Chr(34) & " isErrorOut=" & Chr(34) & _
                "true" & Chr(34) & " isSorted=" & Chr(34) & _
                "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & "><outputColumns>")
            ' ErrorCode of the destination error output, with specialFlags 1, following the same
            ' convention as the source's error output.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "42" & Chr(34) & " name=" & Chr(34) & _
                "ErrorCode" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "42" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "i4" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "1" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/>")
            ' ErrorColumn, with specialFlags 2. This string closes the error output and its unused
            ' external list.
            sw.WriteLine("<outputColumn id=" & Chr(34) & _
                "43" & Chr(34) & " name=" & Chr(34) & _
                "ErrorColumn" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " lineageId=" & Chr(34) & _
                "43" & Chr(34) & " precision=" & Chr(34) & _
                "0" & Chr(34) & " scale=" & Chr(34) & _
                "0" & Chr(34) & " length=" & Chr(34) & _
                "0" & Chr(34) & " dataType=" & Chr(34) & _
                "i4" & Chr(34) & " codePage=" & Chr(34) & _
                "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & _
                "0" & Chr(34) & " comparisonFlags=" & Chr(34) & _
                "0" & Chr(34) & " specialFlags=" & Chr(34) & _
                "2" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & _
                "" & Chr(34) & " errorRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & _
                "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & _
                "0" & Chr(34) & "/></outputColumns><externalMetadataColumns isUsed=" & Chr(34) & _
                "False" & Chr(34) & "/></output>")
            ' Ends the destination's outputs.
            sw.WriteLine("</outputs>")
            ' Ends destination component 27.
            sw.WriteLine("</component>")
            ' Ends the component list; both components are now fully declared.
            sw.WriteLine("</components>")
            ' The paths block holds the one link between the two components.
            sw.WriteLine("<paths>")
            ' Path 49 is the only path. startId and endId are output and input ids, not component
            ' ids. 6 is the source's DataReader Output and 40 is the Destination Input, so rows
            ' flow from component 1 to component 27 and nowhere else.
            sw.WriteLine("<path id=" & Chr(34) & _
                "49" & Chr(34) & " name=" & Chr(34) & _
                "DataReader Output" & Chr(34) & " description=" & Chr(34) & _
                "" & Chr(34) & " startId=" & Chr(34) & _
                "6" & Chr(34) & " endId=" & Chr(34) & _
                "40" & Chr(34) & "/>")
            ' Closes the paths, the pipeline, ObjectData and the data flow executable opened
            ' before the header written at the Data Flow section. After this, only package-level
            ' elements remain open.
            sw.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")
            ' Writes the precedence constraint, then the package's own name and identity, then the
            ' closing tag of the package element opened by the first write. In the constraint,
            ' IsFrom -1 marks the preparation task as the one that runs first and IsFrom 0 marks
            ' the data flow as the one that follows. Value 0 is the success result and EvalOp 2
            ' evaluates the constraint alone, so rows are loaded only after the truncate succeeds.
            ' Write is used instead of WriteLine, so the file ends without a trailing newline.
            sw.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=" & Chr(34) & _
                     "Value" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "EvalOp" & Chr(34) & ">2</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "LogicalAnd" & Chr(34) & ">-1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "Expression" & Chr(34) & "></DTS:Property><DTS:Executable IDREF=" & Chr(34) & _
                   "{8BEBF51F-4C44-4B6C-BEBB-38E5B0588999}" & Chr(34) & " DTS:IsFrom=" & Chr(34) & _
                   "-1" & Chr(34) & "/><DTS:Executable IDREF=" & Chr(34) & _
                   "{390BEEB1-FA8B-4139-A122-8F323E0F5639}" & Chr(34) & " DTS:IsFrom=" & Chr(34) & _
                   "0" & Chr(34) & "/><DTS:Property DTS:Name=" & Chr(34) & _
                   "ObjectName" & Chr(34) & ">{3F5DAFAC-3FE0-4DBF-A090-CE8DF06993DB}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "DTSID" & Chr(34) & ">{3F5DAFAC-3FE0-4DBF-A090-CE8DF06993DB}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "Description" & Chr(34) & "></DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "CreationName" & Chr(34) & "></DTS:Property></DTS:PrecedenceConstraint><DTS:Property DTS:Name=" & Chr(34) & _
                   "ObjectName" & Chr(34) & ">" & "prosesoTRABAUSE" & "</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "DTSID" & Chr(34) & ">{B599FA10-60A7-484A-BA9F-B90777B1BEE4}</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "Description" & Chr(34) & ">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "CreationName" & Chr(34) & ">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & _
                   "DisableEventHandlers" & Chr(34) & ">0</DTS:Property></DTS:Executable>")

            ' Close flushes the buffered text and releases the file. This has to happen before the
            ' file is opened on the next line; otherwise the opened program could find the file
            ' still locked or read only part of the XML.
            sw.Close()
            ' Passing a document path to Process.Start opens it with whatever program the system
            ' associates with the .dtsx extension. The call returns without waiting for that
            ' program to finish.
            Process.Start("C:\" & tabla & ".dtsx")
            ' The modal box is the only wait between launching the package and deleting it. Its
            ' Spanish text asks the user to press the button once the file has finished running.
            ' The delete below therefore relies on the user not pressing OK early.
            System.Windows.Forms.MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Kill removes the package, so the file exists on disk only between writing and this
            ' delete. If the launch above throws, execution jumps to the Catch and this line is
            ' skipped, which leaves the file in place.
            Kill("C:\" & tabla & ".dtsx")
        Catch ex As Exception
            ' The method name is put before the exception text so the user can see where the
            ' failure came from. No exception is rethrown to the caller.
            System.Windows.Forms.MessageBox.Show("MOD_DTSX.AusentismosDTSX :" & ex.Message)
        End Try
    End Sub

End Module
End Namespace
