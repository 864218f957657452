' Builds a one-off SSIS package as DTSX XML, hands it to whatever program the shell associates
' with .dtsx, waits for the user, then deletes it. The package holds two connection managers: an
' ODBC source reached through a DSN and an OLE DB destination on servidor and base. It also holds
' two tasks joined by a precedence constraint: a SQL task that truncates prosesoTRABVACA, then a
' data flow that copies SELECT * FROM TRABVACA into that table. The XML is written strictly in
' document order, so the sequence of WriteLine calls is the element nesting. The numeric ids
' inside the pipeline (lineageId, externalMetadataColumnId, path startId and endId) point at each
' other and must stay consistent when any column changes.
#Region "Imports"
Imports System.IO
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.DataTable
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
#End Region

Namespace ZALBENO.INTERFASE
Partial Module MOD_DTSX

    ''' <summary>
    ''' tabla only sets the package path, C:\&lt;tabla&gt;.dtsx; for example, "TRABVACA" gives
    ''' C:\TRABVACA.dtsx. Source and destination table names are literals in the XML, so tabla
    ''' changes nothing inside the package. The whole routine runs on the caller's thread and does
    ''' not return until the user dismisses the message box.
    ''' </summary>
    Sub VacacionesDTSX(ByVal tabla As String)

        ' A StreamWriter opened on a path creates or overwrites the file and writes UTF-8 without
        ' a byte order mark, which matches the encoding-less XML declaration. Because this line
        ' sits before the Try, failing to create the file at the drive root (permissions, or
        ' characters in tabla not allowed in a file name) raises to the caller instead of reaching
        ' the Catch below.
        Dim srDtsx As New StreamWriter("C:\" & tabla & ".dtsx")

        ' A single handler covers every write, the launch, the wait and the delete. Any exception
        ' from those steps ends the routine with only a message box.
        Try

            ' Opens the root package Executable, which is closed only by the final Write near the
            ' end. servidor and usuario are spliced into CreatorName and CreatorComputerName
            ' without XML escaping, so they must be set beforehand and must not contain characters
            ' such as & or < that would break the document.
            srDtsx.WriteLine("<?xml version=""1.0""?>" & _
                        "<DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1"">" & _
                         "<DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""VersionComments""></DTS:Property>" & _
                         "<DTS:Property DTS:Name=""CreatorName"">" & servidor & "\" & usuario & "</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""CreatorComputerName"">" & servidor & "</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 5:45:40 PM</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""PackageType"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""VersionGUID"">{1A0F04EA-3ABD-4245-BF9C-2EA4AFDD9DDA}</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property>" & _
                         "<DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")

            ' The ObjectName DataReaderSrc is how the data flow source finds this manager
            ' (connectionManagerID="DataReaderSrc" further down), so the two strings must be
            ' renamed together. The connection string names only the DSN odbcPROSESO, so that ODBC
            ' data source must exist on whichever machine runs the package.
            srDtsx.WriteLine("<DTS:ConnectionManager>" & _
                         "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""DTSID"">{62161E4E-AEFA-4959-BCE3-0456D4B3DF76}</DTS:Property>" & _
                         "<DTS:Property DTS:Name=""Description""></DTS:Property>" & _
                         "<DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property>" & _
                         "<DTS:ObjectData>" & _
                            "<DTS:ConnectionManager>" & _
                              "<DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property>" & _
                            "</DTS:ConnectionManager>" & _
                         "</DTS:ObjectData>" & _
                      "</DTS:ConnectionManager>")

            ' The truncate task refers to this manager by its DTSID in SQLTask:Connection, while
            ' the destination component refers to it by the ObjectName DestinationConnectionOLEDB;
            ' both references must follow any change. Integrated Security makes the load run as
            ' the Windows account executing the package, against servidor and base. After the
            ' manager closes, the same string continues with the root package's execution
            ' properties.
            srDtsx.WriteLine("<DTS:ConnectionManager>" & _
                       "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>" & _
                       "<DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property>" & _
                       "<DTS:Property DTS:Name=""DTSID"">{A16E38BD-6F1A-446B-BE7E-5E4317A0B4C6}</DTS:Property>" & _
                       "<DTS:Property DTS:Name=""Description""></DTS:Property>" & _
                       "<DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property>" & _
                       "<DTS:ObjectData>" & _
                          "<DTS:ConnectionManager>" & _
                            "<DTS:Property DTS:Name=""Retain"">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""ConnectionString"">Data Source=" & servidor & ";Initial Catalog=" & base & ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property>" & _
                          "</DTS:ConnectionManager>" & _
                       "</DTS:ObjectData>" & _
                    "</DTS:ConnectionManager>" & _
                    "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""Disabled"">0</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property>" & _
                    "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")

            ' Package-level logging block. Two more identical blocks follow, one inside each task,
            ' because each executable carries its own LoggingOptions.
            srDtsx.WriteLine("<DTS:LoggingOptions>" & _
                             "<DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""FilterKind"">1</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property>" & _
                    "</DTS:LoggingOptions>")

            'Execute SQL Task
            srDtsx.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"">" & _
                            "<DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property>" & _
                            "<DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""Disabled"">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")

            ' &#xA; is an XML-encoded line feed, so the stored statement is TRUNCATE TABLE, a
            ' newline, GO, then a newline. The table named here must be the same one the
            ' destination's OpenRowset loads, or the reload would append to a table that was not
            ' emptied. This task's DTSID is the IDREF with IsFrom -1 in the precedence constraint.
            srDtsx.WriteLine("<DTS:LoggingOptions>" & _
                             "<DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""FilterKind"">1</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property>" & _
                            "</DTS:LoggingOptions>" & _
                            "<DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""DTSID"">{84942186-D5F4-4477-9CB0-86D52F6AF676}</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""Description""></DTS:Property>" & _
                            "<DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property>" & _
                            "<DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property>" & _
                            "<DTS:ObjectData>" & _
                            "<SQLTask:SqlTaskData SQLTask:Connection=""{A16E38BD-6F1A-446B-BE7E-5E4317A0B4C6}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" & base & "].[dbo].[prosesoTRABVACA]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/>" & _
                            "</DTS:ObjectData>" & _
                          "</DTS:Executable>")

            'Tarea Data Fow
            srDtsx.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline"">" & _
                                 "<DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""TaskContact""></DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""Disabled"">0</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property>" & _
                                 "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")

            ' Second half of the data flow task header, whose opening tag is written just above.
            ' Its DTSID is the IDREF the precedence constraint marks with IsFrom 0, making this
            ' the task that waits. The pipeline element opened at the end of this string stays
            ' open until the closing write after the paths. Its buffers hold up to 10000 rows or
            ' 10485760 bytes (10 × 1024 × 1024).
            srDtsx.WriteLine("<DTS:LoggingOptions>" & _
                             "<DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""FilterKind"">1</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property>" & _
                             "</DTS:LoggingOptions>" & _
                             "<DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""DTSID"">{4D4F88D2-BD51-4EBD-B76F-A6330ADBAB44}</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""Description""></DTS:Property>" & _
                             "<DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property>" & _
                             "<DTS:ObjectData>" & _
                             "<pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")

            'Source Query
            srDtsx.WriteLine("<components>")
            ' Component 1 is the ADO.NET DataReader source. Component, connection, output, column,
            ' input and path ids share one numbering inside the pipeline; this package uses every
            ' number from 1 to 79 exactly once, except 2 to 4, which are unused.
            srDtsx.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            ' The properties block stays open across the next two writes and is closed by the
            ' second one.
            srDtsx.WriteLine("<properties>")
            ' The query runs through the DSN connection with SELECT *. The column list declared
            ' below is fixed, so adding, removing, renaming or retyping a column in TRABVACA means
            ' editing the output columns, the external metadata and the destination mapping
            ' together.
            srDtsx.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM TRABVACA</property>")
            ' Names the managed adapter class this component hosts. The string is written verbatim
            ' and is not checked when the file is generated.
            srDtsx.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property>" & _
                             "</properties>")
            ' Links the component to a connection manager by name rather than by DTSID.
            srDtsx.WriteLine("<connections>")
            ' connectionManagerID must equal the ObjectName of the first connection manager
            ' written near the top.
            srDtsx.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/>" & _
                             "</connections>")
            ' The source declares two outputs: a normal output and an error output.
            srDtsx.WriteLine("<outputs>")
            ' Output id 6 is the startId of the single path, so the destination receives rows from
            ' this output only.
            srDtsx.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"">" & _
                             "<outputColumns>")
            ' Source columns follow a fixed id pattern per column: output column n with lineageId
            ' n, error-output copy n+1, external metadata n+2. Here FECHA_I uses 12, 13 and 14.
            ' FailComponent on conversion and truncation stops the data flow on a bad row instead
            ' of diverting it.
            srDtsx.WriteLine("<outputColumn id=""12"" name=""FECHA_I"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            ' wstr length 20 is a Unicode string of at most 20 characters. Longer values hit the
            ' truncation disposition and fail the component, so the source and destination
            ' metadata both declare 20.
            srDtsx.WriteLine("<outputColumn id=""15"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            ' i2 is a two-byte signed integer, so DURACION values must fit between -32768 and
            ' 32767 or conversion fails the component.
            srDtsx.WriteLine("<outputColumn id=""18"" name=""DURACION"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            ' r8 is an eight-byte floating point value.
            srDtsx.WriteLine("<outputColumn id=""21"" name=""PRIMA"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            ' D1 and D2 share the i2 type and the same pattern: D1 uses 24, 25, 26 and D2 uses 27,
            ' 28, 29.
            srDtsx.WriteLine("<outputColumn id=""24"" name=""D1"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/>")
            srDtsx.WriteLine("<outputColumn id=""27"" name=""D2"" description="""" lineageId=""27"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""29""/>")
            ' Column names are written exactly as the source reports them, spelling included. Both
            ' external metadata sets repeat the same name, and a mismatch with the actual column
            ' makes validation fail.
            srDtsx.WriteLine("<outputColumn id=""30"" name=""VAC_ADENLANTADAS"" description="""" lineageId=""30"" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""32""/>")
            ' PAGADAS uses ids 33, 34 and 35 under the same pattern.
            srDtsx.WriteLine("<outputColumn id=""33"" name=""PAGADAS"" description="""" lineageId=""33"" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""35""/>")
            ' DIAS_LIBRES is declared r8 like PRIMA, so fractional day counts pass through
            ' unchanged.
            srDtsx.WriteLine("<outputColumn id=""36"" name=""DIAS_LIBRES"" description="""" lineageId=""36"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""38""/>")
            ' Last output column, ids 39, 40, 41. The same string closes the output column list
            ' and opens the external metadata, which has isUsed True, so validation compares it
            ' with what the source reports.
            srDtsx.WriteLine("<outputColumn id=""39"" name=""INICIALIZA_VACA"" description="""" lineageId=""39"" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""41""/>" & _
                             "</outputColumns>" & _
                             "<externalMetadataColumns isUsed=""True"">")
            ' External metadata describes each column as the source returns it; output column 12
            ' points here through externalMetadataColumnId 14. Type and length must match the
            ' output column, or validation reports a metadata mismatch.
            srDtsx.WriteLine("<externalMetadataColumn id=""14"" name=""FECHA_I"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            ' Length 20 here matches output column 15 and destination column 60.
            srDtsx.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            ' Each entry from here to the last one sits two above its output column: 20 for 18, 23
            ' for 21, and so on.
            srDtsx.WriteLine("<externalMetadataColumn id=""20"" name=""DURACION"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""23"" name=""PRIMA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""26"" name=""D1"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""29"" name=""D2"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            ' Id 32 is referenced by output column 30.
            srDtsx.WriteLine("<externalMetadataColumn id=""32"" name=""VAC_ADENLANTADAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""35"" name=""PAGADAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""38"" name=""DIAS_LIBRES"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            ' Closing this string ends both the external metadata and the normal output 6.
            srDtsx.WriteLine("<externalMetadataColumn id=""41"" name=""INICIALIZA_VACA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0""/>" & _
                             "</externalMetadataColumns>" & _
                             "</output>")
            ' Output 8 has isErrorOut true. Every normal output column sets its dispositions to
            ' FailComponent, none to redirect, and no path starts here, so no rows ever reach this
            ' output.
            srDtsx.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"">" & _
                             "<outputColumns>")
            ' Error copies reuse the n+1 ids and carry externalMetadataColumnId 0 because they do
            ' not correspond to source metadata.
            srDtsx.WriteLine("<outputColumn id=""13"" name=""FECHA_I"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""16"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""19"" name=""DURACION"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""22"" name=""PRIMA"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""25"" name=""D1"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' Error copy of D2, id 28, one above its output column 27.
            srDtsx.WriteLine("<outputColumn id=""28"" name=""D2"" description="""" lineageId=""28"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""31"" name=""VAC_ADENLANTADAS"" description="""" lineageId=""31"" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""34"" name=""PAGADAS"" description="""" lineageId=""34"" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""37"" name=""DIAS_LIBRES"" description="""" lineageId=""37"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            srDtsx.WriteLine("<outputColumn id=""40"" name=""INICIALIZA_VACA"" description="""" lineageId=""40"" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' specialFlags 1 marks this column as the one carrying the error code of a diverted
            ' row.
            srDtsx.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' specialFlags 2 marks the error column, which identifies which input column failed.
            ' The error output has no external metadata, hence isUsed False.
            srDtsx.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>" & _
                             "</outputColumns>" & _
                             "<externalMetadataColumns isUsed=""False""/>" & _
                             "</output>")
            ' Closes both source outputs. Component 1 has no inputs section because a source takes
            ' no rows in.
            srDtsx.WriteLine("</outputs>")
            ' The source component ends here. The destination component follows inside the same
            ' components element.
            srDtsx.WriteLine("</component>")

            'Destination - prosesoTRABVACA
            srDtsx.WriteLine("<component id=""42"" name=""Destination - prosesoTRABVACA"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")
            ' Properties of OLE DB destination component 42.
            srDtsx.WriteLine("<properties>")
            ' 0 removes the command time limit, so a long load is never cut off by timeout.
            srDtsx.WriteLine("<property id=""43"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' Must name the same table as the TRUNCATE statement in the preparation task. base is
            ' spliced into both places, so both follow the database chosen for the destination
            ' connection.
            srDtsx.WriteLine("<property id=""44"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" & base & "].[dbo].[prosesoTRABVACA]</property>")
            ' Left empty because the table is named directly by OpenRowset above.
            srDtsx.WriteLine("<property id=""45"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            ' Empty because rows go to the table named by OpenRowset rather than through a SQL
            ' command.
            srDtsx.WriteLine("<property id=""46"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")
            ' Applies only when the provider reports no code page for a character column.
            ' AlwaysUseDefaultCodePage false on the next line keeps any code page the provider
            ' does report.
            srDtsx.WriteLine("<property id=""47"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            srDtsx.WriteLine("<property id=""48"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' The FastLoad properties that follow take effect only when fast load is on, as their
            ' own descriptions state.
            srDtsx.WriteLine("<property id=""49"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            ' With false, any identity column in prosesoTRABVACA gets values generated by the
            ' server, not copied from TRABVACA.
            srDtsx.WriteLine("<property id=""51"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' With false, a null arriving from TRABVACA becomes the destination column's default
            ' when one is defined, so adding a default to prosesoTRABVACA changes what gets
            ' stored.
            srDtsx.WriteLine("<property id=""52"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' TABLOCK locks the whole table for the bulk insert, and CHECK_CONSTRAINTS makes the
            ' server enforce check constraints on the loaded rows. A row that breaks one fails the
            ' insert, which the input disposition turns into a component failure.
            srDtsx.WriteLine("<property id=""53"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")
            ' Per the property's description, 0 issues a single commit at the end of insertion
            ' rather than committing in batches.
            srDtsx.WriteLine("<property id=""54"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>" & _
                             "</properties>")
            ' Like the source, the destination links to its manager by name, not by DTSID.
            srDtsx.WriteLine("<connections>")
            ' Must equal the ObjectName of the second connection manager.
            srDtsx.WriteLine("<connection id=""50"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/>" & _
                             "</connections>")
            ' One input. Its id 55 is the path's endId, so renumbering it means updating the path
            ' too.
            srDtsx.WriteLine("<inputs>")
            ' errorRowDisposition FailComponent on Insert means a row the server rejects stops the
            ' data flow. The error output 56 has no path and never receives rows.
            srDtsx.WriteLine("<input id=""55"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed"">" & _
                             "<inputColumns>")
            ' Input columns are matched by id, not name (their names are empty): lineageId picks
            ' the source output column and externalMetadataColumnId picks the destination column.
            ' Input 70, for example, takes lineage 12 (FECHA_I from the source) and writes it to
            ' destination metadata 59 (FECHA_I).
            srDtsx.WriteLine("<inputColumn id=""70"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""59""/>")
            ' Lineage 15 is source CLAVE_TRABAJADOR, written to destination column 60 of the same
            ' name.
            srDtsx.WriteLine("<inputColumn id=""71"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""60""/>")
            ' Every later input column follows the same pattern: input 70+k takes lineage 12+3k
            ' and writes to destination metadata 59+k, for k from 0 to 9. Here k is 2, giving
            ' DURACION.
            srDtsx.WriteLine("<inputColumn id=""72"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""61""/>")
            srDtsx.WriteLine("<inputColumn id=""73"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""62""/>")
            srDtsx.WriteLine("<inputColumn id=""74"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""63""/>")
            srDtsx.WriteLine("<inputColumn id=""75"" name="""" description="""" lineageId=""27"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""64""/>")
            ' k = 6: lineage 30 (VAC_ADENLANTADAS) goes to metadata 65.
            srDtsx.WriteLine("<inputColumn id=""76"" name="""" description="""" lineageId=""30"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""65""/>")
            srDtsx.WriteLine("<inputColumn id=""77"" name="""" description="""" lineageId=""33"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""66""/>")
            srDtsx.WriteLine("<inputColumn id=""78"" name="""" description="""" lineageId=""36"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""67""/>")
            ' k = 9: lineage 39 (INICIALIZA_VACA) goes to metadata 68, the last of the ten
            ' columns.
            srDtsx.WriteLine("<inputColumn id=""79"" name="""" description="""" lineageId=""39"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""68""/>")
            ' isUsed True makes the destination check these declarations against the real columns
            ' of prosesoTRABVACA.
            srDtsx.WriteLine("</inputColumns>" & _
                             "<externalMetadataColumns isUsed=""True"">")
            ' Destination metadata ids 59 to 68 describe prosesoTRABVACA. Each carries the same
            ' name and type as its source counterpart, so rows pass through with no conversion
            ' step in the pipeline.
            srDtsx.WriteLine("<externalMetadataColumn id=""59"" name=""FECHA_I"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            ' Length 20 matches the source, so strings arriving here have already passed the
            ' source's truncation check.
            srDtsx.WriteLine("<externalMetadataColumn id=""60"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""61"" name=""DURACION"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""62"" name=""PRIMA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""63"" name=""D1"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""64"" name=""D2"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""65"" name=""VAC_ADENLANTADAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""66"" name=""PAGADAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0""/>")
            srDtsx.WriteLine("<externalMetadataColumn id=""67"" name=""DIAS_LIBRES"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            ' Closing this string ends both the destination metadata and input 55.
            srDtsx.WriteLine("<externalMetadataColumn id=""68"" name=""INICIALIZA_VACA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""bool"" codePage=""0""/>" & _
                             "</externalMetadataColumns>" & _
                             "</input>")
            ' The destination's only output is its error output.
            srDtsx.WriteLine("</inputs>")
            srDtsx.WriteLine("<outputs>")
            ' synchronousInputId 55 ties this error output to the destination input row by row.
            ' exclusionGroup 1 is the value SSIS uses to make a row go to either the table or this
            ' output, never both.
            srDtsx.WriteLine("<output id=""56"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""55"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"">" & _
                             "<outputColumns>")
            ' ErrorCode column for rows rejected by the destination, flagged by specialFlags 1
            ' like the source's.
            srDtsx.WriteLine("<outputColumn id=""57"" name=""ErrorCode"" description="""" lineageId=""57"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorColumn column, specialFlags 2. No external metadata, hence isUsed False.
            srDtsx.WriteLine("<outputColumn id=""58"" name=""ErrorColumn"" description="""" lineageId=""58"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>" & _
                             "</outputColumns>" & _
                             "<externalMetadataColumns isUsed=""False""/>" & _
                             "</output>")
            ' Closes the outputs of destination component 42.
            srDtsx.WriteLine("</outputs>")
            ' Last component. Adding another one means extra ids above 79 and another path.
            srDtsx.WriteLine("</component>")

            'Salida de Codigo
            srDtsx.WriteLine("</components>")
            ' Paths connect component outputs to inputs. One path is enough here because the flow
            ' is a straight source-to-destination copy.
            srDtsx.WriteLine("<paths>")
            ' Path 69 runs from source output 6 to destination input 55. Neither error output (8
            ' or 56) has a path, so failures stop the flow rather than divert rows.
            srDtsx.WriteLine("<path id=""69"" name=""DataReader Output"" description="""" startId=""6"" endId=""55""/>")
            ' Closes, in order, paths, pipeline, ObjectData and the data flow Executable. This
            ' must mirror the opening order written at the start of the data flow task.
            srDtsx.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")

            ' The constraint joins the truncate task (IsFrom -1) to the data flow (IsFrom 0), so
            ' the copy starts only after the preparation task under the condition set by Value and
            ' EvalOp. The same string adds the root package's name, DTSID and description, then
            ' closes the root Executable. Write is used rather than WriteLine, so the file ends
            ' with no trailing newline.
            srDtsx.Write("<DTS:PrecedenceConstraint>" & _
                             "<DTS:Property DTS:Name=""Value"">0</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""EvalOp"">2</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""Expression""></DTS:Property>" & _
                             "<DTS:Executable IDREF=""{84942186-D5F4-4477-9CB0-86D52F6AF676}"" DTS:IsFrom=""-1""/>" & _
                             "<DTS:Executable IDREF=""{4D4F88D2-BD51-4EBD-B76F-A6330ADBAB44}"" DTS:IsFrom=""0""/>" & _
                             "<DTS:Property DTS:Name=""ObjectName"">{5B620B0A-53CF-44E6-B588-6C676990EBFE}</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""DTSID"">{5B620B0A-53CF-44E6-B588-6C676990EBFE}</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""Description""></DTS:Property>" & _
                             "<DTS:Property DTS:Name=""CreationName""></DTS:Property>" & _
                             "</DTS:PrecedenceConstraint>" & _
                             "<DTS:Property DTS:Name=""ObjectName"">prosesoTRABVACA</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""DTSID"">{336F1833-5ED6-4794-901A-C1AD92C91594}</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property>" & _
                             "<DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property>" & _
                         "</DTS:Executable>")

            ' Closing flushes the buffered text and releases the file handle. This has to happen
            ' before the launch, or the opened program could read a partial document or find the
            ' file in use.
            srDtsx.Close()

            ' Passing a document path makes Process.Start go through the shell's association for
            ' .dtsx. It returns as soon as the program is launched, without waiting for the
            ' package to run.
            System.Diagnostics.Process.Start("C:\" & tabla & ".dtsx")

            ' This modal box is the only thing holding the routine until execution is done. The
            ' text tells the user to press the button only after the package finishes, because the
            ' very next step deletes the file.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", _
                            "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The Visual Basic Kill statement deletes the package file. If the launched program
            ' still holds it open, Kill raises an exception and the Catch reports it instead.
            Kill("C:\" & tabla & ".dtsx")

            ' Reached only when writing, launching, waiting and deleting have all succeeded.
            Exit Sub
        Catch ex As Exception
            ' The message is prefixed with the module and method name. The exception is not
            ' rethrown, so the caller cannot tell from the return whether the package was created,
            ' run or deleted.
            MessageBox.Show("MOD_DTSX.VacacionesDTSX :" & ex.Message)
        End Try
    End Sub

End Module
End Namespace
