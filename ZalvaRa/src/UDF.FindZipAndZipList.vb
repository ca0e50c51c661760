Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports AddinExpress.XL
Imports JALRAREN.Math
Imports JALRAREN.Common
Imports JALRAREN.Common.Extensions
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Data.EntityFramework
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.UserCommandExecutor
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.Math.Distance
Imports System.Data
Imports System.Timers.Timer
Imports AddinExpress.MSO
Imports Microsoft.VisualBasic.FileIO
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.ZipStream.SettingsManager
Imports AddinExpress.MSO.ADXCOMHelpers
Imports JALRAREN.ZipStream.DataClient.ZipStreamManagers
Imports Exception = System.Exception

Partial Public Class UDF
    Inherits ADXExcelAddinModule

    ''' <summary>
    ''' Looks up the distinct zip codes for a city and state, and returns them as one pipe-joined
    ''' string or as a message. Matching is on the exact text of City or CityAliasName, and of State
    ''' or StateFullName, so either a state abbreviation or a full name can be used.
    ''' </summary>
    Function JALRARENFindZip(ByVal CityIn, StateIn)

        ' In VB a string compared with Nothing also matches an empty string, so the licence is
        ' loaded whenever DataProvided is empty.
        If DataProvided = Nothing Then
            SetLicense()
        End If

        Dim City As String = RangeCheck(CityIn)
        Dim State As String = RangeCheck(StateIn)

        Dim DataTableName = UserSession.FeedDataTableName

        Try

            'License Check
            If DataProvided = "Trial Period Has Ended" Then
                JALRARENFindZip = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
                Exit Function
            End If

            ' The demo counter goes up before the query runs, so lookups that find nothing still
            ' use up the limit.
            If Not IsRegistered Then
                FindZip_cnt = FindZip_cnt + 1
                If FindZip_cnt > UniversalDemoLimit Then
                    JALRARENFindZip = $"Demo Limited to {UniversalDemoLimit} FindZip Calculations. No Limit in Registered Version."
                    Exit Function
                End If
            End If
            '****************************************************
            ' GET CITY AND STATE
            '****************************************************

            City = Trim(City)
            State = Trim(State)

            ' With an international database setting, apostrophes are doubled so that names such
            ' as "Coeur d'Alene" stay literal in the SQL text. Otherwise they are removed, so the
            ' match is made against the name without its apostrophe.
            Dim intl As DatabaseSetting = UserSession.DatabaseSettings.Where(Function(m) m.IsInternational).FirstOrDefault

            If Not intl Is Nothing Then
                City = City.Replace("'", "''")
                State = State.Replace("'", "''")
            Else
                City = City.Replace("'", "")
                State = State.Replace("'", "")
            End If

            Dim strSQL As New StringBuilder($"SELECT Distinct ZipCode FROM {DataTableName} WHERE (City = '")
            strSQL.Append(City).Append("' Or CityAliasName = '")
            strSQL.Append(City).Append("') And (State = '")
            strSQL.Append(State).Append("' Or StateFullName = '")
            strSQL.Append(State).Append("')")
            ' The Canada table is joined with UNION, which also removes zips that appear in both
            ' tables.
            If Canada_flg = True Then
                strSQL.Append(" Union Select Distinct ZipCode From JALRARENCanada WHERE (City = '")
                strSQL.Append(City).Append("' Or CityAliasName = '")
                strSQL.Append(City).Append("') And (State = '")
                strSQL.Append(State).Append("' Or StateFullName = '")
                strSQL.Append(State).Append("')")
            End If
            Dim DT As DataTable
            DT = UserSession.FeedManager.ExecuteSql(strSQL.ToString)
            ' This default is what the caller gets if no later branch replaces it.
            JALRARENFindZip = "Unknown Request Error"
            If DT.Rows.Count > 0 Then
                ' An empty first value is reported as a message rather than returned as a blank
                ' zip.
                If DT.Rows(0)(0).ToString.IsNullOrEmpty = True Then
                    JALRARENFindZip = "FieldName Not Found"
                    Exit Function
                End If
                JALRARENFindZip = DT.Rows(0)(0).ToString
                ' A single match is returned as a bare zip with no pipe.
                If DT.Rows.Count = 1 Then
                    Exit Function
                End If
                Dim k As Integer = DT.Rows.Count - 1
                ' Further rows are joined with "|": rows 10001 and 10002 give "10001|10002". A row
                ' that would push the text past 32767 characters, Excel's cell text limit, is not
                ' added, but later shorter rows can still be added.
                For i = 1 To k
                    If Len(JALRARENFindZip & "|" & DT.Rows(i)(0).ToString) > 32767 Then
                        JALRARENFindZip = Left(JALRARENFindZip, 32767)
                    Else
                        JALRARENFindZip = JALRARENFindZip & "|" & DT.Rows(i)(0).ToString
                    End If
                Next
            Else
                JALRARENFindZip = "Zip Code for " + City + "," + State + " Not Found"
            End If
        Catch ex As Exception
            JALRARENFindZip = ex.Message()
        End Try

    End Function

    '***************************************************************************************************************
    '* SUB: Function JALRARENZipList(State As String, County As String, City As String, _
    '* OutputType As Integer, ReturnZip As Integer)
    '* DATE CREATED: 12/06/11
    '*************************************************************************************************************** 

    Function JALRARENZipList(Optional ByVal State As String = "", Optional ByVal County As String = "", Optional ByVal City As String = "", Optional ByVal OutputType As Integer = 0, Optional ByVal ReturnZip As Integer = 0)

        If DataProvided = Nothing Then
            SetLicense()
        End If

        ' Each zip is one column with four fields (zip, city, state, county) in the first index.
        ' ReDim Preserve can only resize the last dimension, which is why rows go in the second
        ' index.
        Dim ZipList As Object = New Object(3, 1000) {} 'DIM ZipList in pairs of 1000
        Dim cnt As Long 'For ReDIM of Array
        Dim strSQL As New StringBuilder
        Dim DataTableName = UserSession.FeedDataTableName
        Dim RES As Object
        Dim i As Object
        Dim _Max As Object
        Dim Y, Z, A As Object


        Try
            '************************************************************************
            ' DETERMINE THAT AT LEAST ONE FIELD IS REQUIRED
            '************************************************************************
            If City = "" And State = "" And County = "" Then
                JALRARENZipList = "City, State and County Fields Can Not All Be Blank"
                Exit Function
            End If

            '********************************************************

            'License Check
            If DataProvided = "Trial Period Has Ended" Then
                JALRARENZipList = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
                Exit Function
            End If

            If DataProvided = "Basic ZipCode Data Free" Then
                JALRARENZipList = "This feature is not included with the version you purchased.  Please upgrade."
                Exit Function
            End If

            If Not IsRegistered Then
                ZipList_cnt = ZipList_cnt + 1
                ' This limit is a fixed 25. The other functions use UniversalDemoLimit.
                If ZipList_cnt > 25 Then
                    JALRARENZipList = "Demo Limited to 25 ZipList Calculations. No Limit in Registered Version."
                    Exit Function
                End If
            End If


            '***************************************************************************
            ' BUILD SQL STRING
            '***************************************************************************
            'Check for City, State and County field info.  And then build the SQL statement
            Dim strCity As String
            Dim strState As String
            Dim strCounty As String

            'If a city was specified then add it to the where clause.
            If City <> "" Then
                strCity = City.Replace("'", "''")
                strSQL.Append("(City = '" + strCity + "' OR CityAliasName = '" + strCity + "')")
            End If

            'If no city was specified but a state was entered then set the where clause to return all zip codes for that state.
            If State <> "" Then
                strState = State.Replace("'", "''")
                ' Every clause appended so far ends in ")", so this check only tells whether an
                ' earlier clause exists and therefore needs " And ".
                If Microsoft.VisualBasic.Right(strSQL.ToString, 1) = ")" Then
                    strSQL.Append(" And (State = '" + strState + "' OR StateFullName = '" + strState + "')")
                Else
                    strSQL.Append("(State = '" + strState + "' OR StateFullName = '" + strState + "')")
                End If
            End If

            'If a county name was specified then add it to the where clause.
            If County <> "" Then
                strCounty = County.Replace("'", "''")
                If Microsoft.VisualBasic.Right(strSQL.ToString, 1) = ")" Then
                    strSQL.Append(" And (CountyName = '" + strCounty + "')")
                Else
                    strSQL.Append("(CountyName = '" + strCounty & "')")
                End If
            End If

            Dim strCandidate As String

            If Canada_flg = True Then
                ' The premium table is used only when the feed table name matches it
                ' case-insensitively. Any other name queries the standard table. The Canada branch
                ' reuses the same WHERE text.
                If UCase(DataTableName) = "JALRARENZIPCODEPREMIUM" Then
                    strCandidate = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCodePremium WHERE " & strSQL.ToString & " Union SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENCanada WHERE " & strSQL.ToString
                Else
                    strCandidate = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCode WHERE " & strSQL.ToString & " Union SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENCanada WHERE " & strSQL.ToString
                End If
            Else
                If UCase(DataTableName) = "JALRARENZIPCODEPREMIUM" Then
                    strCandidate = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCodePremium WHERE " & strSQL.ToString
                Else
                    strCandidate = "SELECT Distinct ZipCode, City, State, CountyName FROM JALRARENZipCode WHERE " & strSQL.ToString
                End If
            End If


            'Get the dataset
            Dim DataList As DataTable
            DataList = UserSession.FeedManager.ExecuteSql(strCandidate)

            'BUILD ZIPLIST ARRAY
            'Loop to create return Array
            'OutputType = 0 ZipCodes & Cities
            'OutputType = 1 Concatenated Zip Codes & Cities

            '********************************************************

            If DataList.Rows.Count > 0 Then
                For i = 0 To DataList.Rows.Count - 1
                    ' When the row index passes the last column, the capacity doubles. With a
                    ' bound of 1000, row 1001 resizes the array to a bound of 2000.
                    If i > UBound(ZipList, 2) Then
                        cnt = 2 * UBound(ZipList, 2)
                        ReDim Preserve ZipList(3, cnt)
                    End If
                    ZipList(0, i) = DataList.Rows(i)(0).ToString
                    ZipList(1, i) = DataList.Rows(i)(1).ToString
                    ZipList(2, i) = DataList.Rows(i)(2).ToString
                    ZipList(3, i) = DataList.Rows(i)(3).ToString

                    ' In demo mode every row is still read, but rows from index UniversalDemoLimit
                    ' onward have all four fields replaced by the limit message.
                    If Not IsRegistered And i > (UniversalDemoLimit - 1) Then
                        ZipList(0, i) = $"Demo Limited to {UniversalDemoLimit} Rows. No Limit in Registered Version"
                        ZipList(1, i) = $"Demo Limited to {UniversalDemoLimit} Rows. No Limit in Registered Version"
                        ZipList(2, i) = $"Demo Limited to {UniversalDemoLimit} Rows. No Limit in Registered Version"
                        ZipList(3, i) = $"Demo Limited to {UniversalDemoLimit} Rows. No Limit in Registered Version"
                    End If
                Next
            Else
                ' Builds a message from the filters that were given. State "TX" and City "Austin"
                ' give "Zip Code for State=TX, City=Austin, Not Found".
                RES = ""
                If State <> "" Then RES = "Zip Code for State=" & State & ""
                If County <> "" Then
                    If Len(RES) > 0 Then
                        RES = RES & ", County=" & County & ","
                    Else
                        RES = "Zip Code for County=" & County & ""
                    End If
                End If
                If City <> "" Then
                    If Len(RES) > 0 Then
                        RES = RES & ", City=" & City & ","
                    Else
                        RES = "Zip Code for City=" & City & ""
                    End If
                End If
                RES = RES & " Not Found"
                JALRARENZipList = RES
                Exit Function
            End If

            _Max = DataList.Rows.Count
            ' Trims the spare capacity so that only filled columns remain for the sort and the
            ' output.
            ReDim Preserve ZipList(3, DataList.Rows.Count - 1)

            If _Max > 1 Then
                ' The sort is skipped when there is only one row.
                QuickSort(ZipList, 0, _Max - 1, 0, True)
            End If

            ' Any OutputType other than 1 returns a two-dimensional array. Its rows are transposed
            ' from ZipList, so each zip becomes a row. ReturnZip 1 keeps only the zip column.
            If OutputType <> 1 Then
                'DIM ZIP CODE RETURN ARRAY
                Y = _Max - 1
                ' The upper bound is capped at 65000. A bound of 0 is raised to 1, so a single
                ' result still spills into two rows.
                If Y > 65000 Then Y = 65000
                If Y = 0 Then Y = 1

                If ReturnZip <> 1 Then
                    ReDim A(Y, 3)
                Else
                    ReDim A(Y, 0)
                End If

                Z = _Max - 1
                If Z > 65000 Then Z = 65000
                ' Copies at most rows 0 to 65000, so any further zips are dropped from the array
                ' output.
                For i = 0 To Z
                    A(i, 0) = ZipList(0, i)

                    If ReturnZip <> 1 Then
                        A(i, 1) = ZipList(1, i) 'City returned in array Column 2
                        A(i, 2) = ZipList(2, i) 'State returned in array Column 3
                        A(i, 3) = ZipList(3, i) 'County returned in array Column 4
                    End If 'NEXT COLUMNS ***************************************************
                Next
                ' The extra row allocated for a single result is filled with "   #N/A" markers
                ' instead of being left empty.
                If _Max = 1 Then
                    A(1, 0) = "   #N/A"

                    If ReturnZip <> 1 Then
                        A(1, 1) = "   #N/A"
                        A(1, 2) = "   #N/A"
                        A(1, 3) = "   #N/A"
                    End If

                End If
                'RETURN ARRAY
                RES = A
            Else
                'CONCATENATE ZIP STRING
                'CONCATENATE ZIP WITH FIELDDELIM
                RES = ""
                ' The string starts and ends with a pipe. With ReturnZip 1, two zips give
                ' "|10001|10002|". Otherwise each entry is "zip,city,state,county".
                For i = 0 To _Max - 1
                    If ReturnZip <> 1 Then
                        RES = RES & "|" & ZipList(0, i) & "," & ZipList(1, i) & "," & ZipList(2, i) & "," & ZipList(3, i)
                    Else
                        RES = RES & "|" & ZipList(0, i)
                    End If
                Next
                RES = RES & "|"
                ' Unlike FindZip, an over-long result is replaced by a message rather than
                ' truncated.
                If Len(RES) > 32767 Then
                    RES = "Too many Zip Codes returned to display in a cell, try a smaller List."
                End If
            End If

            'RETURN VALUE
            strSQL = Nothing
            DataList = Nothing
            JALRARENZipList = RES

        Catch ex As Exception
            ' Any exception comes back as its message text in the cell, not as an Excel error.
            JALRARENZipList = ex.Message()
        Finally

        End Try

    End Function

End Class
