' Turns source column names and data types into names and types a target database will accept,
' checks names against reserved-word lists, truncates dates, and opens the connection for the
' configured database type. CorrectFieldName runs its result through WordReserved, and both read
' module-level state: gDatabaseSchema.DbType picks the keyword list, and gColDBNameList holds the
' column names already in use. OpenDatabaseConnection must succeed before anything uses the shared
' connection objects, because it fills in the oConn* connection, gConnectionString and
' gConnectionOpen. Each routine with an error handler logs through glog and NewError instead of
' throwing.
Imports SDKDB10
Imports IxlaTra
Imports Enumerations
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports LSSchedulerServerController
Imports Oracle.ManagedDataAccess.Client

Partial Module Module_SDKCore

    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming

    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming

    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming
    '' ReSharper disable once InconsistentNaming

#Region "Database"

    ''' <summary>
    ''' Only the hyphen is removed; every other character passes through unchanged. On an exception
    ''' the handler logs it, and the function ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Public Function DeleteSpecialCharacters(_value As String) As Object
        Try
            Dim _valueCorrected As String

            _valueCorrected = _value
            ' Replace with an empty replacement removes each hyphen, so "12-34-56" becomes
            ' "123456".
            _valueCorrected = Replace(_valueCorrected, "-", "")

            Return _valueCorrected

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteSpecialCharacters", gMyName, False)
            NewError("ModuleDLL", "DeleteSpecialCharacters", ex.Message, "")
        End Try
    End Function

    ''' <summary>
    ''' Builds a column or table name from the raw value. It keeps allowed characters, spells out a
    ''' few symbols, prefixes names that start with a digit or match a reserved word, caps the
    ''' length at 60, and adds a suffix when the name is already in gColDBNameList. On any exception
    ''' it returns an empty string.
    ''' </summary>
    Public Function CorrectFieldName(_value As String, _tableName As Boolean, Optional _colValue As String = "") As String
        Try
            Dim _nameCorrected As String
            Dim _char As String
            Dim _specialChar As String
            Dim _c As Integer
            Dim _len As Integer

            _nameCorrected = ""
            _specialChar = "#"
            ' A non-empty _colValue takes the place of _value entirely, so the first argument is
            ' used only when no column value is passed.
            If _colValue <> "" Then
                _value = _colValue.Trim
            Else
                _value = _value.Trim
            End If

            ' Mid is 1-based, so the loop runs over positions 1 to Len. An empty or all-blank
            ' input skips the loop and leaves _nameCorrected empty.
            _len = Len(_value)
            For _c = 1 To _len
                _char = Mid(_value, _c, 1)
                ' Spaces, slashes, periods, semicolons, colons, apostrophes, commas, asterisks and
                ' ampersands are dropped here. Of the rest, "#" is also dropped, and the checks
                ' below rewrite a few more.
                If _char <> " " And _char <> "/" And _char <> "." And _char <> ";" And _char <> ":" And _char <> "'" And _char <> "," And _char <> "*" And _char <> "&" Then
                    If _char <> _specialChar Then
                        If _char = "$" Then _char = ""
                        ' "%" becomes "PER_", and the two angle brackets become "GT_" and "LT_".
                        ' So "2% Rate/Qty" turns into "2PER_RateQty" by the end of the loop.
                        If _char = "%" Then _char = "PER_"
                        If _char = "-" Then _char = ""
                        If _char = ">" Then _char = "GT_"
                        If _char = "<" Then _char = "LT_"
                        If _char = "(" Then _char = ""
                        If _char = ")" Then _char = ""
                        If _char = "?" Then _char = ""
                        If _char = "&" Then _char = "AND"
                        If _char = """" Then _char = ""
                        If _nameCorrected = "" Then
                            _nameCorrected = _char
                        Else
                            _nameCorrected = _nameCorrected & _char
                        End If
                    End If
                End If
            Next

            ' A name that starts with a digit gets the "Col_" prefix, so "2PER_RateQty" becomes
            ' "Col_2PER_RateQty". An empty name gives Left = "", which is not numeric, so no
            ' prefix is added.
            If IsNumeric(Left(_nameCorrected, 1)) Then
                _nameCorrected = "Col_" & _nameCorrected
            End If

            _nameCorrected = Trim(_nameCorrected)
            ' Table names skip the reserved-word check; only column names get the "Col_" prefix
            ' from it.
            If _tableName = False Then
                If WordReserved(_nameCorrected) = True Then
                    _nameCorrected = "Col_" & _nameCorrected
                End If
            End If

            ' The cut to 60 characters happens before the duplicate check below. A suffix added
            ' there can therefore push the final length past 60.
            If _nameCorrected.Length > 60 Then
                _nameCorrected = _nameCorrected.Substring(0, 60)
            End If


            'MS-ACCESS    '
            For Each colName As String In gColDBNameList
                ' The comparison ignores case. When a match is found, the current count of
                ' gColDBNameList is appended: with three names in the list and "Amount" among
                ' them, a new "amount" comes back as "amount3". The new name is not checked
                ' against the list again.
                If LCase(colName) = LCase(_nameCorrected) Then
                    _nameCorrected = _nameCorrected & gColDBNameList.Count.ToString
                    Exit For
                End If
            Next

            Return _nameCorrected
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CorrectFieldName", gMyName, False)
            NewError("ModuleDLL", "CorrectFieldName", ex.Message, "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Chooses a keyword list by gDatabaseSchema.DbType and tests the uppercased name against it
    ''' with String.Contains. A name counts as reserved when it appears anywhere in the list text,
    ''' including inside a longer keyword. Any database type not listed in the Select returns False.
    ''' </summary>
    Public Function WordReserved(ByRef _nameCorrected As String) As String
        'SQL Server 2005 Reserved Keywords (Regular)
        Dim _sqlServerKeywords As String = "AABORT ABS ABSOLUTE ACCESS ACTION ADA ADD ADMIN AFTER AGGREGATE ALIAS ALL ALLOCATE ALSO ALTER ALWAYS ANALYSE ANALYZE AND ANY ARE ARRAY AS ASC ASENSITIVE ASSERTION ASSIGNMENT ASYMMETRIC AT ATOMIC ATTRIBUTE ATTRIBUTES AUDIT AUTHORIZATION AUTO_INCREMENT AVG AVG_ROW_LENGTH BACKUP BACKWARD BEFORE BEGIN BERNOULLI BETWEEN BIGINT BINARY BIT BIT_LENGTH BITVAR BLOB BOOL BOOLEAN BOTH BREADTH BREAK BROWSE BULK BY CACHE CALL CALLED CARDINALITY CASCADE CASCADED CASE CAST CATALOG CATALOG_NAME CEIL CEILING CHAIN CHANGE CHAR CHAR_LENGTH CHARACTER CHARACTER_LENGTH CHARACTER_SET_CATALOG CHARACTER_SET_NAME CHARACTER_SET_SCHEMA CHARACTERISTICS CHARACTERS CHECK CHECKED CHECKPOINT CHECKSUM CLASS CLASS_ORIGIN CLOB CLOSE CLUSTER CLUSTERED COALESCE COBOL COLLATE COLLATION COLLATION_CATALOG COLLATION_NAME COLLATION_SCHEMA COLLECT COLUMN COLUMN_NAME COLUMNS COMMAND_FUNCTION COMMAND_FUNCTION_CODE COMMENT COMMIT COMMITTED COMPLETION COMPRESS COMPUTE CONDITION CONDITION_NUMBER CONNECT CONNECTION CONNECTION_NAME CONSTRAINT CONSTRAINT_CATALOG CONSTRAINT_NAME CONSTRAINT_SCHEMA CONSTRAINTS CONSTRUCTOR CONTAINS CONTAINSTABLE CONTINUE CONVERSION CONVERT  COPY CORR CORRESPONDING COUNT COVAR_POP COVAR_SAMP CREATE CREATEDB CREATEROLE CREATEUSER CROSS CSV CUBE CUME_DIST CURRENT CURRENT_DATE CURRENT_DEFAULT_TRANSFORM_GROUP CURRENT_PATH CURRENT_ROLE CURRENT_TIME CURRENT_TIMESTAMP CURRENT_TRANSFORM_GROUP_FOR_TYPE CURRENT_USER CURSOR CURSOR_NAME CYCLE DATA DATABASE DATABASES DATE DATETIME DATETIME_INTERVAL_CODE DATETIME_INTERVAL_PRECISION DAY DAY_HOUR DAY_MICROSECOND DAY_MINUTE DAY_SECOND DAYOFMONTH DAYOFWEEK DAYOFYEAR DBCC DEALLOCATE DEC DECIMAL DECLARE DEFAULT DEFAULTS DEFERRABLE DEFERRED DEFINED DEFINER DEGREE DELAY_KEY_WRITE DELAYED DELETE DELIMITER DELIMITERS DENSE_RANK DENY DEPTH DEREF DERIVED DESC DESCRIBE DESCRIPTOR DESTROY DESTRUCTOR DETERMINISTIC DIAGNOSTICS DICTIONARY DISABLE DISCONNECT DISK DISPATCH DISTINCT DISTINCTROW DISTRIBUTED DIV DO DOMAIN DOUBLE DROP DUAL DUMMY DUMP DYNAMIC DYNAMIC_FUNCTION DYNAMIC_FUNCTION_CODE EACH ELEMENT ELSE ELSEIF ENABLE ENCLOSED ENCODING ENCRYPTED END END-EXEC ENUM EQUALS ERRLVL ESCAPE ESCAPED EVERY EXCEPT EXCEPTION EXCLUDE EXCLUDING EXCLUSIVE EXEC EXECUTE EXISTING EXISTS EXIT EXP EXPLAIN EXTERNAL EXTRACT FALSE FETCH FIELDS FILE FILLFACTOR FILTER FINAL FIRST FLOAT FLOAT4 FLOAT8 FLOOR FLUSH FOLLOWING FOR FORCE FOREIGN FORTRAN FORWARD FOUND FREE FREETEXT FREETEXTTABLE FREEZE FROM FULL FULLTEXT FUNCTION FUSION G GENERAL GENERATED GET GLOBAL GO GOTO GRANT GRANTED GRANTS GREATEST GROUP GROUPING HANDLER HAVING HEADER HEAP HIERARCHY HIGH_PRIORITY HOLD HOLDLOCK HOST HOSTS HOUR HOUR_MICROSECOND HOUR_MINUTE HOUR_SECOND IDENTIFIED IDENTITY IDENTITY_INSERT IDENTITYCOL IF IGNORE ILIKE IMMEDIATE IMMUTABLE IMPLEMENTATION IMPLICIT IN INCLUDE INCLUDING INCREMENT INDEX INDICATOR INFILE INFIX INHERIT INHERITS INITIAL INITIALIZE INITIALLY INNER INOUT INPUT INSENSITIVE INSERT INSERT_ID INSTANCE INSTANTIABLE INSTEAD INT INT1 INT2 INT3 INT4 INT8 INTEGER INTERSECT INTERSECTION INTERVAL INTO INVOKER IS ISAM ISNULL ISOLATION ITERATE JOIN K KEY KEY_MEMBER KEY_TYPE KEYS KILL LANCOMPILER LANGUAGE LARGE LAST LAST_INSERT_ID LATERAL LEADING LEAST LEAVE LEFT LENGTH LESS LEVEL LIKE LIMIT LINENO LINES LISTEN LN LOAD LOCAL LOCALTIME LOCALTIMESTAMP LOCATION LOCATOR LOCK LOGIN LOGS LONG LONGBLOB LONGTEXT LOOP LOW_PRIORITY LOWER M MAP MATCH MATCHED MAX MAX_ROWS MAXEXTENTS MAXVALUE MEDIUMBLOB MEDIUMINT MEDIUMTEXT MEMBER MERGE MESSAGE_LENGTH MESSAGE_OCTET_LENGTH MESSAGE_TEXT METHOD MIDDLEINT MIN MIN_ROWS MINUS MINUTE MINUTE_MICROSECOND MINUTE_SECOND MINVALUE MLSLABEL MOD MODE MODIFIES MODIFY MODULE MONTH MONTHNAME MORE MOVE MULTISET MUMPS MYISAM NAME NAMES NATIONAL NATURAL NCHAR NCLOB NESTING NEW NEXT NO NO_WRITE_TO_BINLOG NOAUDIT NOCHECK NOCOMPRESS NOCREATEDB NOCREATEROLE NOCREATEUSER NOINHERIT NOLOGIN NONCLUSTERED NONE NORMALIZE NORMALIZED NOSUPERUSER NOT NOTHING NOTIFY NOTNULL NOWAIT NULL NULLABLE NULLIF NULLS NUMBER NUMERIC OBJECT OCTET_LENGTH OCTETS OF OFF OFFLINE OFFSET OFFSETS OIDS OLD ON ONLINE ONLY OPEN OPENDATASOURCE OPENQUERY OPENROWSET OPENXML OPERATION OPERATOR OPTIMIZE OPTION OPTIONALLY OPTIONS OR ORDER ORDERING ORDINALITY OTHERS OUT OUTER OUTFILE OUTPUT OVER OVERLAPS OVERLAY OVERRIDING OWNER PACK_KEYS PAD PARAMETER PARAMETER_MODE PARAMETER_NAME PARAMETER_ORDINAL_POSITION PARAMETER_SPECIFIC_CATALOG PARAMETER_SPECIFIC_NAME PARAMETER_SPECIFIC_SCHEMA PARAMETERS PARTIAL PARTITION PASCAL PASSWORD PATH PCTFREE PERCENT PERCENT_RANK PERCENTILE_CONT PERCENTILE_DISC PLACING PLAN PLI POSITION POSTFIX POWER PRECEDING PRECISION PREFIX PREORDER PREPARE PREPARED PRESERVE PRIMARY PRINT PRIOR PRIVILEGES PROC PROCEDURAL PROCEDURE PROCESS PROCESSLIST PUBLIC PURGE QUOTE RAID0 RAISERROR RANGE RANK RAW READ READS READTEXT REAL RECHECK RECONFIGURE RECURSIVE REF REFERENCES REFERENCING REGEXP REGR_AVGX REGR_AVGY REGR_COUNT REGR_INTERCEPT REGR_R2 REGR_SLOPE REGR_SXX REGR_SXY REGR_SYY REINDEX RELATIVE RELEASE RELOAD RENAME REPEAT REPEATABLE REPLACE REPLICATION REQUIRE RESET RESIGNAL RESOURCE RESTART RESTORE RESTRICT RESULT RETURN RETURNED_CARDINALITY RETURNED_LENGTH RETURNED_OCTET_LENGTH RETURNED_SQLSTATE RETURNS REVOKE RIGHT RLIKE ROLE ROLLBACK ROLLUP ROUTINE ROUTINE_CATALOG ROUTINE_NAME ROUTINE_SCHEMA ROW ROW_COUNT ROW_NUMBER ROWCOUNT ROWGUIDCOL ROWID ROWNUM ROWS RULE SAVE SAVEPOINT SCALE SCHEMA SCHEMA_NAME SCHEMAS SCOPE SCOPE_CATALOG SCOPE_NAME SCOPE_SCHEMA SCROLL SEARCH SECOND SECOND_MICROSECOND SECTION SECURITY SELECT SELF SENSITIVE SEPARATOR SEQUENCE SERIALIZABLE SERVER_NAME SESSION SESSION_USER SET SETOF SETS SETUSER SHARE SHOW SHUTDOWN SIGNAL SIMILAR SIMPLE SIZE SMALLINT SOME SONAME SOURCE SPACE SPATIAL SPECIFIC SPECIFIC_NAME SPECIFICTYPE SQL SQL_BIG_RESULT SQL_BIG_SELECTS SQL_BIG_TABLES SQL_CALC_FOUND_ROWS SQL_LOG_OFF SQL_LOG_UPDATE SQL_LOW_PRIORITY_UPDATES SQL_SELECT_LIMIT SQL_SMALL_RESULT SQL_WARNINGS SQLCA SQLCODE SQLERROR SQLEXCEPTION SQLSTATE SQLWARNING SQRT SSL STABLE START STARTING STATE STATEMENT STATIC STATISTICS STATUS STDDEV_POP STDDEV_SAMP STDIN STDOUT STORAGE STRAIGHT_JOIN STRICT STRING STRUCTURE STYLE SUBCLASS_ORIGIN SUBLIST SUBMULTISET SUBSTRING SUCCESSFUL SUM SUPERUSER SYMMETRIC SYNONYM SYSDATE SYSID SYSTEM SYSTEM_USER TABLE TABLE_NAME TABLES TABLESAMPLE TABLESPACE TEMP TEMPLATE TEMPORARY TERMINATE TERMINATED TEXT TEXTSIZE THAN THEN TIES TIME TIMESTAMP TIMEZONE_HOUR TIMEZONE_MINUTE TINYBLOB TINYINT TINYTEXT TO TOAST TOP TOP_LEVEL_COUNT TRAILING TRAN TRANSACTION TRANSACTION_ACTIVE TRANSACTIONS_COMMITTED TRANSACTIONS_ROLLED_BACK TRANSFORM TRANSFORMS TRANSLATE TRANSLATION TREAT TRIGGER TRIGGER_CATALOG TRIGGER_NAME TRIGGER_SCHEMA TRIM TRUE TRUNCATE TRUSTED TSEQUAL TYPE UESCAPE UID UNBOUNDED UNCOMMITTED UNDER UNDO UNENCRYPTED UNION UNIQUE UNKNOWN UNLISTEN UNLOCK UNNAMED UNNEST UNSIGNED UNTIL UPDATE UPDATETEXT UPPER USAGE USE USER USER_DEFINED_TYPE_CATALOG USER_DEFINED_TYPE_CODE USER_DEFINED_TYPE_NAME USER_DEFINED_TYPE_SCHEMA USING UTC_DATE UTC_TIME UTC_TIMESTAMP VACUUM VALID VALIDATE VALIDATOR VALUE VALUES VAR_POP VAR_SAMP VARBINARY VARCHAR VARCHAR2 VARCHARACTER VARIABLE VARIABLES VARYING VERBOSE VIEW VOLATILE WAITFOR WHEN WHENEVER WHERE WHILE WIDTH_BUCKET WINDOW WITH WITHIN WITHOUT WORK WRITE WRITETEXT X509 XOR YEAR YEAR_MONTH ZEROFILL ZONE"

        'Access Reserved Keywords (Regular)
        Dim _accessKeywords As String = "ADD ALL Alphanumeric ALTER AND ANY Application AS ASC Assistant AUTOINCREMENT Avg BETWEEN BINARY BIT BOOLEAN BY BYTE CHAR, CHARACTER COLUMN CompactDatabase CONSTRAINT Container Count COUNTER CREATE CreateDatabase CreateField CreateGroup CreateIndex CreateObject CreateProperty CreateRelation CreateTableDef CreateUser CreateWorkspace CURRENCY CURRENT CurrentUser DATABASE DATE DATETIME DELETE DESC Description DISALLOW DISTINCT DISTINCTROW Document DOUBLE DROP Echo Else End Eqv Error EXISTS Exit FALSE Field, Fields FillCache FLOAT, FLOAT4, FLOAT8 FOREIGN Form, Forms FROM Full FUNCTION GENERAL GetObject GetOption GotoPage GROUP GROUP BY GUID HAVING Idle IEEEDOUBLE, IEEESINGLE If IGNORE Imp IN INDEX Index, Indexes INNER INSERT InsertText INT, INTEGER, INTEGER1, INTEGER2, INTEGER4 INTO IS JOIN KEY LastModified LEFT Level Like LOGICAL, LOGICAL1 LONG, LONGBINARY, LONGTEXT Macro Match Max, Min, Mod MEMO Module MONEY Move NAME NewPassword NO Not Note NULL NUMBER, NUMERIC Object OLEOBJECT OFF ON OpenRecordset OPTION OR ORDER Orientation Outer OWNERACCESS Parameter PARAMETERS Partial PERCENT PIVOT PRIMARY PROCEDURE Property Queries Query Quit REAL Recalc Recordset REFERENCES Refresh RefreshLink RegisterDatabase Relation Repaint RepairDatabase Report Reports Requery RIGHT SCREEN SECTION SELECT SET SetFocus SetOption SHORT SINGLE SMALLINT SOME SQL StDev, StDevP STRING Sum TABLE TableDef, TableDefs TableID TEXT TIME, TIMESTAMP TOP TRANSFORM TRUE Type UNION UNIQUE UPDATE USER VALUE VALUES Var, VarP VARBINARY, VARCHAR VERSION WHERE WITH Workspace Xor Year YES YESNO"

        'MySQL
        Dim _mySqlKeywords As String = "ADD ALL ALTER ANALYZE AND AS ASC AUTO_INCREMENT BDB BERKELEYDB BETWEEN BIGINT BINARY BLOB BOTH BTREE BY CASCADE CASE CHANGE CHAR CHARACTER CHECK COLLATE COLUMN COLUMNS CONSTRAINT CREATE CROSS CURRENT_DATE CURRENT_TIME CURRENT_TIMESTAMP DATABASE DATABASES DAY_HOUR DAY_MINUTE DAY_SECOND DEC DECIMAL DEFAULT DELAYED DELETE DESC DESCRIBE DISTINCT DISTINCTROW DIV DOUBLE DROP ELSE ENCLOSED ERRORS ESCAPED EXISTS EXPLAIN FALSE FIELDS FLOAT FOR FORCE FOREIGN FROM FULLTEXT FUNCTION GEOMETRY GRANT GROUP HASH HAVING HELP HIGH_PRIORITY HOUR_MINUTE HOUR_SECOND IF IGNORE IN INDEX INFILE INNER INNODB INSERT INT INTEGER INTERVAL INTO IS JOIN KEY KEYS KILL LEADING LEFT LIKE LIMIT LINES LOAD LOCALTIME LOCALTIMESTAMP LOCK LONG LONGBLOB LONGTEXT LOW_PRIORITY MASTER_SERVER_ID MATCH MEDIUMBLOB MEDIUMINT MEDIUMTEXT MIDDLEINT MINUTE_SECOND MOD MRG_MYISAM NATURAL NOT NULL NUMERIC ON OPTIMIZE OPTION OPTIONALLY OR ORDER OUTER OUTFILE PRECISION PRIMARY PRIVILEGES PROCEDURE PURGE READ REAL REFERENCES REGEXP RENAME REPLACE REQUIRE RESTRICT RETURNS REVOKE RIGHT RLIKE RTREE SELECT SET SHOW SMALLINT SOME SONAME SPATIAL SQL_BIG_RESULT SQL_CALC_FOUND_ROWS SQL_SMALL_RESULT SSL STARTING STRAIGHT_JOIN STRIPED TABLE TABLES TERMINATED THEN TINYBLOB TINYINT TINYTEXT TO TRAILING TRUE TYPES UNION UNIQUE UNLOCK UNSIGNED UPDATE USAGE USE USER_RESOURCES USING VALUES VARBINARY VARCHAR VARCHARACTER VARYING WARNINGS WHEN WHERE WITH WRITE XOR YEAR_MONTH ZEROFILL"

        'Oracle Reserved Keywords (Regular)
        Dim _oracleKeywords As String = "ACCESS ADD ALL ALTER AND ANY AS ASC AUDIT BETWEEN BY CHAR CHECK CLUSTER COLUMN COMMENT COMPRESS CONNECT CREATE CURRENT DATE DECIMAL DEFAULT DELETE DESC DISTINCT DROP ELSE EXCLUSIVE EXISTS FILE FLOAT FOR FROM GRANT GROUP HAVING IDENTIFIED IMMEDIATE IN INCREMENT INDEX INITIAL INSERT INTEGER INTERSECT INTO IS LEVEL LIKE LOCK LONG MAXEXTENTS MINUS MLSLABEL MODE MODIFY NOAUDIT NOCOMPRESS NOT NOWAIT NULL NUMBER OF OFFLINE ON ONLINE OPTION OR ORDER PCTFREE PRIOR PRIVILEGES PUBLIC RAW RENAME RESOURCE REVOKE ROW ROWID ROWNUM ROWS SELECT SESSION SET SHARE SIZE SMALLINT START SUCCESSFUL SYNONYM SYSDATE TABLE THEN TO TRIGGER UID UNION UNIQUE UPDATE USER VALIDATE VALUES VARCHAR VARCHAR2 VIEW WHENEVER WHERE WITH"


        ' Azure shares the SQL Server list. Only Access, SQL Server, Azure, MySQL and Oracle have
        ' lists.
        Select Case gDatabaseSchema.DbType
            Case DatabaseType.Access
                ' Contains is case-sensitive, while the Access list mixes upper and lower case
                ' entries. An uppercased name therefore matches only the parts of that list
                ' written in capitals.
                Return _accessKeywords.Contains(UCase(_nameCorrected))
            Case DatabaseType.SQLServer
                Return _sqlServerKeywords.Contains(UCase(_nameCorrected))
            Case DatabaseType.Azure
                Return _sqlServerKeywords.Contains(UCase(_nameCorrected))
            Case DatabaseType.MySQL
                Return _mySqlKeywords.Contains(UCase(_nameCorrected))
            Case DatabaseType.Oracle
                Return _oracleKeywords.Contains(UCase(_nameCorrected))
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Returns two values through ByRef arguments: a column type name, and its size text with the
    ''' parentheses included, ready to be joined as in "decimal" &amp; "(15,5)". Types without a
    ''' size get an empty second value.
    ''' </summary>
    Public Sub GetDatabaseDataTypeByQBDataType(_qbDataType As qbColumnsDataType, ByRef dataType As String, ByRef _DataTypeLenght As String)
        Try
            Select Case _qbDataType
                ' An unknown type gives empty strings for both outputs, unlike Case Else, which
                ' falls back to varchar(255).
                Case qbColumnsDataType.qbColDTUnknown
                    dataType = ""
                    _DataTypeLenght = ""
                Case qbColumnsDataType.qbColDTNumeric
                    ' Numeric, float, numeric-with-decimals and currency all map to decimal(15,5):
                    ' 15 digits in total, 5 of them after the point.
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case qbColumnsDataType.qbColDTBool
                    dataType = "bit"
                    _DataTypeLenght = ""
                Case qbColumnsDataType.qbColDTDateTime
                    dataType = "datetime"
                    _DataTypeLenght = ""
                Case qbColumnsDataType.qbColDTDate
                    ' Date and date-time both map to datetime, so a date-only value is stored with
                    ' a time part.
                    dataType = "datetime"
                    _DataTypeLenght = ""
                Case qbColumnsDataType.qbColDTText
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case qbColumnsDataType.qbColDTPhone
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case qbColumnsDataType.qbColDTEmail
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case qbColumnsDataType.qbColDTInteger
                    dataType = "int"
                    _DataTypeLenght = ""
                Case qbColumnsDataType.qbColDTFloat
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case qbColumnsDataType.qbColDTNumericWithDecimals
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case qbColumnsDataType.qbColDTCurrency
                    dataType = "decimal"
                    _DataTypeLenght = "(15,5)"
                Case qbColumnsDataType.qbColDTAlphaNumeric
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case qbColumnsDataType.qbColDTEnumetared
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case qbColumnsDataType.qbColDTQBList
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
                Case qbColumnsDataType.qbColDTTextBox
                    ' Text boxes are the only case that uses TEXT, with a length of 4095. Every
                    ' other text-like type gets varchar(255).
                    dataType = "TEXT"
                    _DataTypeLenght = "(4095)"
                ' Any enum value not named above, including ones added later, falls back to
                ' varchar(255).
                Case Else
                    dataType = "varchar"
                    _DataTypeLenght = "(255)"
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDatabaseDataTypeByQBDataType", gMyName, False)
            NewError("ModuleDLL", "GetDatabaseDataTypeByQBDataType", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new Date from the parts of dt down to the chosen unit and sets the smaller parts to
    ''' zero. For example, 14:37:52 cut to Hour gives 14:00:00 on the same day, and cut to Minute
    ''' gives 14:37:00.
    ''' </summary>
    Public Function TruncateTo(dt As Date, _truncateTo As DateTruncate) As Date
        ' Year and Month set the month or day to 1, not 0, since a Date cannot hold a zero month
        ' or day.
        If _truncateTo = DateTruncate.Year Then
            Return New Date(dt.Year, 1, 1)
        ElseIf _truncateTo = DateTruncate.Month Then
            Return New Date(dt.Year, dt.Month, 1)
        ElseIf _truncateTo = DateTruncate.Day Then
            Return New Date(dt.Year, dt.Month, dt.Day)
        ElseIf _truncateTo = DateTruncate.Hour Then
            Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, 0, 0)
        ElseIf _truncateTo = DateTruncate.Minute Then
            Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, 0)
        Else
            ' Any other DateTruncate value keeps everything down to the second. It still drops the
            ' milliseconds and smaller ticks, because the constructor takes no fraction of a
            ' second.
            Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
        End If
    End Function

    ' ReSharper disable once InconsistentNaming
    Public Function OpenDatabaseConnection() As Boolean
        ' Picks a provider by gDatabaseSchema.DbType, creates and opens a connection in that
        ' type's module-level variable, and records the connection string it used. It returns True
        ' and sets gConnectionOpen only after the open succeeds. A failure logs the message,
        ' copies it into gStatusMessage, clears gConnectionOpen and returns False.
        Try
            ' With no schema loaded there is nothing to connect to, so the flag is cleared and
            ' False is returned before any connection object is touched.
            If IsNothing(gDatabaseSchema) Then
                gConnectionOpen = False
                Return False
            End If
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    ' Access goes through OleDb. The connection object is newly created just
                    ' above, so its state is Closed and Open always runs.
                    oConnAccess = New OleDbConnection(gDatabaseSchema.ConnectionString)
                    If oConnAccess.State = ConnectionState.Closed Then
                        oConnAccess.Open()
                    End If
                    ' gConnectionString is set after Open succeeds, so a failed open leaves the
                    ' earlier value in place.
                    gConnectionString = gDatabaseSchema.ConnectionString
                Case DatabaseType.SQLServer
                    ' SQL Server and MySQL get ";database=" and DbName appended to the schema's
                    ' connection string. Access, Azure and Oracle use it unchanged.
                    oConnSQL = New SqlConnection(gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName)
                    If oConnSQL.State = ConnectionState.Closed Then
                        oConnSQL.Open()
                    End If
                    ' The string stored here is the same one the SqlConnection was built with, so
                    ' later code sees the database name too.
                    gConnectionString = gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName
                Case DatabaseType.Azure
                    ' Azure uses the same SqlConnection variable as SQL Server, so whichever of
                    ' the two opened last is the one held in oConnSQL.
                    oConnSQL = New SqlConnection(gDatabaseSchema.ConnectionString)
                    If oConnSQL.State = ConnectionState.Closed Then
                        oConnSQL.Open()
                    End If
                    gConnectionString = gDatabaseSchema.ConnectionString
                Case DatabaseType.MySQL
                    Try
                        ' MySQL stores gConnectionString before opening, so a failed open still
                        ' leaves the new string in the global.
                        gConnectionString = gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName
                        oConnMySQL = New MySql.Data.MySqlClient.MySqlConnection(gDatabaseSchema.ConnectionString & ";database=" & gDatabaseSchema.DbName)
                        If oConnMySQL.State = ConnectionState.Closed Then
                            oConnMySQL.Open()
                        End If
                    Catch ex As Exception
                        ' A failed open goes on to the handler below, as for the other types.
                        Throw
                    End Try
                Case DatabaseType.Oracle
                    ' Oracle goes through the managed OracleConnection provider with the schema's
                    ' connection string unchanged.
                    oConnOracle = New OracleConnection(gDatabaseSchema.ConnectionString)
                    If oConnOracle.State = ConnectionState.Closed Then
                        oConnOracle.Open()
                    End If
                    gConnectionString = gDatabaseSchema.ConnectionString
            End Select
            ' This is reached only when no exception was raised, after the Case for the current
            ' DbType has run.
            gConnectionOpen = True

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnection", gMyName, False)
            gStatusMessage = ex.Message
            gConnectionOpen = False
            ' This handler reports the error under gTask.Name, where the other routines use
            ' "ModuleDLL". gTask must therefore be set for the error to be recorded.
            NewError(gTask.Name, "Method: OpenDatabaseConnection", ex.Message, "")
            Return False
        End Try
    End Function

#End Region

End Module
