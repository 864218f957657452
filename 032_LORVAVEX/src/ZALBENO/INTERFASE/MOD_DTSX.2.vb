' Builds an Integration Services package as a .dtsx file, opens that file through the Windows
' shell, and deletes it once the user says the run is over. CentroCostosDTSX writes the XML in
' document order. It writes package properties, then an ODBC connection manager for the source and
' an OLE DB connection manager for the destination. Next come an Execute SQL task that truncates
' the destination table and a data flow that copies three columns. Last is a precedence constraint
' that puts the truncate before the copy. The module fields servidor, base and usuario are read
' into the XML, so callers assign them before the call. Identifiers written in one block are
' referenced from other blocks, so they must change together.
Imports Procnasa.Cfd.Comun
Imports System.Windows.Forms
Imports system.IO
Imports Microsoft.VisualBasic.Devices

Namespace ZALBENO.INTERFASE
Partial Module MOD_DTSX
#Region "VARIABLES"
    ''' <summary>
    ''' Shared state read by CentroCostosDTSX, which never assigns these fields. servidor and
    ''' usuario go into the creator properties. servidor and base form the OLE DB connection string.
    ''' base also names the database holding prosesoCENTCOST in both the truncate and the
    ''' destination. With servidor "SRV01" and base "Nomina", the connection string begins "Data
    ''' Source=SRV01;Initial Catalog=Nomina;".
    ''' </summary>
    Friend servidor, base, usuario As String
#End Region
    ''' <summary>
    ''' tabla only chooses the file name. The query text, the source table CENTCOST and the
    ''' destination prosesoCENTCOST are fixed, so every call produces the same package apart from
    ''' the server, database and user fields. A tabla of "CENTCOST" gives the path C:\CENTCOST.dtsx,
    ''' which is written, launched and deleted in that order.
    ''' </summary>
    Public Sub CentroCostosDTSX(ByVal tabla As String)
        ' The StreamWriter(path) constructor creates the file or overwrites an existing one. It is
        ' built before the Try block, so an exception from opening the file goes to the caller and
        ' not to the message box in the Catch.
        Dim DTSX As New StreamWriter("C:\" & tabla & ".dtsx")
        ' Any exception from writing the XML, starting the process or deleting the file ends up in
        ' the single Catch below. The Catch reports it and then returns normally.
        Try

            DTSX.WriteLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>" & "<DTS:Executable " & _
                            "xmlns:DTS=" & Chr(34) & "www.microsoft.com/SqlServer/Dts" & Chr(34) & _
                            " DTS:ExecutableType=" & Chr(34) & "MSDTS.Package.1" & Chr(34) & ">" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "PackageFormatVersion" & Chr(34) & ">2</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "VersionComments" & Chr(34) & "></DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "CreatorName" & Chr(34) & ">" & servidor & "\" & usuario & "</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "CreatorComputerName" & Chr(34) & ">" & servidor & "</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "CreationDate" & Chr(34) & " DTS:DataType=" & Chr(34) & "7" & Chr(34) & ">7/2/2008 10:17:15 AM</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "PackageType" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ProtectionLevel" & Chr(34) & ">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "MaxConcurrentExecutables" & Chr(34) & ">-1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "PackagePriorityClass" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "VersionMajor" & Chr(34) & ">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "VersionMinor" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "VersionBuild" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "VersionGUID" & Chr(34) & ">{0A65BF9B-A4D5-4AD0-BEAC-7956CF39FDDD}</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "EnableConfig" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "CheckpointFileName" & Chr(34) & "></DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "SaveCheckpoints" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "CheckpointUsage" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "SuppressConfigurationWarnings" & Chr(34) & ">0</DTS:Property>")

            '---------------ODBC-------------------
            DTSX.WriteLine("<DTS:ConnectionManager>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DelayValidation" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ObjectName" & Chr(34) & ">DataReaderSrc</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DTSID" & Chr(34) & ">{A2F2FC1A-C8FD-47CD-BB73-2D5F5707AFB3}</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "Description" & Chr(34) & "></DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "CreationName" & Chr(34) & ">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, " & _
            "Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property><DTS:ObjectData>" & _
            "<DTS:ConnectionManager>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ConnectionString" & Chr(34) & ">Dsn=odbcPROSESO;</DTS:Property>" & _
            "</DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")

            '---------------OLEDB-------------------------
            DTSX.WriteLine("<DTS:ConnectionManager>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DelayValidation" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ObjectName" & Chr(34) & ">DestinationConnectionOLEDB</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DTSID" & Chr(34) & ">{042A71D8-4014-421F-B5D8-9DD2FB7FB47B}</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "Description" & Chr(34) & "></DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "CreationName" & Chr(34) & ">OLEDB</DTS:Property><DTS:ObjectData>" & _
            "<DTS:ConnectionManager>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "Retain" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ConnectionString" & Chr(34) & ">" & _
            "Data Source=" & servidor & ";Initial Catalog=" & base & ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;" & _
            "</DTS:Property></DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ForceExecValue" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ExecValue" & Chr(34) & " DTS:DataType=" & Chr(34) & "3" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ForceExecutionResult" & Chr(34) & ">-1</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "Disabled" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "FailPackageOnFailure" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "FailParentOnFailure" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "MaxErrorCount" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ISOLevel" & Chr(34) & ">1048576</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "LocaleID" & Chr(34) & ">2058</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "TransactionOption" & Chr(34) & ">1</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DelayValidation" & Chr(34) & ">0</DTS:Property>")

            '---------------SQL 1---------------------------
            DTSX.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=" & Chr(34) & "LoggingMode" & Chr(34) & ">0</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & "FilterKind" & Chr(34) & ">1</DTS:Property><DTS:Property DTS:Name=" & Chr(34) & "EventFilter" & Chr(34) & " DTS:DataType=" & Chr(34) & "8" & Chr(34) & "></DTS:Property></DTS:LoggingOptions>")
            ' Starts the Execute SQL task element, which the next WriteLine completes. The two
            ' writes must stay adjacent and in this order. The next write closes the element with
            ' </DTS:Executable>, and the data flow that follows is a sibling executable inside the
            ' package root. FailPackageOnFailure is 1 here, as it is for the data flow, while the
            ' OLE DB block wrote 0 for its properties.
            DTSX.WriteLine("<DTS:Executable DTS:ExecutableType=" & Chr(34) & "Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91" & Chr(34) & ">" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ExecutionLocation" & Chr(34) & ">0</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ExecutionAddress" & Chr(34) & "></DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "TaskContact" & Chr(34) & ">Execute SQL Task; Microsoft Corporation; " & _
        "Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;" & _
        "http://www.microsoft.com/sql/support/default.asp;1</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ForceExecValue" & Chr(34) & ">0</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ExecValue" & Chr(34) & " DTS:DataType=" & Chr(34) & "3" & Chr(34) & ">0</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ForceExecutionResult" & Chr(34) & ">-1</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "Disabled" & Chr(34) & ">0</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "FailPackageOnFailure" & Chr(34) & ">1</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "FailParentOnFailure" & Chr(34) & ">0</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "MaxErrorCount" & Chr(34) & ">1</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ISOLevel" & Chr(34) & ">1048576</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "LocaleID" & Chr(34) & ">-1</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "TransactionOption" & Chr(34) & ">1</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "DelayValidation" & Chr(34) & ">0</DTS:Property>")

            ' The SQL task's DTSID {235766D5-965E-4D9F-97CC-3BAA02FB9D8A} is the "from" side of
            ' the precedence constraint written at the end, and it must stay identical in both
            ' places. SQLTask:Connection must equal the OLE DB manager's DTSID, so the TRUNCATE
            ' runs against the same server and catalog that receive the rows. Replace doubles
            ' every "]" in base so the name stays one bracketed identifier: a base of Ventas]2 is
            ' written as [Ventas]]2]. &#xA; is the XML reference for a line feed, so the statement
            ' text holds TRUNCATE, a new line, GO and a new line. base goes into an XML attribute
            ' without escaping, so it can only hold characters that are valid in an attribute
            ' value as they stand.
            DTSX.WriteLine("<DTS:LoggingOptions>" & _
                "<DTS:Property DTS:Name=" & Chr(34) & "LoggingMode" & Chr(34) & ">0</DTS:Property>" & _
                "<DTS:Property DTS:Name=" & Chr(34) & "FilterKind" & Chr(34) & ">1</DTS:Property>" & _
                "<DTS:Property DTS:Name=" & Chr(34) & "EventFilter" & Chr(34) & " DTS:DataType=" & Chr(34) & "8" & Chr(34) & "></DTS:Property>" & _
                "</DTS:LoggingOptions>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "ObjectName" & Chr(34) & ">Preparation SQL Task</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "DTSID" & Chr(34) & ">{235766D5-965E-4D9F-97CC-3BAA02FB9D8A}</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "Description" & Chr(34) & "></DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "CreationName" & Chr(34) & ">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, " & _
        "Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property>" & _
        "<DTS:Property DTS:Name=" & Chr(34) & "DisableEventHandlers" & Chr(34) & ">0</DTS:Property>" & _
        "<DTS:ObjectData>" & _
        "<SQLTask:SqlTaskData SQLTask:Connection=" & Chr(34) & "{042A71D8-4014-421F-B5D8-9DD2FB7FB47B}" & Chr(34) & " SQLTask:TimeOut=" & Chr(34) & "0" & Chr(34) & " " & _
        "SQLTask:IsStoredProc=" & Chr(34) & "False" & Chr(34) & " SQLTask:SqlStmtSourceType=" & Chr(34) & "DirectInput" & Chr(34) & " SQLTask:SqlStatementSource=" & Chr(34) & "TRUNCATE TABLE [" & Replace(base, "]", "]]") & "].[dbo].[prosesoCENTCOST]&#xA;GO&#xA;" & Chr(34) & " SQLTask:ResultType=" & Chr(34) & "ResultSetType_None" & Chr(34) & " xmlns:SQLTask=" & Chr(34) & "www.microsoft.com/sqlserver/dts/tasks/sqltask" & Chr(34) & "/>" & _
        "</DTS:ObjectData></DTS:Executable>")

            '---------PIPELINE------------------------
            DTSX.WriteLine("<DTS:Executable DTS:ExecutableType=" & Chr(34) & "DTS.Pipeline" & Chr(34) & ">" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ExecutionLocation" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ExecutionAddress" & Chr(34) & "></DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "TaskContact" & Chr(34) & "></DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ForceExecValue" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ExecValue" & Chr(34) & " DTS:DataType=" & Chr(34) & "3" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ForceExecutionResult" & Chr(34) & ">-1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "Disabled" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "FailPackageOnFailure" & Chr(34) & ">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "FailParentOnFailure" & Chr(34) & ">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "MaxErrorCount" & Chr(34) & ">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "ISOLevel" & Chr(34) & ">1048576</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "LocaleID" & Chr(34) & ">-1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "TransactionOption" & Chr(34) & ">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=" & Chr(34) & "DelayValidation" & Chr(34) & ">0</DTS:Property>")
            ' Completes the Data Flow Task header and opens the pipeline element, which stays open
            ' until the paths are closed further down. The DTSID {103DCA0C-...} is the "to" side
            ' of the precedence constraint, so it must match the IDREF written there.
            ' defaultBufferSize 10485760 equals 10 × 1024 × 1024. Each buffer holds at most
            ' defaultBufferMaxRows 10000 rows.
            DTSX.WriteLine("<DTS:LoggingOptions>" & _
                "<DTS:Property DTS:Name=" & Chr(34) & "LoggingMode" & Chr(34) & ">0</DTS:Property>" & _
                "<DTS:Property DTS:Name=" & Chr(34) & "FilterKind" & Chr(34) & ">1</DTS:Property>" & _
                "<DTS:Property DTS:Name=" & Chr(34) & "EventFilter" & Chr(34) & " DTS:DataType=" & Chr(34) & "8" & Chr(34) & "></DTS:Property>" & _
                "</DTS:LoggingOptions>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "ObjectName" & Chr(34) & ">Data Flow Task</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DTSID" & Chr(34) & ">{103DCA0C-F6D1-490D-96CC-EB8FB26F069C}</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "Description" & Chr(34) & "></DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "CreationName" & Chr(34) & ">DTS.Pipeline</DTS:Property>" & _
            "<DTS:Property DTS:Name=" & Chr(34) & "DisableEventHandlers" & Chr(34) & ">0</DTS:Property>" & _
            "<DTS:ObjectData>" & _
            "<pipeline id=" & Chr(34) & "0" & Chr(34) & " name=" & Chr(34) & "pipelineXml" & Chr(34) & " description=" & Chr(34) & "pipelineXml" & Chr(34) & " defaultBufferMaxRows=" & Chr(34) & "10000" & Chr(34) & " engineThreads=" & Chr(34) & "5" & Chr(34) & " defaultBufferSize=" & Chr(34) & "10485760" & Chr(34) & " BLOBTempStoragePath=" & Chr(34) & "" & Chr(34) & " bufferTempStoragePath=" & Chr(34) & "" & Chr(34) & " runInOptimizedMode=" & Chr(34) & "true" & Chr(34) & ">")
            ' The pipeline has two components, the source with id 1 and the destination with id
            ' 21. Every id, lineageId and externalMetadataColumnId inside the pipeline is a number
            ' that other elements refer to. Renumbering one means updating every attribute that
            ' points at it.
            DTSX.WriteLine("<components>")
            ' The source component reads through a .NET provider. Its connection, output, columns
            ' and external metadata are written in the lines that follow, and it is closed by the
            ' first </component>.
            DTSX.WriteLine("<component id=" & Chr(34) & "1" & Chr(34) & " name=" & Chr(34) & "Source - Query" & Chr(34) & " componentClassID=" & Chr(34) & "{BF01D463-7089-41EE-8F05-0A6DC17CE633}" & Chr(34) & " description=" & Chr(34) & "Extracts data from a relational database by using a .NET provider." & Chr(34) & " localeId=" & Chr(34) & "-1" & Chr(34) & " usesDispositions=" & Chr(34) & "true" & Chr(34) & " validateExternalMetadata=" & Chr(34) & "True" & Chr(34) & " version=" & Chr(34) & "1" & Chr(34) & " pipelineVersion=" & Chr(34) & "0" & Chr(34) & " contactInfo=" & Chr(34) & "Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1" & Chr(34) & ">")
            DTSX.WriteLine("<properties>")
            ' The extraction query is fixed text and does not depend on tabla or base. The three
            ' columns it returns are described below by name and length (20, 60, 20 wide strings),
            ' and the destination mapping relies on those declarations.
            DTSX.WriteLine("<property id=" & Chr(34) & "7" & Chr(34) & " name=" & Chr(34) & "SqlCommand" & Chr(34) & " dataType=" & Chr(34) & "System.String" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies the SQL statement used by the component to extract data." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "Notify" & Chr(34) & ">SELECT * FROM CENTCOST</property>")
            ' UserComponentTypeName names the managed adapter class that implements this source.
            ' The assembly reference is written as literal text.
            DTSX.WriteLine("<property id=" & Chr(34) & "11" & Chr(34) & " name=" & Chr(34) & "UserComponentTypeName" & Chr(34) & " dataType=" & Chr(34) & "System.String" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            DTSX.WriteLine("<connections>")
            ' connectionManagerID must equal the ObjectName of the ODBC connection manager written
            ' near the top, "DataReaderSrc". That manager points at the DSN odbcPROSESO, so
            ' renaming either side breaks the link.
            DTSX.WriteLine("<connection id=" & Chr(34) & "5" & Chr(34) & " name=" & Chr(34) & "IDbConnection" & Chr(34) & " description=" & Chr(34) & "Managed connection manager" & Chr(34) & " connectionManagerID=" & Chr(34) & "DataReaderSrc" & Chr(34) & "/></connections>")
            DTSX.WriteLine("<outputs>")
            ' Normal output with id 6. The only path in the pipeline starts at this id, so
            ' changing it means changing the path's startId as well.
            DTSX.WriteLine("<output id=" & Chr(34) & "6" & Chr(34) & " name=" & Chr(34) & "DataReader Output" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " exclusionGroup=" & Chr(34) & "0" & Chr(34) & " synchronousInputId=" & Chr(34) & "0" & Chr(34) & " deleteOutputOnPathDetached=" & Chr(34) & "false" & Chr(34) & " hasSideEffects=" & Chr(34) & "false" & Chr(34) & " dangling=" & Chr(34) & "false" & Chr(34) & " isErrorOut=" & Chr(34) & "false" & Chr(34) & " isSorted=" & Chr(34) & "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & "><outputColumns>")
            ' CLAVE_CENTR_COSTO uses lineageId 12, the number the destination input column reads
            ' from. externalMetadataColumnId 14 links it to the external metadata column with id
            ' 14 below. Conversion errors and truncations on this column fail the component rather
            ' than redirecting the row.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "12" & Chr(34) & " name=" & Chr(34) & "CLAVE_CENTR_COSTO" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "12" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "14" & Chr(34) & "/>")
            ' DESCRIPCION uses lineageId 15 and is the only 60-character column. It is linked to
            ' external metadata id 17, and the destination reads it through lineageId 15.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "15" & Chr(34) & " name=" & Chr(34) & "DESCRIPCION" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "15" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "60" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "17" & Chr(34) & "/>")
            ' CUENTA uses lineageId 18 and links to external metadata id 20. The same string
            ' closes the output column list and opens the external metadata list for output 6.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "18" & Chr(34) & " name=" & Chr(34) & "CUENTA" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "18" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "Conversion" & Chr(34) & " errorRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "20" & Chr(34) & "/></outputColumns><externalMetadataColumns isUsed=" & Chr(34) & "True" & Chr(34) & ">")
            ' The external metadata entries 14, 17 and 20 repeat each column's name, type and
            ' length. They must stay in step with the output columns that point at them.
            DTSX.WriteLine("<externalMetadataColumn id=" & Chr(34) & "14" & Chr(34) & " name=" & Chr(34) & "CLAVE_CENTR_COSTO" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & "/>")
            DTSX.WriteLine("<externalMetadataColumn id=" & Chr(34) & "17" & Chr(34) & " name=" & Chr(34) & "DESCRIPCION" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "60" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & "/>")
            DTSX.WriteLine("<externalMetadataColumn id=" & Chr(34) & "20" & Chr(34) & " name=" & Chr(34) & "CUENTA" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & "/></externalMetadataColumns></output>")
            ' Error output with id 8. No path starts here, because the only path leaves output 6,
            ' and the three data columns use FailComponent. So in this package rows are never
            ' routed to this output.
            DTSX.WriteLine("<output id=" & Chr(34) & "8" & Chr(34) & " name=" & Chr(34) & "DataReader Error Output" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " exclusionGroup=" & Chr(34) & "0" & Chr(34) & " synchronousInputId=" & Chr(34) & "0" & Chr(34) & " deleteOutputOnPathDetached=" & Chr(34) & "false" & Chr(34) & " hasSideEffects=" & Chr(34) & "false" & Chr(34) & " dangling=" & Chr(34) & "false" & Chr(34) & " isErrorOut=" & Chr(34) & "true" & Chr(34) & " isSorted=" & Chr(34) & "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & "><outputColumns>")
            ' The error output carries its own copies of the data columns under new lineage ids
            ' 13, 16 and 19. These ids must differ from 12, 15 and 18 because lineage ids are
            ' unique within the pipeline.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "13" & Chr(34) & " name=" & Chr(34) & "CLAVE_CENTR_COSTO" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "13" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/>")
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "16" & Chr(34) & " name=" & Chr(34) & "DESCRIPCION" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "16" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "60" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/>")
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "19" & Chr(34) & " name=" & Chr(34) & "CUENTA" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "19" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "0" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/>")
            ' Besides the data columns, the error output carries two integer columns, ErrorCode
            ' (lineageId 9) and ErrorColumn (lineageId 10). Together they bring the error output
            ' to five columns.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "9" & Chr(34) & " name=" & Chr(34) & "ErrorCode" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "9" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "0" & Chr(34) & " dataType=" & Chr(34) & "i4" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "1" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/>")
            ' Closes the error output with an empty external metadata list marked unused, then the
            ' component's outputs follow.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "10" & Chr(34) & " name=" & Chr(34) & "ErrorColumn" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "10" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "0" & Chr(34) & " dataType=" & Chr(34) & "i4" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "2" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/></outputColumns><externalMetadataColumns isUsed=" & Chr(34) & "False" & Chr(34) & "/></output>")
            DTSX.WriteLine("</outputs>")
            DTSX.WriteLine("</component>")
            ' Starts the OLE DB destination, component id 21, which writes into prosesoCENTCOST.
            ' It is closed by the second </component>, and then the components list ends.
            DTSX.WriteLine("<component id=" & Chr(34) & "21" & Chr(34) & " name=" & Chr(34) & "Destination - prosesoCENTCOST" & Chr(34) & " componentClassID=" & Chr(34) & "{E2568105-9550-4F71-A638-B7FE42E66922}" & Chr(34) & " description=" & Chr(34) & "OLE DB Destination" & Chr(34) & " localeId=" & Chr(34) & "-1" & Chr(34) & " usesDispositions=" & Chr(34) & "true" & Chr(34) & " validateExternalMetadata=" & Chr(34) & "True" & Chr(34) & " version=" & Chr(34) & "4" & Chr(34) & " pipelineVersion=" & Chr(34) & "0" & Chr(34) & " contactInfo=" & Chr(34) & "OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4" & Chr(34) & ">")
            DTSX.WriteLine("<properties>")
            ' According to the description attribute written here, a CommandTimeout of 0 means the
            ' command never times out.
            DTSX.WriteLine("<property id=" & Chr(34) & "22" & Chr(34) & " name=" & Chr(34) & "CommandTimeout" & Chr(34) & " dataType=" & Chr(34) & "System.Int32" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "The number of seconds before a command times out.  A value of 0 indicates an infinite time-out." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">0</property>")
            ' The destination table name is built the same way as in the truncate statement. A
            ' base of "Nomina" gives [Nomina].[dbo].[prosesoCENTCOST]. Both strings must name the
            ' same table for the load to start from the emptied table.
            DTSX.WriteLine("<property id=" & Chr(34) & "23" & Chr(34) & " name=" & Chr(34) & "OpenRowset" & Chr(34) & " dataType=" & Chr(34) & "System.String" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies the name of the database object used to open a rowset." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">[" & Replace(base, "]", "]]") & "].[dbo].[prosesoCENTCOST]</property>")
            ' OpenRowsetVariable and the SqlCommand below are written empty. The destination is
            ' identified only by the OpenRowset name above.
            DTSX.WriteLine("<property id=" & Chr(34) & "24" & Chr(34) & " name=" & Chr(34) & "OpenRowsetVariable" & Chr(34) & " dataType=" & Chr(34) & "System.String" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies the variable that contains the name of the database object used to open a rowset." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & "></property>")
            DTSX.WriteLine("<property id=" & Chr(34) & "25" & Chr(34) & " name=" & Chr(34) & "SqlCommand" & Chr(34) & " dataType=" & Chr(34) & "System.String" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "The SQL command to be executed." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & "></property>")
            ' DefaultCodePage is 1252 and AlwaysUseDefaultCodePage is false. Per their
            ' descriptions, the default is used only when the source gives no code page
            ' information.
            DTSX.WriteLine("<property id=" & Chr(34) & "26" & Chr(34) & " name=" & Chr(34) & "DefaultCodePage" & Chr(34) & " dataType=" & Chr(34) & "System.Int32" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies the column code page to use when code page information is unavailable from the data source." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">1252</property>")
            DTSX.WriteLine("<property id=" & Chr(34) & "27" & Chr(34) & " name=" & Chr(34) & "AlwaysUseDefaultCodePage" & Chr(34) & " dataType=" & Chr(34) & "System.Boolean" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Forces the use of the DefaultCodePage property value when describing character data." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">false</property>")
            DTSX.WriteLine("<property id=" & Chr(34) & "28" & Chr(34) & " name=" & Chr(34) & "AccessMode" & Chr(34) & " dataType=" & Chr(34) & "System.Int32" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies the mode used to access the database." & Chr(34) & " typeConverter=" & Chr(34) & "AccessMode" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">3</property>")
            DTSX.WriteLine("<property id=" & Chr(34) & "30" & Chr(34) & " name=" & Chr(34) & "FastLoadKeepIdentity" & Chr(34) & " dataType=" & Chr(34) & "System.Boolean" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">false</property>")
            ' Per its description, a false FastLoadKeepNulls makes null source values take the
            ' destination column's default rather than NULL when fast load is on. The
            ' FastLoadKeepIdentity line above works the same way for identity columns.
            DTSX.WriteLine("<property id=" & Chr(34) & "31" & Chr(34) & " name=" & Chr(34) & "FastLoadKeepNulls" & Chr(34) & " dataType=" & Chr(34) & "System.Boolean" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">false</property>")
            ' Fast load options TABLOCK and CHECK_CONSTRAINTS are passed through to the insert as
            ' written.
            DTSX.WriteLine("<property id=" & Chr(34) & "32" & Chr(34) & " name=" & Chr(34) & "FastLoadOptions" & Chr(34) & " dataType=" & Chr(34) & "System.String" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies options to be used with fast load.  Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">TABLOCK,CHECK_CONSTRAINTS</property>")
            ' Per the description, 0 means a single commit at the end of the insertion, not one
            ' commit per batch.
            DTSX.WriteLine("<property id=" & Chr(34) & "33" & Chr(34) & " name=" & Chr(34) & "FastLoadMaxInsertCommitSize" & Chr(34) & " dataType=" & Chr(34) & "System.Int32" & Chr(34) & " state=" & Chr(34) & "default" & Chr(34) & " isArray=" & Chr(34) & "false" & Chr(34) & " description=" & Chr(34) & "Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on." & Chr(34) & " typeConverter=" & Chr(34) & "" & Chr(34) & " UITypeEditor=" & Chr(34) & "" & Chr(34) & " containsID=" & Chr(34) & "false" & Chr(34) & " expressionType=" & Chr(34) & "None" & Chr(34) & ">0</property></properties>")
            DTSX.WriteLine("<connections>")
            ' connectionManagerID must equal "DestinationConnectionOLEDB", the ObjectName of the
            ' OLE DB manager. That is also the manager whose DTSID the truncate task uses, so the
            ' delete and the insert reach the same server and catalog.
            DTSX.WriteLine("<connection id=" & Chr(34) & "29" & Chr(34) & " name=" & Chr(34) & "OleDbConnection" & Chr(34) & " description=" & Chr(34) & "The OLE DB runtime connection used to access the database." & Chr(34) & " connectionManagerID=" & Chr(34) & "DestinationConnectionOLEDB" & Chr(34) & "/></connections>")
            DTSX.WriteLine("<inputs>")
            ' Input with id 34, the endId of the only path and the synchronousInputId of the
            ' destination's error output. Insert errors fail the component.
            DTSX.WriteLine("<input id=" & Chr(34) & "34" & Chr(34) & " name=" & Chr(34) & "Destination Input" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " hasSideEffects=" & Chr(34) & "true" & Chr(34) & " dangling=" & Chr(34) & "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "Insert" & Chr(34) & " errorRowDisposition=" & Chr(34) & "FailComponent" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & "><inputColumns>")
            ' Each input column is bound by lineageId to a source output column and by
            ' externalMetadataColumnId to a destination column. Lineage 12 maps to 38, 15 to 39
            ' and 18 to 40, which pairs each source column with the destination column of the same
            ' name.
            DTSX.WriteLine("<inputColumn id=" & Chr(34) & "42" & Chr(34) & " name=" & Chr(34) & "" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "12" & Chr(34) & " usageType=" & Chr(34) & "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "38" & Chr(34) & "/>")
            DTSX.WriteLine("<inputColumn id=" & Chr(34) & "43" & Chr(34) & " name=" & Chr(34) & "" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "15" & Chr(34) & " usageType=" & Chr(34) & "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "39" & Chr(34) & "/>")
            DTSX.WriteLine("<inputColumn id=" & Chr(34) & "44" & Chr(34) & " name=" & Chr(34) & "" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "18" & Chr(34) & " usageType=" & Chr(34) & "readOnly" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "40" & Chr(34) & "/>")
            ' Closes the input column list and opens the destination's external metadata list,
            ' whose ids 38, 39 and 40 are the targets of the mappings above.
            DTSX.WriteLine("</inputColumns><externalMetadataColumns isUsed=" & Chr(34) & "True" & Chr(34) & ">")
            ' Destination column CLAVE_CENTR_COSTO, 20 wide characters, with the same length as
            ' the source column that feeds it through lineage 12.
            DTSX.WriteLine("<externalMetadataColumn id=" & Chr(34) & "38" & Chr(34) & " name=" & Chr(34) & "CLAVE_CENTR_COSTO" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & "/>")
            ' Destination column DESCRIPCION, 60 wide characters, fed through lineage 15.
            DTSX.WriteLine("<externalMetadataColumn id=" & Chr(34) & "39" & Chr(34) & " name=" & Chr(34) & "DESCRIPCION" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "60" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & "/>")
            ' Destination column CUENTA, 20 wide characters, fed through lineage 18. The same
            ' string closes the external metadata list and the input element.
            DTSX.WriteLine("<externalMetadataColumn id=" & Chr(34) & "40" & Chr(34) & " name=" & Chr(34) & "CUENTA" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "20" & Chr(34) & " dataType=" & Chr(34) & "wstr" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & "/></externalMetadataColumns></input>")
            DTSX.WriteLine("</inputs>")
            DTSX.WriteLine("<outputs>")
            ' Destination error output with id 35. Its synchronousInputId of 34 ties it to the
            ' input above. Nothing connects to it, since the only path ends at the input.
            DTSX.WriteLine("<output id=" & Chr(34) & "35" & Chr(34) & " name=" & Chr(34) & "OLE DB Destination Error Output" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " exclusionGroup=" & Chr(34) & "1" & Chr(34) & " synchronousInputId=" & Chr(34) & "34" & Chr(34) & " deleteOutputOnPathDetached=" & Chr(34) & "false" & Chr(34) & " hasSideEffects=" & Chr(34) & "false" & Chr(34) & " dangling=" & Chr(34) & "false" & Chr(34) & " isErrorOut=" & Chr(34) & "true" & Chr(34) & " isSorted=" & Chr(34) & "false" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & "><outputColumns>")
            ' ErrorCode and ErrorColumn (lineage ids 36 and 37) are this error output's only
            ' columns. The ids are unique within the pipeline.
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "36" & Chr(34) & " name=" & Chr(34) & "ErrorCode" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "36" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "0" & Chr(34) & " dataType=" & Chr(34) & "i4" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "1" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/>")
            DTSX.WriteLine("<outputColumn id=" & Chr(34) & "37" & Chr(34) & " name=" & Chr(34) & "ErrorColumn" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " lineageId=" & Chr(34) & "37" & Chr(34) & " precision=" & Chr(34) & "0" & Chr(34) & " scale=" & Chr(34) & "0" & Chr(34) & " length=" & Chr(34) & "0" & Chr(34) & " dataType=" & Chr(34) & "i4" & Chr(34) & " codePage=" & Chr(34) & "0" & Chr(34) & " sortKeyPosition=" & Chr(34) & "0" & Chr(34) & " comparisonFlags=" & Chr(34) & "0" & Chr(34) & " specialFlags=" & Chr(34) & "2" & Chr(34) & " errorOrTruncationOperation=" & Chr(34) & "" & Chr(34) & " errorRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " truncationRowDisposition=" & Chr(34) & "NotUsed" & Chr(34) & " externalMetadataColumnId=" & Chr(34) & "0" & Chr(34) & "/></outputColumns><externalMetadataColumns isUsed=" & Chr(34) & "False" & Chr(34) & "/></output>")
            DTSX.WriteLine("</outputs>")
            ' Closes the destination component and, in the next line, the components list. The
            ' paths section must come after both.
            DTSX.WriteLine("</component>")
            DTSX.WriteLine("</components>")
            DTSX.WriteLine("<paths>")
            ' The only path, id 41, runs from source output 6 to destination input 34. It is what
            ' moves the rows. Its id is also distinct from every component, column and output id.
            DTSX.WriteLine("<path id=" & Chr(34) & "41" & Chr(34) & " name=" & Chr(34) & "DataReader Output" & Chr(34) & " description=" & Chr(34) & "" & Chr(34) & " startId=" & Chr(34) & "6" & Chr(34) & " endId=" & Chr(34) & "34" & Chr(34) & "/>")
            ' Closes paths, pipeline, ObjectData and the Data Flow Task element, in the reverse of
            ' the order they were opened.
            DTSX.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")

            '-------------PRECEDENCIA---------------------
            DTSX.Write("<DTS:PrecedenceConstraint>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "Value" & Chr(34) & ">0</DTS:Property>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "EvalOp" & Chr(34) & ">2</DTS:Property>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "LogicalAnd" & Chr(34) & ">-1</DTS:Property>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "Expression" & Chr(34) & "></DTS:Property>" & _
            "<DTS:Executable IDREF=" & Chr(34) & "{235766D5-965E-4D9F-97CC-3BAA02FB9D8A}" & Chr(34) & " DTS:IsFrom=" & Chr(34) & "-1" & Chr(34) & "/>" & _
            "<DTS:Executable IDREF=" & Chr(34) & "{103DCA0C-F6D1-490D-96CC-EB8FB26F069C}" & Chr(34) & " DTS:IsFrom=" & Chr(34) & "0" & Chr(34) & "/>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "ObjectName" & Chr(34) & ">{878F5FFC-22EC-496A-B00F-B3A6B1EE7BCF}</DTS:Property>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "DTSID" & Chr(34) & ">{878F5FFC-22EC-496A-B00F-B3A6B1EE7BCF}</DTS:Property>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "Description" & Chr(34) & "></DTS:Property>" & _
          "<DTS:Property DTS:Name=" & Chr(34) & "CreationName" & Chr(34) & "></DTS:Property>" & _
          "</DTS:PrecedenceConstraint>" & _
      "<DTS:Property DTS:Name=" & Chr(34) & "ObjectName" & Chr(34) & ">prosesoCENTCOST</DTS:Property>" & _
      "<DTS:Property DTS:Name=" & Chr(34) & "DTSID" & Chr(34) & ">{8F7C4904-E26C-4312-B232-B362907A7EBF}</DTS:Property>" & _
      "<DTS:Property DTS:Name=" & Chr(34) & "Description" & Chr(34) & ">SSIS Package Description</DTS:Property>" & _
      "<DTS:Property DTS:Name=" & Chr(34) & "CreationName" & Chr(34) & ">MSDTS.Package.1</DTS:Property>" & _
      "<DTS:Property DTS:Name=" & Chr(34) & "DisableEventHandlers" & Chr(34) & ">0</DTS:Property></DTS:Executable>")

            ' Closing flushes and releases the file before it is launched, so the program that
            ' opens it sees the whole package and is not blocked by this writer's handle.
            DTSX.Close()
            ' Process.Start on a file path goes through the shell, so .dtsx opens with whatever
            ' program Windows associates with that extension. The call returns without waiting for
            ' that program to finish.
            System.Diagnostics.Process.Start("C:\" & tabla & ".dtsx")
            ' This modal box is the only wait between launch and deletion. Its Spanish text asks
            ' the user to press the button once the package run has finished. The method stays
            ' blocked here until the user does.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The file is deleted as soon as the dialog closes. If the launched program still
            ' holds the file, FileSystem.Kill raises an exception, which the Catch below reports.
            FileSystem.Kill("C:\" & tabla & ".dtsx")
        Catch ex As Exception
            ' The message names the module and method, then the exception text. After it is shown
            ' the Sub returns normally, so the caller cannot tell that the package was not
            ' written, run or deleted.
            MessageBox.Show("MOD_DTSX.CentroCostosDTSX :" & ex.Message)
        End Try

    End Sub
End Module
End Namespace
