' Writes an SSIS package to a .dtsx file, opens it through the Windows shell, waits for the user
' to confirm, and then deletes the file. The package contains two tasks. An Execute SQL task runs
' first, and then a data flow copies every row of TRAHISPU from the ODBC data source odbcPROSESO
' into prosesoTRAHISPU in the SQL Server database named by base. The XML is built as fixed text,
' and only a few values are spliced in: servidor, usuario, base and tabla. servidor, usuario and
' base are read here but never assigned, so the calling code must set them before
' HistorialPuestosDTSX runs. The parts of the XML reference each other by DTSID, by connection
' manager name and by numeric pipeline id, so any id that is edited has to be changed everywhere
' it appears.
Imports System.Xml
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SqlClient

Namespace ESPIRIT.INTERFASE
Partial Module MOD_DTSX

    ''' <summary>
    ''' tabla is used only for the file name and the message text. The source table TRAHISPU and the
    ''' target table prosesoTRAHISPU are fixed in the XML whatever tabla holds. The method returns
    ''' nothing, and it reports any failure inside its Try block only through a message box.
    ''' </summary>
    Public Sub HistorialPuestosDTSX(ByVal tabla As String)
        Dim oFile As System.IO.StreamWriter
        ' tabla is joined to the path as it is. For example, tabla = "TRAHISPU" gives
        ' C:\TRAHISPU.dtsx. The same expression is rebuilt on the Process.Start and Kill lines, so
        ' all three must stay in step.
        Dim sPrueba As String = "C:\" & tabla & ".dtsx"
        ' This StreamWriter constructor creates the file or overwrites an existing one, and it
        ' writes UTF-8. That matches the XML declaration, which names no encoding. The writer is
        ' opened before Try, so an exception from creating the file reaches the caller rather than
        ' the message box in Catch.
        oFile = New System.IO.StreamWriter(sPrueba)
        Try
            oFile.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1"">" _
                            & "<DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""VersionComments""></DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CreatorName"">" & servidor & "\" & usuario & "</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CreatorComputerName"">" & servidor & "</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 5:34:32 PM</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""PackageType"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""VersionGUID"">{5CC91C92-15B7-45AF-A64E-EAD330804233}</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property>" _
                            & "<DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")
            ' This is the source connection manager, an ADO.NET ODBC connection that uses the DSN
            ' odbcPROSESO. That DSN must exist on the machine that runs the package. Its
            ' ObjectName, DataReaderSrc, is the name the source component uses to find it.
            oFile.WriteLine("<DTS:ConnectionManager>" _
                            & "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""DTSID"">{050B6B93-9AD3-4B29-BA2B-16C72A9A53C1}</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""Description""></DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</DTS:Property>" _
                            & "<DTS:ObjectData>" _
                            & "<DTS:ConnectionManager>" _
                            & "<DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property>" _
                            & "</DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>")
            ' This is the destination OLE DB connection manager. It uses integrated security, so
            ' the load runs under the Windows identity of whoever runs the package. The properties
            ' after its closing tag belong to the root package, not to the connection. Its
            ' ObjectName is matched by the destination component, and its DTSID by the SQL task.
            oFile.WriteLine("<DTS:ConnectionManager>" _
                            & "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""DTSID"">{0E3D7E54-BE86-4CD4-8EBA-95EC070078B9}</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""Description""></DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property>" _
                            & "<DTS:ObjectData>" _
                            & "<DTS:ConnectionManager>" _
                            & "<DTS:Property DTS:Name=""Retain"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ConnectionString"">Data Source=" & servidor & ";Initial Catalog=" & base & ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property>" _
                            & "</DTS:ConnectionManager></DTS:ObjectData></DTS:ConnectionManager>" _
                            & "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""Disabled"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' These are the package's own logging options. Each of the two tasks below writes an
            ' identical block of its own.
            oFile.WriteLine("<DTS:LoggingOptions>" _
                            & "<DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""FilterKind"">1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property>" _
                            & "</DTS:LoggingOptions>")
            ' This opens the first child executable, the Execute SQL task. FailPackageOnFailure is
            ' 1, so if this statement fails the whole package fails instead of continuing to the
            ' data flow.
            oFile.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"">" _
                            & "<DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property>" _
                            & "<DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""Disabled"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' TRUNCATE empties prosesoTRAHISPU, so each run replaces the table contents instead of
            ' appending to them. The newlines are written as &#xA; because an XML parser turns a
            ' literal newline inside an attribute value into a space. base goes inside [ ] as it
            ' is, so it must not contain ]. SQLTask:Connection must equal the DTSID of the
            ' destination connection manager, which is how this task reaches the database the data
            ' flow loads.
            oFile.WriteLine("<DTS:LoggingOptions>" _
                            & "<DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""FilterKind"">1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property>" _
                        & "</DTS:LoggingOptions>" _
                        & "<DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""DTSID"">{71194D09-8A8E-4305-B56C-A3B0D817E379}</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""Description""></DTS:Property>" _
                        & "<DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property>" _
                        & "<DTS:ObjectData>" _
                        & "<SQLTask:SqlTaskData SQLTask:Connection=""{0E3D7E54-BE86-4CD4-8EBA-95EC070078B9}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" & base & "].[dbo].[prosesoTRAHISPU]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/>" _
                        & "</DTS:ObjectData>" _
                    & "</DTS:Executable>")
            ' This opens the second child executable, the data flow task. Like the SQL task, it
            ' fails the package if it fails.
            oFile.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline"">" _
                        & "<DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property>" _
                        & "<DTS:Property DTS:Name=""TaskContact""></DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""Disabled"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' This DTSID is the target of the precedence constraint that is written last.
            ' defaultBufferSize 10485760 is 10 × 1024 × 1024 bytes. A pipeline buffer holds at
            ' most 10000 rows within that size.
            oFile.WriteLine("<DTS:LoggingOptions>" _
                            & "<DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""FilterKind"">1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property>" _
                     & "</DTS:LoggingOptions>" _
                     & "<DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property>" _
                     & "<DTS:Property DTS:Name=""DTSID"">{7CFE238E-4EB4-4F89-895B-0C62C80F939D}</DTS:Property>" _
                     & "<DTS:Property DTS:Name=""Description""></DTS:Property>" _
                     & "<DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property>" _
                        & "<DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property>" _
                        & "<DTS:ObjectData>" _
                        & "<pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")
            ' Every id and lineageId inside the pipeline is a distinct integer, from 1 to 59.
            ' Paths, inputs and metadata refer to each other by these numbers, so a new element
            ' needs an unused id.
            oFile.WriteLine("<components>")
            'Extraccion
            oFile.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            ' This is the source component, id 1. It reads through a .NET data reader over the
            ' DataReaderSrc connection. Its properties, connection and outputs follow up to its
            ' closing component tag.
            oFile.WriteLine("<properties>")
            ' The query returns every column of TRAHISPU. validateExternalMetadata is True on the
            ' component, so the six columns declared below must match this result by name, type
            ' and length. A column added to or changed in TRAHISPU will then differ from what the
            ' package declares.
            oFile.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">SELECT * FROM TRAHISPU</property>")
            oFile.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")
            oFile.WriteLine("<connections>")
            oFile.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")
            oFile.WriteLine("<outputs>")
            ' Output id 6 is the normal output. Each column's lineageId equals its own id, and
            ' that lineageId is what the destination input columns point to. The path at the end
            ' of the pipeline also starts from id 6.
            oFile.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            ' Each output column is tied to the external column with the matching
            ' externalMetadataColumnId: 12→14, 15→17, 18→20, 21→23, 24→26, 27→29. Conversion and
            ' truncation both use FailComponent. For example, a 21-character CLAVE_TRABAJADOR
            ' exceeds length 20 and stops the data flow.
            oFile.WriteLine("<outputColumn id=""12"" name=""FECHA_I"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            oFile.WriteLine("<outputColumn id=""15"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            oFile.WriteLine("<outputColumn id=""18"" name=""CLAVE_PUESTO"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            oFile.WriteLine("<outputColumn id=""21"" name=""CLAVE_CAMBIO"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            oFile.WriteLine("<outputColumn id=""24"" name=""FECHA_F"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/>")
            ' MOVIMIENTO has length 2, so a value of three or more characters fails the component.
            ' This line also closes the output columns and opens the external metadata.
            oFile.WriteLine("<outputColumn id=""27"" name=""MOVIMIENTO"" description="""" lineageId=""27"" precision=""0"" scale=""0"" length=""2"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""29""/></outputColumns><externalMetadataColumns isUsed=""True"">")
            ' These external columns record the shape TRAHISPU is expected to have. Their ids are
            ' the targets of the externalMetadataColumnId values above.
            oFile.WriteLine("<externalMetadataColumn id=""14"" name=""FECHA_I"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""20"" name=""CLAVE_PUESTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""23"" name=""CLAVE_CAMBIO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""26"" name=""FECHA_F"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""29"" name=""MOVIMIENTO"" description="""" precision=""0"" scale=""0"" length=""2"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></output>")

            ' Output id 8 is the source error output. No path leaves it, and every data column
            ' above fails the component instead of redirecting rows, so no rows arrive here. Its
            ' columns repeat the six data columns under new lineage ids: 13, 16, 19, 22, 25, 28.
            oFile.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            oFile.WriteLine("<outputColumn id=""13"" name=""FECHA_I"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""16"" name=""CLAVE_TRABAJADOR"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""19"" name=""CLAVE_PUESTO"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""22"" name=""CLAVE_CAMBIO"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""25"" name=""FECHA_F"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""28"" name=""MOVIMIENTO"" description="""" lineageId=""28"" precision=""0"" scale=""0"" length=""2"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' ErrorCode and ErrorColumn exist only on error outputs. They use lineage ids 9 and
            ' 10, which are numbered outside the run used by the data columns.
            oFile.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            oFile.WriteLine("</outputs>")
            ' This closes the source component. The destination component, id 30, starts on the
            ' next write.
            oFile.WriteLine("</component>")
            'Insecion
            oFile.WriteLine("<component id=""30"" name=""Destination - prosesoTRAHISPU"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")
            ' This begins the properties of the OLE DB destination, which loads the rows coming
            ' from the source's output 6.
            oFile.WriteLine("<properties>")
            ' CommandTimeout 0 lets the load run with no time limit, so a long or blocked insert
            ' waits instead of failing.
            oFile.WriteLine("<property id=""31"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' base is inserted here exactly as it is on the TRUNCATE statement. Both strings must
            ' name the same table, or the load would write into a table the SQL task did not
            ' empty.
            oFile.WriteLine("<property id=""32"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" & base & "].[dbo].[prosesoTRAHISPU]</property>")
            oFile.WriteLine("<property id=""33"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None""></property>")
            oFile.WriteLine("<property id=""34"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None""></property>")
            ' The default code page is used only when the provider gives none for a non-Unicode
            ' string column. Every string column here is wstr, so it does not affect this
            ' package's columns.
            oFile.WriteLine("<property id=""35"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            oFile.WriteLine("<property id=""36"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            oFile.WriteLine("<property id=""37"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            ' The identity and null settings, along with the fast load options below, only take
            ' effect when the destination uses fast load.
            oFile.WriteLine("<property id=""39"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            oFile.WriteLine("<property id=""40"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' With TABLOCK, the load holds a table lock on prosesoTRAHISPU. With
            ' CHECK_CONSTRAINTS, a row that breaks a check constraint on that table makes the
            ' insert fail, and the input's FailComponent disposition turns that into a failed data
            ' flow.
            oFile.WriteLine("<property id=""41"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")
            oFile.WriteLine("<property id=""42"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")
            oFile.WriteLine("<connections>")
            oFile.WriteLine("<connection id=""38"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")
            oFile.WriteLine("<inputs>")
            ' Input id 43 is the end point of the only path. errorRowDisposition FailComponent
            ' means any row the database rejects stops the component rather than being redirected.
            oFile.WriteLine("<input id=""43"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")
            ' The columns are mapped by id, not by name, which is why every name is empty. Source
            ' lineage 12, 15, 18, 21, 24 and 27 map to destination external columns 47, 48, 49,
            ' 50, 51 and 52. For example, lineage 12 (FECHA_I from the source) is written into
            ' column 47, FECHA_I of prosesoTRAHISPU.
            oFile.WriteLine("<inputColumn id=""54"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""47""/>")
            oFile.WriteLine("<inputColumn id=""55"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""48""/>")
            oFile.WriteLine("<inputColumn id=""56"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""49""/>")
            oFile.WriteLine("<inputColumn id=""57"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""50""/>")
            oFile.WriteLine("<inputColumn id=""58"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""51""/>")
            oFile.WriteLine("<inputColumn id=""59"" name="""" description="""" lineageId=""27"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""52""/>")
            ' This closes the input columns. The external metadata that follows describes
            ' prosesoTRAHISPU, and validation compares it with the real table.
            oFile.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")
            ' The six destination columns have the same types and lengths as the source columns,
            ' so the rows pass straight through without any conversion component.
            oFile.WriteLine("<externalMetadataColumn id=""47"" name=""FECHA_I"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""48"" name=""CLAVE_TRABAJADOR"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""49"" name=""CLAVE_PUESTO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""50"" name=""CLAVE_CAMBIO"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""51"" name=""FECHA_F"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""dbTimeStamp"" codePage=""0""/>")
            oFile.WriteLine("<externalMetadataColumn id=""52"" name=""MOVIMIENTO"" description="""" precision=""0"" scale=""0"" length=""2"" dataType=""wstr"" codePage=""0""/></externalMetadataColumns></input>")
            oFile.WriteLine("</inputs>")
            oFile.WriteLine("<outputs>")
            ' The destination error output, id 44, is synchronous with input 43 and has no path
            ' attached. Because the input fails the component on error, no rows reach it.
            oFile.WriteLine("<output id=""44"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""43"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            oFile.WriteLine("<outputColumn id=""45"" name=""ErrorCode"" description="""" lineageId=""45"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            oFile.WriteLine("<outputColumn id=""46"" name=""ErrorColumn"" description="""" lineageId=""46"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            oFile.WriteLine("</outputs>")
            oFile.WriteLine("</component>")
            oFile.WriteLine("</components>")
            oFile.WriteLine("<paths>")
            ' This is the only path in the pipeline. It joins source output 6 to destination input
            ' 43, so the two error outputs, 8 and 44, stay unconnected.
            oFile.WriteLine("<path id=""53"" name=""DataReader Output"" description="""" startId=""6"" endId=""43""/>")
            oFile.WriteLine("</paths></pipeline></DTS:ObjectData>" _
                            & "</DTS:Executable>")
            oFile.Write("<DTS:PrecedenceConstraint>" _
                            & "<DTS:Property DTS:Name=""Value"">0</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""EvalOp"">2</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""Expression""></DTS:Property>" _
                            & "<DTS:Executable IDREF=""{71194D09-8A8E-4305-B56C-A3B0D817E379}"" DTS:IsFrom=""-1""/>" _
                            & "<DTS:Executable IDREF=""{7CFE238E-4EB4-4F89-895B-0C62C80F939D}"" DTS:IsFrom=""0""/>" _
                            & "<DTS:Property DTS:Name=""ObjectName"">{02547E77-36B8-4280-954C-727906E760B2}</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""DTSID"">{02547E77-36B8-4280-954C-727906E760B2}</DTS:Property>" _
                            & "<DTS:Property DTS:Name=""Description""></DTS:Property>" _
                            & "<DTS:Property DTS:Name=""CreationName""></DTS:Property>" _
                            & "</DTS:PrecedenceConstraint>" _
                    & "<DTS:Property DTS:Name=""ObjectName"">prosesoTRAHISPU</DTS:Property>" _
                    & "<DTS:Property DTS:Name=""DTSID"">{5530B842-6085-47D3-B225-37D787C14372}</DTS:Property>" _
                    & "<DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property>" _
                    & "<DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property>" _
                    & "<DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property>" _
                    & "</DTS:Executable>")
            ' Close flushes the StreamWriter's buffer and releases the file. Without it, the
            ' program opened next could read a truncated or locked file.
            oFile.Close()
            ' Process.Start hands the path to the shell, which opens it with whatever program is
            ' registered for .dtsx files. It returns without waiting for that program to finish.
            Process.Start("C:\" & tabla & ".dtsx")
            ' The modal message box is the only thing that pauses this method between starting the
            ' package and deleting it. The text asks the user to press the button once the file
            ' has finished running.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Kill deletes the file as soon as the message box is dismissed, whether or not the
            ' package has finished. Kill also treats * and ? as wildcards, so tabla must not
            ' contain them.
            Kill("C:\" & tabla & ".dtsx")
        Catch ex As Exception
            ' Any exception from writing, starting or deleting is shown with the module and method
            ' name as a prefix. It is not rethrown, so the caller cannot tell that the step
            ' failed.
            MessageBox.Show("MOD_DTSX.HistorialPuestosDTSX :" & ex.Message)
        End Try
    End Sub
End Module
End Namespace
