Module modSQL

#Region "Watcher"

#Region "Not Latest"
#Region "MonthLength"
#Region "TableNames"
    ''' <summary>
    ''' Lists dbo tables having both an EmisCode and an ImportYear column, skipping names starting
    ''' with MS or Warehouse. With sp True the same query comes wrapped as a stored procedure.
    ''' </summary>
    Public Function spLIA_TableNames(ByVal sp As Boolean) As String
        ' Starting empty means that with sp False only the SELECT is returned, ready to run as it
        ' stands.
        Dim Strings As String = ""
        If sp = True Then
            Strings = "CREATE Procedure spLIA_TableNames " & vbCrLf _
                    & "AS " & vbCrLf _
                    & "BEGIN " & vbCrLf
        End If
        ' The inner join to the derived table iys keeps a table only if it also has an ImportYear
        ' column. A dbo table with EmisCode and ImportYear is listed, and one with EmisCode alone
        ' is dropped.
        Strings = Strings & "SELECT t.name AS table_name " & vbCrLf _
                & "FROM sys.tables AS t " & vbCrLf _
                & "INNER JOIN sys.columns c ON t.OBJECT_ID = c.OBJECT_ID " & vbCrLf _
                & "INNER JOIN " & vbCrLf _
                & "(SELECT it.name AS table_name " & vbCrLf _
                & " FROM sys.tables AS it " & vbCrLf _
                & " INNER JOIN sys.columns ic ON it.OBJECT_ID = ic.OBJECT_ID " & vbCrLf _
                & " WHERE ic.name = 'ImportYear' and schema_name(schema_id) = 'dbo') as iys on t.name = iys.table_name " & vbCrLf _
                & "WHERE (c.name = 'EmisCode' and schema_name(schema_id) = 'dbo') and t.name not like 'MS%' and t.name not like 'Warehouse%' " & vbCrLf _
                & "Order by table_name " & vbCrLf

        ' END is added under the same test that added BEGIN, so the wrapper is either whole or
        ' absent.
        If sp = True Then
            Strings = Strings & "END"
        End If
        Return Strings
    End Function
#End Region

#Region "TableColumns"
    ''' <summary>
    ''' Matches on OBJECT_NAME alone, so same-named tables in other schemas also return their
    ''' columns.
    ''' </summary>
    Public Function spLIA_TableColumns(ByVal sp As Boolean) As String
        ' The @tName parameter is declared only in the procedure form.
        Dim Strings As String = ""
        If sp = True Then
            Strings = "CREATE Procedure spLIA_TableColumns " & vbCrLf _
               & "@tName nvarchar(250) " & vbCrLf _
               & "AS " & vbCrLf _
               & "BEGIN " & vbCrLf
        End If
        ' With sp False the query still refers to @tName, so the caller must bind a value for it.
        Strings = Strings & "SELECT " & vbCrLf _
            & " OBJECT_NAME(c.OBJECT_ID) TableName " & vbCrLf _
            & " ,c.name AS ColumnName " & vbCrLf _
            & " ,t.name AS TypeName " & vbCrLf _
            & " ,c.max_length as Lenght " & vbCrLf _
            & " ,c.PRECISION " & vbCrLf _
            & "FROM sys.columns AS c " & vbCrLf _
            & "JOIN sys.types AS t ON c.user_type_id=t.user_type_id " & vbCrLf _
            & "WHERE OBJECT_NAME(c.OBJECT_ID) = @tName " & vbCrLf _
            & "ORDER BY ColumnName; " & vbCrLf
        If sp = True Then
            Strings = Strings & "END"
        End If
        Return Strings
    End Function
#End Region

#Region "MonthLength"
    ''' <summary>
    ''' Covers every dbo table except those starting with MS. With vw True the query becomes the
    ''' body of a view.
    ''' </summary>
    Public Function vwLIA_TablesColumns(ByVal vw As Boolean) As String
        ' A view needs no BEGIN/END, so the vw form adds only CREATE View ... AS.
        Dim Strings As String = ""
        If vw = True Then
            Strings = "CREATE View vwLIA_TablesColumns " & vbCrLf _
                    & "AS " & vbCrLf
        End If
        Strings = Strings & "SELECT " & vbCrLf _
                & " OBJECT_NAME(c.OBJECT_ID) [TableName] " & vbCrLf _
                & " ,c.name AS [ColumnName] " & vbCrLf _
                & " ,t.name AS [TypeName] " & vbCrLf _
                & " ,c.max_length as [Lenght] " & vbCrLf _
                & " ,c.PRECISION " & vbCrLf _
                & "FROM sys.columns AS c " & vbCrLf _
                & "INNER JOIN sys.types AS t ON c.user_type_id=t.user_type_id " & vbCrLf _
                & "INNER JOIN sys.tables AS st ON st.OBJECT_ID = c.OBJECT_ID " & vbCrLf _
                & "WHERE schema_name(st.schema_id) = 'dbo' AND OBJECT_NAME(c.OBJECT_ID) Not Like 'MS%'"
        ' SQL Server rejects ORDER BY in a view without TOP, so the sort is added only when the
        ' text is run as a plain query.
        If vw = False Then
            ' Each column is ordered within its table because the sort is on table name first.
            Strings = Strings & "ORDER BY [TableName], [ColumnName] " & vbCrLf
        End If
        Return Strings
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Lists imports that are not each school's latest, together with their extraction dates. With
    ''' vw True the view is named from sqlLIA, and neither form has an ORDER BY.
    ''' </summary>
    Public Function vwLIA_NotLatestImportAll_NotFS(ByVal vw As Boolean) As String
        Dim Strings As String = ""
        If vw = True Then
            Strings = "CREATE View " & sqlLIA & vbCrLf _
                    & "AS " & vbCrLf
        End If
        ' The first WHERE test drops December imports from the current year: month 12 gives 12 + Y
        ' on both sides of the comparison, and Y <= Y - 1 is false, while a December import from
        ' any earlier year passes through the OR.
        Strings = Strings & "SELECT dbo.General_Info.EMISCode AS [Computer], dbo.General_Info.SchoolName, dbo.General_Info.District AS DCNAME, dbo.General_Info.[Address3] as [Town:],  " & vbCrLf _
                & "                      dbo.General_Info.ImportDate, dbo.General_Info.ImportYear, dbo.General_Info.ImportMonth, dbo.General_Info.[TelCode1] AS [Tel_Code:], dbo.General_Info.[Telephone1] AS [Tel_No:], " & vbCrLf _
                & "                      dbo.General_Info.FaxCode as Fax_Code, dbo.General_Info.[Fax] AS [Fax_No:], dbo.General_Info.TSSchoolStatus, DI.DateExtracted, DI.DateFeedBackReceived " & vbCrLf _
                & "FROM         dbo.General_Info LEFT JOIN" & vbCrLf _
                & "                      Databases_Imported as DI ON dbo.General_Info.EmisCode = DI.EmisCode AND  " & vbCrLf _
                & "                      dbo.General_Info.ImportYear = DI.ImportYear And dbo.General_Info.ImportMonth = DI.ImportMonth " & vbCrLf _
                & "WHERE      (((dbo.General_Info.ImportMonth + CAST(dbo.General_Info.ImportYear as INT)) <> (12 + dbo.General_Info.ImportYear))OR CAST(dbo.General_Info.ImportYear as INT) <= YEAR(GetDate())-1) AND " & vbCrLf _
                & "           (DI.DateExtracted IS NULL OR (DI.DateExtracted IS NOT NULL AND DI.DateFeedBackReceived IS NOT NULL)) AND " & vbCrLf _
                & "   " & vbTab & vbTab & "(CAST(dbo.General_Info.ImportYear AS int)  " & vbCrLf _
                & "                      * 100 + dbo.General_Info.ImportMonth <> " & vbCrLf _
                & "                          (SELECT     MAX(CAST(ImportYear AS int) * 100 + ImportMonth) AS Latest " & vbCrLf _
                & "                            FROM          dbo.General_Info AS GI " & vbCrLf _
                & "                            WHERE(GI.EmisCode = dbo.General_Info.EmisCode) AND (((GI.ImportMonth + CAST(GI.ImportYear as INT)) <> (12 + CAST(GI.ImportYear as INT)) OR CAST(GI.ImportYear as INT) <= YEAR(GetDate())-1)) " & vbCrLf _
                & "                            GROUP BY EmisCode)) " & vbCrLf _
                & "GROUP BY dbo.General_Info.EMISCode, dbo.General_Info.SchoolName, dbo.General_Info.District, dbo.General_Info.[Address3], dbo.General_Info.ImportDate,  " & vbCrLf _
                & "         dbo.General_Info.ImportYear, dbo.General_Info.ImportMonth, dbo.General_Info.[TelCode1], dbo.General_Info.[Telephone1], dbo.General_Info.FaxCode, dbo.General_Info.[Fax], " & vbCrLf _
                & "         dbo.General_Info.TSSchoolStatus, DI.DateExtracted, DI.DateFeedBackReceived "
        Return Strings
    End Function
    ''' <summary>
    ''' Lists open schools of the current data year from the data database, with district, contact,
    ''' circuit manager, funding and latest-import details.
    ''' </summary>
    Public Function vw_LatestImportAllYears(ByVal vw As Boolean) As String
        Dim Strings As String = ""
        If vw = True Then
            Strings = "CREATE View vw_LatestImportAllYears " & vbCrLf _
                    & "AS " & vbCrLf
        End If
        ' TOP (100) PERCENT is what lets the trailing ORDER BY compile inside CREATE VIEW.
        Strings = Strings & " SELECT     TOP (100) PERCENT T1.Computer, T1.[School_Name:] AS SchoolName, T2.DCNAME, T1.[Town:], T1.[Type of School:]," & _
                " T1.[Category of School:],  T1.District5, T1.EksSentrum, T1.[Principal Title] + ' ' + T1.[Principal_Ini] + ' ' + T1.[Principal Surn] as Principal, " & _
                " dbo.General_Info.ImportDate, COALESCE(dbo.General_Info.ImportYear,'0') as ImportYear, COALESCE(dbo.General_Info.ImportMonth,0) AS ImportMonth, " & _
                " T1.DataYear, T1.Closed, T1.[Tel_Code:], T1.[Tel_No:], T1.Fax_Code, T1.[Fax_No:], COALESCE(T1.EMail,'') AS EMail, " & _
                " COALESCE(T1.EmailAlt,'') as EmailAlt, T1.SMD, T1.HealthFacility, T1.Section1, T1.Municipal, " & _
                " FSDist.NAME as MunicipalName, T1.LAT, T1.LONG, " & _
                " COALESCE(CircMan.Title,'') + ' ' + COALESCE(CircMan.Initials,'') + ' ' + COALESCE(CircMan.Surname,'') as CircuitManagerName, " & _
                " NormsStandards.Quintiles, " & _
                " CASE WHEN T1.Municipal BETWEEN 191 AND 193 AND  T1.District5 = 'DC19' THEN 'BHM' WHEN T1.District5 = 'DC19' THEN 'PHT' ELSE '' END AS SubDC " & _
                " FROM data.dbo.[5Districts] AS T2 INNER JOIN data.dbo.[96Address] AS T1 ON T1.District5 = T2.DC " & _
                " Left Join data.dbo.SMD as CircMan on T1.SMD = CircMan.SMD_no and T1.DataYear = CircMan.DataYear and T1.District5 = CircMan.District5 " & _
                " Left Join data.dbo.FSDistricts as FSDist on T1.Municipal = FSDist.Munisipal " & _
                " Left Join data.dbo.[Norms&StandardsSchoolFundingTable] as NormsStandards on T1.Computer = NormsStandards.EMIS and t1.DataYear = NormsStandards.DataYear " & _
                " Left JOIN dbo.General_Info ON ((T1.Computer = dbo.General_Info.EmisCode) AND (CAST(dbo.General_Info.ImportYear AS int) * 100 + dbo.General_Info.ImportMonth = " & _
                "(SELECT     MAX(CAST(ImportYear AS int) * 100 + ImportMonth) AS Latest FROM          dbo.General_Info AS GI WHERE      (EmisCode = T1.Computer) AND (District5 = T2.DC) GROUP BY EmisCode))) " & _
                "WHERE     ((T1.DataYear = YEAR(GETDATE())) AND (T1.Closed IS NULL) AND (T1.Closed_EMIS IS NULL) AND (T1.[n/f] IS NULL) AND ([Type of School:] = N'Farm' OR [Type of School:] = N'Public' OR [Type of School:] = N'Hospital' OR [Type of School:] = N'Independent')) ORDER BY T2.DC, SchoolName " & vbCrLf
        Return Strings
    End Function
    ''' <summary>
    ''' Returns the same column shape as vw_LatestImportAllYears but from General_Info alone.
    ''' Columns that General_Info lacks are filled with '', and DataYear with the current year.
    ''' </summary>
    Public Function vw_LatestImportAllYears_NotFS(ByVal vw As Boolean) As String
        Dim Strings As String = ""
        If vw = True Then
            Strings = "CREATE View vw_LatestImportAllYears " & vbCrLf _
                    & "AS " & vbCrLf
        End If
        ' Only rows whose key equals the school's highest key are kept. Two rows with the same
        ' year and month for one school both appear.
        Strings = Strings & "SELECT TOP (100) PERCENT dbo.General_Info.EMISCode AS [Computer], dbo.General_Info.SchoolName, dbo.General_Info.District AS DCNAME, dbo.General_Info.[Address3] as [Town:], '' AS [Type of School:], '' AS [Category of School:], '' AS District5, " & vbCrLf _
                & "                      dbo.General_Info.ExamCentreNumber AS EksSentrum, dbo.General_Info.ImportDate, dbo.General_Info.ImportYear, dbo.General_Info.ImportMonth, Year(GetDate()) AS DataYear, '' AS Closed, " & vbCrLf _
                & "                      dbo.General_Info.[TelCode1] AS [Tel_Code:], dbo.General_Info.[Telephone1] AS [Tel_No:], dbo.General_Info.FaxCode as Fax_Code, dbo.General_Info.[Fax] AS [Fax_No:], dbo.General_Info.EMail, dbo.General_Info.EmailAlt, '' AS SMD,  " & vbCrLf _
                & "                      '' AS HealthFacility, '' AS Section1 " & vbCrLf _
                & "FROM         dbo.General_Info " & vbCrLf _
                & "WHERE     (CAST(dbo.General_Info.ImportYear AS int) * 100 + dbo.General_Info.ImportMonth = " & vbCrLf _
                & "                          (SELECT     MAX(CAST(ImportYear AS int) * 100 + ImportMonth) AS Latest " & vbCrLf _
                & "                            FROM          dbo.General_Info AS GI " & vbCrLf _
                & "                            WHERE      (GI.EmisCode = dbo.General_Info.EmisCode) " & vbCrLf _
                & "                            GROUP BY EmisCode))" & vbCrLf _
                & "ORDER BY SchoolName "
        Return Strings
    End Function

    ''' <summary>
    ''' One row per school for its latest import, found by the same year*100 + month key.
    ''' </summary>
    Public Function vw_LatestImportNoDetail() As String
        ' The subquery is correlated on GIN.EmisCode, so each school gets its own maximum. Imports
        ' (Y, 11) and (Y+1, 2) give keys Y*100+11 and Y*100+102, so the later year wins.
        Return "CREATE VIEW [dbo].[vw_LatestImportAllYears_NoDetail] AS SELECT        EmisCode, ImportDate, ImportYear, ImportMonth " & _
            "FROM            dbo.General_Info AS GIN " & _
            "WHERE        (CAST(ImportYear AS int) * 100 + ImportMonth =                             (SELECT        MAX(CAST(ImportYear AS int) * 100 + ImportMonth) AS Latest                               FROM            dbo.General_Info AS GI                               WHERE        (EmisCode = GIN.EmisCode)))"
    End Function

    ''' <summary>
    ''' Counts a school's ReportMarks rows for one import month and year.
    ''' </summary>
    Public Function sp_LatestMarkCount() As String
        ' @iYear filters both ImportYear and DataYear, so only marks whose data year equals the
        ' import year are counted. @EMIS is matched with LIKE, so a pattern such as '%' covers
        ' every school.
        Return "CREATE Procedure sp_LatestMarkCount " & vbCrLf _
                     & "@EMIS varchar(15), @iYear nvarchar(4), @iMonth int " & vbCrLf _
                     & "AS " & vbCrLf _
                   & "BEGIN " & vbCrLf _
                  & "SELECT  dbo.ReportMarks.EmisCode, dbo.ReportMarks.ImportMonth, dbo.ReportMarks.ImportYear, " & vbCrLf _
                   & "COUNT(dbo.ReportMarks.Datayear) AS MarksCount " & vbCrLf _
                  & "FROM dbo.ReportMarks " & vbCrLf _
                  & "WHERE  dbo.ReportMarks.ImportMonth = @iMonth AND  dbo.ReportMarks.ImportYear = @iYear " & vbCrLf _
                  & "AND dbo.ReportMarks.EMISCode  like @EMIS AND  dbo.ReportMarks.DataYear = @iYear " & vbCrLf _
                  & "GROUP BY dbo.ReportMarks.EmisCode, dbo.ReportMarks.ImportMonth, dbo.ReportMarks.ImportYear, dbo.ReportMarks.Datayear " & vbCrLf _
                     & "END"
    End Function

    ''' <summary>
    ''' Returns the highest WeekId per school for the given import month and year.
    ''' </summary>
    Public Function sp_LatestAttendance() As String
        ' @EMIS is matched with LIKE, so a pattern returns one row per matching school. A school
        ' with no rows for that month and year returns nothing.
        Return "CREATE Procedure sp_LatestAttendance " & vbCrLf _
                     & "@EMIS varchar(15), @iYear nvarchar(4), @iMonth int " & vbCrLf _
                     & "AS " & vbCrLf _
                   & "BEGIN " & vbCrLf _
                  & "SELECT  dbo.AbsenteeStatistics.EmisCode, dbo.AbsenteeStatistics.ImportMonth, dbo.AbsenteeStatistics.ImportYear, " & vbCrLf _
                   & "MAX(dbo.AbsenteeStatistics.WeekId) AS LatestWeek " & vbCrLf _
                  & "FROM dbo.AbsenteeStatistics " & vbCrLf _
                  & "WHERE  dbo.AbsenteeStatistics.ImportMonth = @iMonth AND  dbo.AbsenteeStatistics.ImportYear = @iYear " & vbCrLf _
                  & "AND dbo.AbsenteeStatistics.EMISCode  like @EMIS " & vbCrLf _
                  & "GROUP BY dbo.AbsenteeStatistics.EmisCode, dbo.AbsenteeStatistics.ImportMonth, dbo.AbsenteeStatistics.ImportYear" & vbCrLf _
                     & "END"
    End Function

    Public Function sp_LatestAttendanceCount() As String
        ' The inner join to vw_LatestImportAllYears_NoDetail, created by vw_LatestImportNoDetail,
        ' limits AbsenteeStatistics to each school's latest year and month. Schools with no weeks
        ' in @iYear get no row instead of a zero.
        Return "CREATE Procedure sp_LatestAttendanceCount " & vbCrLf _
                         & "@EMIS varchar(15), @iYear nvarchar(4) AS " & vbCrLf _
                        & "BEGIN " & vbCrLf _
                       & "SELECT  vwLIAY.EmisCode, vwLIAY.ImportMonth, vwLIAY.ImportYear, COUNT(ASt.WeekId) AS NumberWeeks " & vbCrLf _
                       & "FROM dbo.AbsenteeStatistics AS ASt INNER JOIN " & vbCrLf _
                       & "vw_LatestImportAllYears_NoDetail AS vwLIAY ON ASt.EmisCode = vwLIAY.EmisCode AND ASt.ImportYear = vwLIAY.ImportYear AND " & vbCrLf _
                       & "ASt.ImportMonth = vwLIAY.ImportMonth " & vbCrLf _
                       & "WHERE     (YEAR(ASt.WeekId) = @iYear) AND (vwLIAY.EmisCode like @EMIS) " & vbCrLf _
                       & "GROUP BY vwLIAY.EmisCode, vwLIAY.ImportMonth, vwLIAY.ImportYear" & vbCrLf _
                         & "END"
    End Function

    ''' <summary>
    ''' Same latest-import filter as the views, with no CREATE wrapper, for the program to run
    ''' directly.
    ''' </summary>
    Public Function vw_LatestImportAllYears_NotFS_ProgOnly() As String
        ' Only four columns come back, and there is no ORDER BY, so row order is up to the server.
        Return "SELECT TOP (100) PERCENT dbo.General_Info.EMISCode AS [Computer], dbo.General_Info.ImportYear, dbo.General_Info.ImportMonth, dbo.General_Info.EMail " & vbCrLf _
                & "FROM         dbo.General_Info " & vbCrLf _
                & "WHERE     (CAST(dbo.General_Info.ImportYear AS int) * 100 + dbo.General_Info.ImportMonth = " & vbCrLf _
                & "                          (SELECT     MAX(CAST(ImportYear AS int) * 100 + ImportMonth) AS Latest " & vbCrLf _
                & "                            FROM          dbo.General_Info AS GI " & vbCrLf _
                & "                            WHERE      (GI.EmisCode = dbo.General_Info.EmisCode) " & vbCrLf _
                & "                            GROUP BY EmisCode)) "
    End Function
#End Region

    ''' <summary>
    ''' Builds the watcher log report. The flags decide which optional filters are appended to the
    ''' WHERE clause before the fixed SELECT text is put around it.
    ''' </summary>
    Public Function sp_WatcherLog(ByVal forCap As Boolean, ByVal iSuc As Boolean, _
                                  ByVal eNumb As String, Optional ByVal iY As Boolean = False, _
                                  Optional ByVal iM As Boolean = False) As String
        ' Callers must bind @Started, @Ended and @EMS, plus @Capturer, @iMonth and @iYear when
        ' those flags are set. A row whose Ended is NULL never satisfies Ended <= @Ended.
        Dim Strings As String = "WHERE WWL.[Started] >= @Started AND WWL.[Ended] <= @Ended AND WWL.EmisCode LIKE @EMS "

        ' Each fragment ends with a space, so fragments can be appended in any combination. With
        ' forCap True, iSuc False and iM True, the clause gains the Capturer, Uploaded = 0 and
        ' ImportMonth tests in that order.
        If forCap = True Then
            Strings = Strings & "AND WWL.[Capturer] = @Capturer "
        End If
        ' Uploaded = 0 skips rows where Uploaded is NULL as well as successful uploads.
        If iSuc = False Then
            Strings = Strings & "AND WWL.[Uploaded] = 0 "
        End If
        ' The month test comes before the year test even though iY precedes iM in the parameters.
        ' Order does not matter because all the tests are joined with AND.
        If iM = True Then
            Strings = Strings & "AND WWL.ImportMonth = @iMonth "
        End If
        ' LIKE lets the caller pass a year pattern as well as an exact year.
        If iY = True Then
            Strings = Strings & "AND WWL.ImportYear LIKE @iYear "
        End If
        ' School details come from a LEFT JOIN, so log rows for schools missing from the view keep
        ' NULL District5 and SchoolName.
        Return "SELECT vwLI.[District5], WWL.EmisCode, vwLI.SchoolName, WWL.ImportYear, " _
                & "WWL.ImportMonth, WWL.[Capturer], " _
                & "      WWL.[Started], WWL.[Ended], WWL.[FS], WWL.[Special], WWL.[Archive], " _
                & "WWL.[Lock], " _
                & "      WWL.[Overwrite], WWL.[Older], WWL.[Messages], WWL.Uploaded, WWL.Archived " _
                & "FROM dbo.WarehouseWatcherLog AS WWL LEFT OUTER JOIN " _
                & "     dbo.vw_LatestImportAllYears AS vwLI ON WWL.EmisCode = vwLI.[Computer] " _
                & Strings _
                & "ORDER BY WWL.ImportYear, WWL.ImportMonth, vwLI.[District5], WWL.Started, " _
                & "WWL.EmisCode, WWL.Capturer"
    End Function

    ''' <summary>
    ''' Name and Surname are nullable in the table, so a NULL in either makes Watcher NULL.
    ''' </summary>
    Public Function sp_Watchers() As String
        ' The bit column Active compares equal to the string 'True' only for 1.
        Return "SELECT [Name] + ' ' + [Surname] AS [Watcher], [TelNum], [EMail], [DC] FROM " _
                & " [WarehouseWatchers] WHERE [Active] = 'True' ORDER BY [DC], [Watcher]"
    End Function

    ''' <summary>
    ''' Creates the table that sp_Watchers reads. It has no key, so the same watcher can be stored
    ''' twice. Trainer is never read by sp_Watchers.
    ''' </summary>
    Public Function sp_WatchersCreate() As String
        Return "CREATE TABLE [dbo].[WarehouseWatchers] (" _
            & "[Name] [nvarchar](10) NULL, " _
            & "[Surname] [nvarchar](20) NULL, " _
            & "[TelNum] [nvarchar](50) NULL, " _
            & "[EMail] [nvarchar](30) NOT NULL, " _
            & "[DC] [nvarchar](4) NOT NULL, " _
            & "[Active] [bit] NOT NULL, " _
            & "[Trainer] [bit] NOT NULL)"
    End Function

    ''' <summary>
    ''' Reads through the DESTATS linked server and pairs each school with the current year's
    ''' circuit manager, matched on district, data year and manager number.
    ''' </summary>
    Public Function sp_WatchersCircuit() As String
        ' YEAR({ fn NOW() }) uses the ODBC escape for the current time. Grouping on all three
        ' selected columns removes duplicate school and manager pairs.
        Return "SELECT masterinfo_1.EMIS, smd_1.Email, smd_1.Surname " & _
         "FROM DESTATS.data.dbo.smd AS smd_1 " & _
         "INNER JOIN DESTATS.data.dbo.masterinfo AS masterinfo_1 " & _
         "ON smd_1.District5 = masterinfo_1.DC AND smd_1.DataYear = masterinfo_1.DataYear " & _
         "AND smd_1.SMD_no = masterinfo_1.CircuitManager " & _
         "WHERE(smd_1.DataYear = YEAR({ fn NOW() })) " & _
         " GROUP BY smd_1.Email, masterinfo_1.EMIS, smd_1.Surname"
    End Function

    ''' <summary>
    ''' Reports from one of two import log tables, chosen by eLog, and uses the same parameter
    ''' binding pattern as sp_WatcherLog.
    ''' </summary>
    Public Function sp_ImportLog(ByVal forCap As Boolean, ByVal eLog As Boolean, _
                                  ByVal eNumb As String, Optional ByVal iY As Boolean = False, _
                                  Optional ByVal iM As Boolean = False) As String
        ' The defaults read the plain import log. eLog True switches both the table and the
        ' message column together, so the SELECT always matches its table.
        Dim tblName As String = "dbo.WarehouseImportLog"
        Dim msg As String = " '' AS ErrorMessage "
        ' The plain import log has no ErrorMessage column. An empty string keeps both queries
        ' returning the same columns.
        If eLog = True Then
            tblName = "dbo.WarehouseImportErrors"
            msg = " WIL.ErrorMessage "
        End If
        ' BETWEEN includes both ends of the date range.
        Dim Strings As String = "WHERE WIL.[ImportDate] BETWEEN @Started AND @Ended AND WIL.EmisCode LIKE @EMS "

        ' Each appended test ends with a space, so the fragments join cleanly in any combination.
        If forCap = True Then
            Strings = Strings & "AND WIL.[Capturer] = @Capturer "
        End If
        If iM = True Then
            Strings = Strings & "AND WIL.ImportMonth = @iMonth "
        End If
        ' LIKE lets the caller pass a year pattern as well as an exact year.
        If iY = True Then
            Strings = Strings & "AND WIL.ImportYear LIKE @iYear "
        End If
        ' msg ends with a space, so the text before FROM stays valid whichever table was chosen.
        Return "SELECT     vwLI.[District5], WIL.EmisCode, vwLI.SchoolName, WIL.[ImportDate], " _
            & "WIL.ImportYear, WIL.ImportMonth,       WIL.Capturer, " & msg _
            & "FROM " & tblName & " AS WIL LEFT OUTER JOIN " _
            & "     dbo.vw_LatestImportAllYears AS vwLI ON WIL.EmisCode = vwLI.[Computer] " _
            & Strings _
            & "ORDER BY WIL.ImportYear, WIL.ImportMonth, vwLI.[District5], WIL.ImportDate, " _
            & "WIL.EmisCode, WIL.Capturer"
    End Function

    ''' <summary>
    ''' Matches the columns sp_ImportLog reads when eLog is False. There is no key, so repeated
    ''' imports of the same school and month are all kept.
    ''' </summary>
    Public Function create_ImportLog() As String
        Return "Create Table WarehouseImportLog( " _
            & "EmisCode varchar(9), " _
            & "ImportDate smalldatetime, " _
            & "ImportYear nvarchar(4), " _
            & "ImportMonth int," _
            & "Capturer nvarchar(50))"
    End Function

    ''' <summary>
    ''' Matches WarehouseImportLog with one extra column, ErrorMessage, limited to 200 characters,
    ''' which sp_ImportLog reads when eLog is True.
    ''' </summary>
    Public Function create_ImporErrors() As String
        Return "Create Table WarehouseImportErrors( " _
            & "EmisCode varchar(9), " _
            & "ImportDate smalldatetime, " _
            & "ImportYear nvarchar(4), " _
            & "ImportMonth int," _
            & "Capturer nvarchar(50)," _
            & "ErrorMessage nvarchar(200))"
    End Function

    ''' <summary>
    ''' Single-column table with no key, so nothing stops it holding several Version rows.
    ''' </summary>
    Public Function create_UploadVersion() As String
        Return "Create Table WarehouseUploadVersion(Version nvarchar(10))"
    End Function

    ''' <summary>
    ''' Started is part of the key, so one capturer can log several runs for the same school and
    ''' month. Because smalldatetime keeps only minutes, two runs starting in the same minute clash
    ''' on the key.
    ''' </summary>
    Public Function create_WatcherLog() As String
        ' Ended, the flag columns, Messages, Uploaded, Archived and Version all accept NULL. Only
        ' the five key columns must be supplied on insert.
        Return "CREATE TABLE [dbo].[WarehouseWatcherLog]( " _
              & "[EmisCode] [varchar](9) NOT NULL, [ImportYear] [nvarchar](4) NOT NULL, " _
              & "[ImportMonth] [int] NOT NULL, [Capturer] [nvarchar](50) NOT NULL, " _
              & "[Started] [smalldatetime] NOT NULL, [Ended] [smalldatetime] NULL, " _
              & "[FS] [bit] NULL, [Special] [bit] NULL, " _
              & "[Archive] [bit] NULL, [Lock] [bit] NULL, " _
              & "[Overwrite] [bit] NULL, [Older] [bit] NULL, [Messages] [nvarchar](max) NULL, " _
              & "[Uploaded] [bit] NULL, [Archived] [bit] NULL, [Version] [nvarchar](10) NULL," _
              & " CONSTRAINT [PK_WarehouseWatcherLog] PRIMARY KEY CLUSTERED " _
              & "( [EmisCode] ASC, [ImportYear] ASC, [ImportMonth] ASC, [Capturer] ASC, [Started] ASC " _
              & ")WITH " _
              & "(PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY] " _
              & ") ON [PRIMARY]"
    End Function

    ''' <summary>
    ''' Each stored value is a LIKE pattern, not an exact name, and the key rejects a duplicate
    ''' pattern.
    ''' </summary>
    Public Function create_ExcludeTables() As String
        ' The table is created and then filled with the same batch of INSERTs. In LIKE, an
        ' underscore matches any single character, so '%_Old_%' matches any name with at least one
        ' character on each side of Old.
        Return "CREATE TABLE [dbo].[WarehouseExcludeTables]( " _
            & "[ExTableName] [nvarchar](50) NOT NULL, " _
            & "CONSTRAINT [PK_WarehouseExcludeTables] PRIMARY KEY CLUSTERED " _
            & " ( [ExTableName] ASC " _
            & ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] " _
            & ") ON [PRIMARY] " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('MSys%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('%Paste Errors%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('TransactionFiles') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('~%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('%_Old_%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('%_v15_%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('%_v14_%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('SNE_Survey2008%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('Sys%') " _
            & "INSERT INTO [dbo].[WarehouseExcludeTables] (ExTableName) VALUES ('Tie%')"
    End Function

    ''' <summary>
    ''' Both snapshot options are set immediately after creation, while the new database has no
    ''' other users.
    ''' </summary>
    Public Function sp_CreateArch(ByVal archName As String) As String
        ' The three statements go out as one batch, separated only by line breaks. archName is
        ' placed into the text as given.
        Return "CREATE DATABASE " & archName & vbCrLf _
            & " ALTER DATABASE " & archName & vbCrLf _
            & " SET ALLOW_SNAPSHOT_ISOLATION ON " & vbCrLf _
            & " ALTER DATABASE " & archName & vbCrLf _
            & " SET READ_COMMITTED_SNAPSHOT ON"
    End Function

    ''' <summary>
    ''' The query returns one value, the collation name, which the caller reads from the first
    ''' column.
    ''' </summary>
    Public Function sp_Collate(ByVal cdbNme As String) As String
        ' Doubling single quotes keeps a name containing an apostrophe inside one string literal.
        ' DATABASEPROPERTYEX returns NULL for a database that does not exist.
        Return "SELECT DATABASEPROPERTYEX('" & Replace(cdbNme, "'", "''") & "', 'Collation')"
    End Function

#End Region

End Module
