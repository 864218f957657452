' Generates and runs an SSIS package that empties the prosesoFACTOR table in the SQL Server
' database named by base and refills it from the FACTOR table, read through the odbcPROSESO ODBC
' data source. FactoresDetalleDTSX writes the package XML piece by piece to a .dtsx file at the
' root of C:. It then opens that file through the shell, waits for the user to dismiss a message
' box and deletes the file. The package holds two connection managers, an Execute SQL task that
' truncates the destination and a data flow that copies nine columns, with a precedence constraint
' running the truncate first. The servidor, usuario and base values are read from the module's
' shared state and are not set here.
Imports LORVAVEX.ZALBENO.INTERFASE.ClasesNegocios


Namespace ZALBENO.INTERFASE
Partial Module MOD_DTSX

    ''' <summary>
    ''' tabla only names the package file; the source query, the destination table and the truncated
    ''' table are fixed in the XML. A tabla of "X" gives C:\X.dtsx, which is written, opened and
    ''' then deleted.
    ''' </summary>
    Public Sub FactoresDetalleDTSX(tabla As String)
        Dim file As System.IO.StreamWriter
        ' The writer is opened outside the Try. If the path cannot be created, for example because
        ' tabla holds characters not allowed in a file name, the exception goes to the caller and
        ' no message box appears. An existing file with the same name is overwritten.
        file = New System.IO.StreamWriter("C:\" & tabla & ".dtsx")

        ' The first three writes open the package Executable element, which stays open until the
        ' last write, and set its properties; servidor and usuario only fill the creator metadata.
        ' They then declare DataReaderSrc, an ADO.NET ODBC connection used by the source, and
        ' DestinationConnectionOLEDB, an SQLNCLI connection to database base on servidor with
        ' integrated security, used by the truncate task and the destination. The package-level
        ' properties at the end of the third write belong to the outer package element.
        Try
            'AQUI INICIA EL CROQUIS DTSX
            file.WriteLine("<?xml version=""1.0""?><DTS:Executable xmlns:DTS=""www.microsoft.com/SqlServer/Dts"" DTS:ExecutableType=""MSDTS.Package.1"">" _
                   & "<DTS:Property DTS:Name=""PackageFormatVersion"">2</DTS:Property><DTS:Property DTS:Name=""VersionComments""></DTS:Property>" _
                   & "<DTS:Property DTS:Name=""CreatorName"">" & servidor & "\" & usuario & "</DTS:Property><DTS:Property DTS:Name=""CreatorComputerName"">" & servidor & "</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""CreationDate"" DTS:DataType=""7"">7/2/2008 10:58:33 AM</DTS:Property><DTS:Property DTS:Name=""PackageType"">0</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""ProtectionLevel"">1</DTS:Property><DTS:Property DTS:Name=""MaxConcurrentExecutables"">-1</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""PackagePriorityClass"">0</DTS:Property><DTS:Property DTS:Name=""VersionMajor"">1</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""VersionMinor"">0</DTS:Property><DTS:Property DTS:Name=""VersionBuild"">0</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""VersionGUID"">{E0BC7D2F-0038-4FBA-BC9C-0439F2364F50}</DTS:Property><DTS:Property DTS:Name=""EnableConfig"">0</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""CheckpointFileName""></DTS:Property><DTS:Property DTS:Name=""SaveCheckpoints"">0</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""CheckpointUsage"">0</DTS:Property><DTS:Property DTS:Name=""SuppressConfigurationWarnings"">0</DTS:Property>")

            'CONEXION 1
            file.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DataReaderSrc</DTS:Property>" _
                   & "<DTS:Property DTS:Name=""DTSID"">{0E3A3B38-6147-4EDD-BAC8-04921A5E53C8}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property>" _
                   & "<DTS:Property DTS:Name=""CreationName"">ADO.NET:System.Data.Odbc.OdbcConnection, System.Data, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" _
                   & "</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""ConnectionString"">Dsn=odbcPROSESO;</DTS:Property></DTS:ConnectionManager>" _
                   & "</DTS:ObjectData></DTS:ConnectionManager>")

            'CONEXION 2
            file.WriteLine("<DTS:ConnectionManager><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property><DTS:Property DTS:Name=""ObjectName"">DestinationConnectionOLEDB</DTS:Property>" _
                          & "<DTS:Property DTS:Name=""DTSID"">{279A7D0F-4D1F-42D4-8325-A6ED41CC4D36}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property>" _
                          & "<DTS:Property DTS:Name=""CreationName"">OLEDB</DTS:Property><DTS:ObjectData><DTS:ConnectionManager><DTS:Property DTS:Name=""Retain"">0</DTS:Property>" _
                          & "<DTS:Property DTS:Name=""ConnectionString"">Data Source=" & servidor & ";Initial Catalog=" & base & ";Provider=SQLNCLI;Integrated Security=SSPI;Auto Translate=false;</DTS:Property></DTS:ConnectionManager>" _
                          & "</DTS:ObjectData></DTS:ConnectionManager>" _
                          & "<DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">0</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">2058</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")


            'INICIO TAREA 1 TRUNCAR TABLAS
            file.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions>")
            ' Opens the Execute SQL task element; its ObjectData and closing tag come in the next
            ' write, so the two writes must stay together. FailPackageOnFailure is 1, so a failed
            ' truncate fails the package.
            file.WriteLine("<DTS:Executable DTS:ExecutableType=""Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact"">Execute SQL Task; Microsoft Corporation; Microsoft SQL Server v9; © 2004 Microsoft Corporation; All Rights Reserved;http://www.microsoft.com/sql/support/default.asp;1</DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' SQLTask:Connection repeats the DTSID of DestinationConnectionOLEDB, which binds the
            ' task to the destination database, so a changed DTSID must be changed here too. The
            ' statement sits in an XML attribute, so its line breaks are written as &#xA;. base
            ' goes inside the brackets as is, with no escaping. This task's own DTSID is
            ' referenced again by the precedence constraint at the end.
            file.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Preparation SQL Task</DTS:Property>" _
                           & "<DTS:Property DTS:Name=""DTSID"">{2ABA546B-89BC-4D40-B9A3-0CE9B58A666A}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">Microsoft.SqlServer.Dts.Tasks.ExecuteSQLTask.ExecuteSQLTask, Microsoft.SqlServer.SQLTask, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData><SQLTask:SqlTaskData SQLTask:Connection=""{279A7D0F-4D1F-42D4-8325-A6ED41CC4D36}"" SQLTask:TimeOut=""0"" SQLTask:IsStoredProc=""False"" SQLTask:SqlStmtSourceType=""DirectInput"" SQLTask:SqlStatementSource=""TRUNCATE TABLE [" & base & "].[dbo].[prosesoFACTOR]&#xA;GO&#xA;"" SQLTask:ResultType=""ResultSetType_None"" xmlns:SQLTask=""www.microsoft.com/sqlserver/dts/tasks/sqltask""/></DTS:ObjectData></DTS:Executable>")
            'FIN TAREA 1 TRUNCAR TABLAS

            'INICIO TAREA 2 BAJAR FACTORES

            file.WriteLine("<DTS:Executable DTS:ExecutableType=""DTS.Pipeline""><DTS:Property DTS:Name=""ExecutionLocation"">0</DTS:Property><DTS:Property DTS:Name=""ExecutionAddress""></DTS:Property><DTS:Property DTS:Name=""TaskContact""></DTS:Property><DTS:Property DTS:Name=""ForceExecValue"">0</DTS:Property><DTS:Property DTS:Name=""ExecValue"" DTS:DataType=""3"">0</DTS:Property><DTS:Property DTS:Name=""ForceExecutionResult"">-1</DTS:Property><DTS:Property DTS:Name=""Disabled"">0</DTS:Property><DTS:Property DTS:Name=""FailPackageOnFailure"">1</DTS:Property><DTS:Property DTS:Name=""FailParentOnFailure"">0</DTS:Property><DTS:Property DTS:Name=""MaxErrorCount"">1</DTS:Property><DTS:Property DTS:Name=""ISOLevel"">1048576</DTS:Property><DTS:Property DTS:Name=""LocaleID"">-1</DTS:Property><DTS:Property DTS:Name=""TransactionOption"">1</DTS:Property><DTS:Property DTS:Name=""DelayValidation"">0</DTS:Property>")
            ' Starts the data flow task, whose DTSID is the target of the precedence constraint,
            ' and opens the pipeline element. defaultBufferSize 10485760 is 10 × 1024 × 1024
            ' bytes, and defaultBufferMaxRows caps each buffer at 10000 rows. The pipeline and
            ' this executable are closed only by the write that ends the data flow.
            file.WriteLine("<DTS:LoggingOptions><DTS:Property DTS:Name=""LoggingMode"">0</DTS:Property><DTS:Property DTS:Name=""FilterKind"">1</DTS:Property><DTS:Property DTS:Name=""EventFilter"" DTS:DataType=""8""></DTS:Property></DTS:LoggingOptions><DTS:Property DTS:Name=""ObjectName"">Data Flow Task</DTS:Property><DTS:Property DTS:Name=""DTSID"">{C0D63295-45A7-4B38-AE9F-C9B89EC64B11}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName"">DTS.Pipeline</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property><DTS:ObjectData>" & _
                 "<pipeline id=""0"" name=""pipelineXml"" description=""pipelineXml"" defaultBufferMaxRows=""10000"" engineThreads=""5"" defaultBufferSize=""10485760"" BLOBTempStoragePath="""" bufferTempStoragePath="""" runInOptimizedMode=""true"">")

            ' Two components follow: the ODBC source with id 1 and the OLE DB destination with id
            ' 39. No id repeats anywhere in this pipeline, whether it belongs to a component,
            ' property, output, column or path, so any new element needs a number not yet used.
            file.WriteLine("<components>")


            ' The source reads through a .NET data reader. Its UserComponentTypeName property
            ' names the adapter class, and its single connection names the DataReaderSrc
            ' connection manager.
            file.WriteLine("<component id=""1"" name=""Source - Query"" componentClassID=""{BF01D463-7089-41EE-8F05-0A6DC17CE633}"" description=""Extracts data from a relational database by using a .NET provider."" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""1"" pipelineVersion=""0"" contactInfo=""Extracts data from a relational database by using a .NET provider.;Microsoft Corporation;Microsoft SqlServer v9; © 2004 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;1"">")
            file.WriteLine("<properties>")
            ' The query returns every column of FACTOR. validateExternalMetadata is True, so the
            ' nine columns declared below must match this result in name and type. Adding,
            ' removing or retyping a FACTOR column means editing the output columns, the external
            ' metadata and the destination mapping together.
            file.WriteLine("<property id=""7"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the SQL statement used by the component to extract data."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.00.242.00, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""Notify"">" & _
                    "SELECT * FROM FACTOR" & _
                    "</property>")
            file.WriteLine("<property id=""11"" name=""UserComponentTypeName"" dataType=""System.String"" state=""default"" isArray=""false"" description="""" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">Microsoft.SqlServer.Dts.Pipeline.DataReaderSourceAdapter, Microsoft.SqlServer.ADONETSrc, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91</property></properties>")

            file.WriteLine("<connections>")
            ' connectionManagerID holds DataReaderSrc, the ObjectName of the first connection
            ' manager, where the SQL task uses a DTSID. Each form must keep matching the
            ' connection manager it names.
            file.WriteLine("<connection id=""5"" name=""IDbConnection"" description=""Managed connection manager"" connectionManagerID=""DataReaderSrc""/></connections>")

            file.WriteLine("<outputs>")
            ' The regular output, id 6, carries one column per source field. Each outputColumn's
            ' lineageId equals its own id and is the handle the destination uses to pick the
            ' column up. externalMetadataColumnId points to the matching entry below, always two
            ' higher: 12 to 14, 15 to 17, up to 36 to 38.
            file.WriteLine("<output id=""6"" name=""DataReader Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""false"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")


            ' ANTIGUEDAD is a two-byte integer (i2). A conversion error or a truncation on any of
            ' these columns fails the component and does not redirect the row.
            file.WriteLine("<outputColumn id=""12"" name=""ANTIGUEDAD"" description="""" lineageId=""12"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""14""/>")
            ' CLAVE_FACTORES is the only string column, a Unicode string of up to 20 characters.
            ' Its length must agree with its external metadata entry and with the destination's
            ' entry.
            file.WriteLine("<outputColumn id=""15"" name=""CLAVE_FACTORES"" description="""" lineageId=""15"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""17""/>")
            ' DIAS_AGUI and DIAS_VAC are i2 like ANTIGUEDAD; the five columns after them are
            ' eight-byte floating point (r8).
            file.WriteLine("<outputColumn id=""18"" name=""DIAS_AGUI"" description="""" lineageId=""18"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""20""/>")
            file.WriteLine("<outputColumn id=""21"" name=""DIAS_VAC"" description="""" lineageId=""21"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""23""/>")
            file.WriteLine("<outputColumn id=""24"" name=""PRIMA_VACACIONAL"" description="""" lineageId=""24"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""26""/>")
            file.WriteLine("<outputColumn id=""27"" name=""FACTOR_INTEGRACION"" description="""" lineageId=""27"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""29""/>")
            file.WriteLine("<outputColumn id=""30"" name=""CUOTA_FIJA"" description="""" lineageId=""30"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""32""/>")
            file.WriteLine("<outputColumn id=""33"" name=""P_EXTRAS"" description="""" lineageId=""33"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""35""/>")
            ' The last column's write also closes outputColumns and opens externalMetadataColumns,
            ' so these tags are split across writes and must stay balanced when columns change.
            file.WriteLine("<outputColumn id=""36"" name=""P_EXTRA_DIA"" description="""" lineageId=""36"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation=""Conversion"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""FailComponent"" externalMetadataColumnId=""38""/></outputColumns><externalMetadataColumns isUsed=""True"">")
            ' The external metadata entries, ids 14, 17 and so on up to 38, are the targets of
            ' externalMetadataColumnId above, and they repeat the same names, types and lengths.
            file.WriteLine("<externalMetadataColumn id=""14"" name=""ANTIGUEDAD"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""17"" name=""CLAVE_FACTORES"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""20"" name=""DIAS_AGUI"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""23"" name=""DIAS_VAC"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""26"" name=""PRIMA_VACACIONAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""29"" name=""FACTOR_INTEGRACION"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""32"" name=""CUOTA_FIJA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""35"" name=""P_EXTRAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            ' This write closes both the external metadata list and output 6.
            file.WriteLine("<externalMetadataColumn id=""38"" name=""P_EXTRA_DIA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/></externalMetadataColumns></output>")

            ' The error output, id 8, repeats each data column with an id one above its regular
            ' twin: 12 becomes 13, 15 becomes 16, up to 36 becoming 37. It has no external
            ' metadata. Every regular column uses FailComponent and no path leaves this output, so
            ' no rows reach it.
            file.WriteLine("<output id=""8"" name=""DataReader Error Output"" description="""" exclusionGroup=""0"" synchronousInputId=""0"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            file.WriteLine("<outputColumn id=""13"" name=""ANTIGUEDAD"" description="""" lineageId=""13"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""16"" name=""CLAVE_FACTORES"" description="""" lineageId=""16"" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""19"" name=""DIAS_AGUI"" description="""" lineageId=""19"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""22"" name=""DIAS_VAC"" description="""" lineageId=""22"" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""25"" name=""PRIMA_VACACIONAL"" description="""" lineageId=""25"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""28"" name=""FACTOR_INTEGRACION"" description="""" lineageId=""28"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""31"" name=""CUOTA_FIJA"" description="""" lineageId=""31"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""34"" name=""P_EXTRAS"" description="""" lineageId=""34"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""37"" name=""P_EXTRA_DIA"" description="""" lineageId=""37"" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""0"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")

            ' Both error outputs in this package carry ErrorCode and ErrorColumn, with
            ' specialFlags 1 on ErrorCode and 2 on ErrorColumn; those flags must stay paired as
            ' written.
            file.WriteLine("<outputColumn id=""9"" name=""ErrorCode"" description="""" lineageId=""9"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            ' Closes the error columns, marks the external metadata as unused and closes output 8.
            file.WriteLine("<outputColumn id=""10"" name=""ErrorColumn"" description="""" lineageId=""10"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            file.WriteLine("</outputs>")

            ' Ends the source component; the destination that follows writes into the table the
            ' truncate task emptied.
            file.WriteLine("</component>")

            ' The destination, id 39, loads rows into prosesoFACTOR over the OLE DB connection.
            ' That table name also appears in the truncate statement, in OpenRowset, in this
            ' component's name and in the package ObjectName, so a rename has to touch each of
            ' them.
            file.WriteLine("<component id=""39"" name=""Destination - prosesoFACTOR"" componentClassID=""{E2568105-9550-4F71-A638-B7FE42E66922}"" description=""OLE DB Destination"" localeId=""-1"" usesDispositions=""true"" validateExternalMetadata=""True"" version=""4"" pipelineVersion=""0"" contactInfo=""OLE DB Destination;Microsoft Corporation;Microsoft SqlServer v9; (C) 2005 Microsoft Corporation; All Rights Reserved; http://www.microsoft.com/sql/support;4"">")

            file.WriteLine("<properties>")
            file.WriteLine("<property id=""40"" name=""CommandTimeout"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""The number of seconds before a command times out.  A value of 0 indicates an infinite time-out."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property>")
            ' OpenRowset names the destination table with base inserted, so rows go to the same
            ' database the truncate task cleared. The variable and SQL command properties that
            ' follow are written empty.
            file.WriteLine("<property id=""41"" name=""OpenRowset"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">[" & base & "].[dbo].[prosesoFACTOR]" & _
                    "</property>")
            file.WriteLine("<property id=""42"" name=""OpenRowsetVariable"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies the variable that contains the name of the database object used to open a rowset."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">" & _
                   "</property>")
            file.WriteLine("<property id=""43"" name=""SqlCommand"" dataType=""System.String"" state=""default"" isArray=""false"" description=""The SQL command to be executed."" typeConverter="""" UITypeEditor=""Microsoft.DataTransformationServices.Controls.ModalMultilineStringEditor, Microsoft.DataTransformationServices.Controls, Version=9.0.242.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91"" containsID=""false"" expressionType=""None"">" & _
                    "</property>")
            ' Code page 1252 is only the fallback for character data that has no code page
            ' information, and AlwaysUseDefaultCodePage false keeps it a fallback.
            file.WriteLine("<property id=""44"" name=""DefaultCodePage"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the column code page to use when code page information is unavailable from the data source."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">1252</property>")
            file.WriteLine("<property id=""45"" name=""AlwaysUseDefaultCodePage"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Forces the use of the DefaultCodePage property value when describing character data."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' AccessMode selects how the destination writes. The keep identity, keep nulls,
            ' options and commit size properties that follow apply only when fast load is on, as
            ' their own descriptions state.
            file.WriteLine("<property id=""46"" name=""AccessMode"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies the mode used to access the database."" typeConverter=""AccessMode"" UITypeEditor="""" containsID=""false"" expressionType=""None"">3</property>")
            file.WriteLine("<property id=""48"" name=""FastLoadKeepIdentity"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the values supplied for identity columns will be copied to the destination. If false, values for identity columns will be auto-generated at the destination. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            file.WriteLine("<property id=""49"" name=""FastLoadKeepNulls"" dataType=""System.Boolean"" state=""default"" isArray=""false"" description=""Indicates whether the columns containing null will have null inserted in the destination. If false, columns containing null will have their default values inserted at the destinaton. Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">false</property>")
            ' TABLOCK and CHECK_CONSTRAINTS go to the bulk load, so it takes a table lock and
            ' checks the table's constraints on the inserted rows.
            file.WriteLine("<property id=""50"" name=""FastLoadOptions"" dataType=""System.String"" state=""default"" isArray=""false"" description=""Specifies options to be used with fast load.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">TABLOCK,CHECK_CONSTRAINTS</property>")

            file.WriteLine("<property id=""51"" name=""FastLoadMaxInsertCommitSize"" dataType=""System.Int32"" state=""default"" isArray=""false"" description=""Specifies when commits are issued during data insertion.  A value of 0 specifies that one commit will be issued at the end of data insertion.  Applies only if fast load is turned on."" typeConverter="""" UITypeEditor="""" containsID=""false"" expressionType=""None"">0</property></properties>")

            file.WriteLine("<connections>")
            ' The destination names DestinationConnectionOLEDB, the same connection manager whose
            ' DTSID the truncate task uses, so both reach the same server and database.
            file.WriteLine("<connection id=""47"" name=""OleDbConnection"" description=""The OLE DB runtime connection used to access the database."" connectionManagerID=""DestinationConnectionOLEDB""/></connections>")

            file.WriteLine("<inputs>")

            ' The single input, id 52, is where path 65 ends. With errorRowDisposition
            ' FailComponent, any row the insert rejects fails the component and is not sent to
            ' error output 53 below.
            file.WriteLine("<input id=""52"" name=""Destination Input"" description="""" hasSideEffects=""true"" dangling=""false"" errorOrTruncationOperation=""Insert"" errorRowDisposition=""FailComponent"" truncationRowDisposition=""NotUsed""><inputColumns>")

            ' Each inputColumn links a source column to a destination field: lineageId picks the
            ' output column and externalMetadataColumnId the destination field. Here lineageId 12
            ' (ANTIGUEDAD from output 6) goes to 56, also ANTIGUEDAD. The pairs run 12→56, 15→57
            ' and so on to 36→64, with input ids 66 to 74. The name attributes are empty, so the
            ' mapping depends on the numbers alone.
            file.WriteLine("<inputColumn id=""66"" name="""" description="""" lineageId=""12"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""56""/>")
            file.WriteLine("<inputColumn id=""67"" name="""" description="""" lineageId=""15"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""57""/>")
            file.WriteLine("<inputColumn id=""68"" name="""" description="""" lineageId=""18"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""58""/>")
            file.WriteLine("<inputColumn id=""69"" name="""" description="""" lineageId=""21"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""59""/>")
            file.WriteLine("<inputColumn id=""70"" name="""" description="""" lineageId=""24"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""60""/>")
            file.WriteLine("<inputColumn id=""71"" name="""" description="""" lineageId=""27"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""61""/>")
            file.WriteLine("<inputColumn id=""72"" name="""" description="""" lineageId=""30"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""62""/>")
            file.WriteLine("<inputColumn id=""73"" name="""" description="""" lineageId=""33"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""63""/>")
            file.WriteLine("<inputColumn id=""74"" name="""" description="""" lineageId=""36"" usageType=""readOnly"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""64""/>")

            ' The destination metadata matches the source types one for one (i2, wstr of 20, r8),
            ' and no conversion sits between the components, so a type change on one side needs
            ' the same change on the other.
            file.WriteLine("</inputColumns><externalMetadataColumns isUsed=""True"">")
            file.WriteLine("<externalMetadataColumn id=""56"" name=""ANTIGUEDAD"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""57"" name=""CLAVE_FACTORES"" description="""" precision=""0"" scale=""0"" length=""20"" dataType=""wstr"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""58"" name=""DIAS_AGUI"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""59"" name=""DIAS_VAC"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""i2"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""60"" name=""PRIMA_VACACIONAL"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""61"" name=""FACTOR_INTEGRACION"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""62"" name=""CUOTA_FIJA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            file.WriteLine("<externalMetadataColumn id=""63"" name=""P_EXTRAS"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/>")
            ' Closes the metadata list and input 52.
            file.WriteLine("<externalMetadataColumn id=""64"" name=""P_EXTRA_DIA"" description="""" precision=""0"" scale=""0"" length=""0"" dataType=""r8"" codePage=""0""/></externalMetadataColumns></input>")

            file.WriteLine("</inputs>")

            file.WriteLine("<outputs>")
            ' Error output 53 is synchronous with input 52 and holds only ErrorCode and
            ' ErrorColumn. The input uses FailComponent and no path is attached here, so this
            ' output gets no rows.
            file.WriteLine("<output id=""53"" name=""OLE DB Destination Error Output"" description="""" exclusionGroup=""1"" synchronousInputId=""52"" deleteOutputOnPathDetached=""false"" hasSideEffects=""false"" dangling=""false"" isErrorOut=""true"" isSorted=""false"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed""><outputColumns>")
            file.WriteLine("<outputColumn id=""54"" name=""ErrorCode"" description="""" lineageId=""54"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""1"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/>")
            file.WriteLine("<outputColumn id=""55"" name=""ErrorColumn"" description="""" lineageId=""55"" precision=""0"" scale=""0"" length=""0"" dataType=""i4"" codePage=""0"" sortKeyPosition=""0"" comparisonFlags=""0"" specialFlags=""2"" errorOrTruncationOperation="""" errorRowDisposition=""NotUsed"" truncationRowDisposition=""NotUsed"" externalMetadataColumnId=""0""/></outputColumns><externalMetadataColumns isUsed=""False""/></output>")
            file.WriteLine("</outputs>")
            file.WriteLine("</component>")
            ' Closes the component list; only the path below connects the two components.
            file.WriteLine("</components>")

            file.WriteLine("<paths>")
            ' Path 65 joins the source's regular output (startId 6) to the destination input
            ' (endId 52), which is what moves the rows. Error output 8 stays unattached.
            file.WriteLine("<path id=""65"" name=""DataReader Output"" description="""" startId=""6"" endId=""52""/>")
            ' Closes the pipeline, the data flow's ObjectData and the data flow Executable opened
            ' earlier. The next write adds the precedence constraint, with the truncate task's
            ' DTSID as the from side (IsFrom -1) and the data flow's DTSID as the to side (IsFrom
            ' 0), so the copy runs after the truncate.
            file.WriteLine("</paths></pipeline></DTS:ObjectData></DTS:Executable>")


            'FIN TAREA 2 BAJAR DATAFLOW

            'FIN TAREAS

            file.Write("<DTS:PrecedenceConstraint><DTS:Property DTS:Name=""Value"">0</DTS:Property><DTS:Property DTS:Name=""EvalOp"">2</DTS:Property><DTS:Property DTS:Name=""LogicalAnd"">-1</DTS:Property><DTS:Property DTS:Name=""Expression""></DTS:Property><DTS:Executable IDREF=""{2ABA546B-89BC-4D40-B9A3-0CE9B58A666A}"" DTS:IsFrom=""-1""/><DTS:Executable IDREF=""{C0D63295-45A7-4B38-AE9F-C9B89EC64B11}"" DTS:IsFrom=""0""/><DTS:Property DTS:Name=""ObjectName"">{FC18A535-AF97-4226-A2E0-E6A87FDAEA71}</DTS:Property><DTS:Property DTS:Name=""DTSID"">{FC18A535-AF97-4226-A2E0-E6A87FDAEA71}</DTS:Property><DTS:Property DTS:Name=""Description""></DTS:Property><DTS:Property DTS:Name=""CreationName""></DTS:Property></DTS:PrecedenceConstraint>")
            ' Sets the package's own ObjectName and DTSID after its child elements and closes the
            ' outer Executable opened by the first write. Using Write here instead of WriteLine
            ' only drops the final line break.
            file.Write("<DTS:Property DTS:Name=""ObjectName"">prosesoFACTOR</DTS:Property><DTS:Property DTS:Name=""DTSID"">{48D451EA-FD89-42D5-96BA-800C4D641A5E}</DTS:Property><DTS:Property DTS:Name=""Description"">SSIS Package Description</DTS:Property><DTS:Property DTS:Name=""CreationName"">MSDTS.Package.1</DTS:Property><DTS:Property DTS:Name=""DisableEventHandlers"">0</DTS:Property></DTS:Executable>")

            ' Closing flushes the buffered text, so the file is complete on disk before the shell
            ' opens it on the next line.
            file.Close()

            ' Process.Start passes the .dtsx path to the Windows shell, which opens it with the
            ' program associated with the extension. The call returns without waiting for the
            ' package to finish.
            Process.Start("C:\" & tabla & ".dtsx")
            ' This modal box asks the user to press the button once the package has finished, and
            ' it is the only wait between starting the package and deleting the file. The deletion
            ' follows the user's click, not the end of the package run.
            MessageBox.Show("Oprima el boton hasta que termine la ejecucion del archivo " & tabla & ".dtsx", "Ejecutando DTSX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Kill deletes the generated package, so a run that reaches this line leaves no .dtsx
            ' file behind.
            Kill("C:\" & tabla & ".dtsx")

        Catch ex As Exception
            ' A failure in a write, in the shell open or in the delete lands here. The inner Try
            ' discards any error from closing the writer, so the original message is the one
            ' shown. When the failure comes after the write at the top of the Try, Kill has not
            ' run and the file stays on disk.
            Try
                file.Close()
            Catch
            End Try
            ' Failure is reported only through this message box, prefixed with the method's name,
            ' and the method then returns normally. Callers get no signal of whether the package
            ' was written, started or deleted.
            MessageBox.Show("MOD_DTSX.FactoresDetalleDTSX :" & ex.Message)
        End Try
    End Sub

End Module
End Namespace
