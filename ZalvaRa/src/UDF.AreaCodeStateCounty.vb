' Worksheet functions that look up zip code, area code, state and county attributes by building a
' SQL query against a named data feed and running it through UserSession.FeedManager.ExecuteSql.
' Each public function first makes sure the licence tier in UDF.DataProvided is loaded, refuses an
' ended trial or a Basic tier, and limits the demo tier to a few sample keys. Each then reads the
' first column of the first returned row. Numeric text becomes a Double so cells get numbers, with
' the decimal point swapped for a comma where the local separator is a comma. The private zip code
' helper also fills a clsZipCode record and stores it in ZipCodeDataCache under the zip code.
Imports System.Text
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Data.ZipStream
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.Common
Imports JALRAREN.Common.Extensions

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Returns the requested column for a zip code from the table named by Feed_val. It gives
    ''' "ZipCode Not Found" when no row matches, and "N/A" when the value is empty or, on the Basic
    ''' tier, the field is not one of the nine standard ones. The query always fetches eight extra
    ''' columns after the requested one, so column 0 is the field asked for. Columns 1 to 8 are
    ''' Latitude, Longitude, State, StateFullName, City, CityAliasName, CountyName and Region, and
    ''' the record built below reads them by position.
    ''' </summary>
    Private Function GetZipCodeData(FieldName As String, Feed_val As String, ZipCode As String, ByRef OZip As clsZipCode) As String

        Dim Return_Val As String = "ZipCode Not Found"
        ' Set when any configured database is marked international. It switches City from the
        ' first row's value to every row's city joined with pipes.
        Dim Database_Found As Boolean

        Try
            Dim City As String = String.Empty, CityAliasName As String = String.Empty

            Dim setting = UserSession.DatabaseSettings.FirstOrDefault(Function(m) m.IsInternational)

            If setting IsNot Nothing Then Database_Found = True

            Dim sql As New StringBuilder
            Dim ExtraFields As String = ",Latitude,Longitude,State,StateFullName,City,CityAliasName,CountyName,Region"
            ' Brackets the field name and doubles any closing bracket, so the whole name is read
            ' as one column identifier; for example a]b becomes [a]]b].
            Dim FieldColumn As String = "[" & Replace(FieldName, "]", "]]") & "]"

            ' When the Canada flag is set, one of the nine standard fields is requested and the
            ' code is longer than five characters, the Canadian table is queried as well. UNION
            ' merges both results and drops duplicate rows.
            If Canada_flg = True And (FieldName = "ZIPCODE" Or FieldName = "LATITUDE" Or FieldName = "LONGITUDE" Or FieldName = "STATE" Or FieldName = "STATEFULLNAME" Or FieldName = "CITY" Or FieldName = "CITYALIASNAME" Or FieldName = "COUNTYNAME" Or FieldName = "REGION") And Len(ZipCode) > 5 Then

                sql.Append("SELECT " & FieldColumn & ExtraFields & " FROM " & Feed_val & " WHERE ZipCode = '" & Replace(ZipCode, "'", "''") & "' Union Select " & FieldColumn & ExtraFields & " From JALRARENCanada WHERE ZipCode = '" & Replace(ZipCode, "'", "''") & "'")
            Else

                sql.Append("SELECT " & FieldColumn & ExtraFields & " FROM " & Feed_val & " WHERE ZipCode = '" & Replace(ZipCode, "'", "''") & "'")

            End If

            Dim dt = UserSession.FeedManager.ExecuteSql(sql.ToString)

            If dt.Rows.Count > 0 Then

                ' An empty value in the requested column ends the lookup with "N/A" before the
                ' record or the cache is touched.
                If dt.Rows(0)(0).ToString.IsNullOrEmpty() Then

                    Return "N/A"

                End If

                OZip = New clsZipCode With {.UniqueZip = ZipCode, .Latitude = dt.Rows(0)(1).ToString, .Longitude = dt.Rows(0)(2).ToString, .State = dt.Rows(0)(3).ToString, .StateFullName = dt.Rows(0)(4).ToString, .CountyName = dt.Rows(0)(7).ToString, .Region = dt.Rows(0)(8).ToString}

                If Database_Found = True Then

                    ' Each row adds its city and alias followed by a pipe, and the trailing pipe
                    ' is cut off afterwards; rows Austin and Round Rock give "Austin|Round Rock".
                    For Each dr As DataRow In dt.Rows
                        City &= dr.Item(5).ToString & "|"
                        CityAliasName &= dr.Item(6).ToString & "|"
                    Next

                    OZip.City = City.Trim.Substring(0, City.Trim.Length - 1)
                    OZip.CityAliasName = CityAliasName.Trim.Substring(0, CityAliasName.Trim.Length - 1)
                Else

                    ' Without an international database only the first row's city is kept, but
                    ' aliases are still gathered from every row.
                    OZip.City = dt.Rows(0)(5).ToString

                    For Each dr As DataRow In dt.Rows
                        CityAliasName &= dr.Item(6).ToString & "|"
                    Next

                    OZip.CityAliasName = CityAliasName.Trim.Substring(0, CityAliasName.Trim.Length - 1)
                End If

                ' Remove sits in its own Try so a missing entry does not stop the new record from
                ' being stored under this zip code.
                Try
                    ZipCodeDataCache.Remove(ZipCode)
                Catch ex As Exception

                End Try

                ZipCodeDataCache.Add(OZip, ZipCode)

                ' CityAliasName always comes from the pipe-joined values, and City does too when
                ' an international database exists. Every other case returns column 0 of the first
                ' row.
                If Database_Found = True And FieldName.ToUpper = "CITY" Then
                    Return_Val = OZip.City
                ElseIf FieldName.ToUpper = "CITYALIASNAME" Then
                    Return_Val = OZip.CityAliasName
                Else
                    Return_Val = dt.Rows(0)(0).ToString
                End If

                ' On the Basic tier only the nine standard fields are allowed and no decimal
                ' separator swap is done. Numeric values other than ZIPCODE become Double.
                If UDF.DataProvided = "Basic ZipCode Data" Then
                    Select Case FieldName
                        Case "ZIPCODE", "LATITUDE", "LONGITUDE", "CITY", "STATE", "STATEFULLNAME", "COUNTYNAME", "REGION", "CITYALIASNAME"
                            If IsNumeric(Return_Val) And FieldName <> "ZIPCODE" Then
                                Return_Val = CDbl(Return_Val)
                            End If
                        Case Else
                            Return "N/A"
                    End Select
                Else
                    ' The point is swapped for a comma when that is the local separator, so
                    ' IsNumeric and CDbl can parse the value; "30.27" becomes "30,27" and then the
                    ' number 30.27. ZIPCODE and fields ending in FIPS stay text, because
                    ' converting a code such as 02134 to Double would drop its leading zero.
                    If Common.DecimalSeparator() = "," Then Return_Val = Return_Val.ToString.Replace(".", ",")
                    If IsNumeric(Return_Val) And FieldName <> "ZIPCODE" And Right(FieldName, 4) <> "FIPS" Then

                        Return_Val = CDbl(Return_Val)

                    End If

                End If

            End If

        Catch ex As Exception

        Finally

            OZip = Nothing

        End Try

        Return Return_Val

    End Function

    ''' <summary>
    ''' Returns one field for an area code from the area code feed. It gives "AreaCode Not Found"
    ''' for no match, "FieldName Not Found" for an empty value, or the exception message if the
    ''' query fails.
    ''' </summary>
    Function JALRARENAreaCode(ByVal AreaCodeIn As Object, ByVal FieldName As String)

        ' The licence tier is loaded on first use, since every check below depends on it.
        If UDF.DataProvided = Nothing Then
            SetLicense()
        End If

        Dim AreaCode As String = Common.RangeCheck(AreaCodeIn)

        Select Case UDF.DataProvided

            Case "Trial Period Has Ended"

                Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."

            Case Else
                ' The demo tier answers only area codes 203, 310 and 512. Any tier whose name
                ' starts with the 18 characters "Basic ZipCode Data" gets no area code data.
                If (UDF.DataProvided = "Premium ZipCode Demo" And AreaCode <> "203" And AreaCode <> "310" And AreaCode <> "512") Or Left(UDF.DataProvided, 18) = "Basic ZipCode Data" Then
                    Return "Not Available in Demo"
                End If

        End Select

        Try

            ' Only the three Premium tiers reach the query; any other tier value gives "N/A".
            If UDF.DataProvided = "Premium ZipCode Data" Or UDF.DataProvided = "Premium ZipCode Data Lite" Or UDF.DataProvided = "Premium ZipCode Demo" Then

                ' The matching feed's own name is used as the table name in the query.
                Dim feed = UserSession.DataFeeds.FirstOrDefault(Function(m) m.FeedName = "JALRARENAreaCode")

                Dim sql As New StringBuilder("SELECT [")

                sql.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                sql.Append(feed.FeedName)
                sql.Append(" WHERE AreaCode = '").Append(Replace(AreaCode, "'", "''"))
                sql.Append("'")

                Dim dt = UserSession.FeedManager.ExecuteSql(sql.ToString)

                Dim Return_Val As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then

                    If dt.Rows(0)(0).ToString.IsNullOrEmpty() Then

                        Return "FieldName Not Found"

                    End If

                    Return_Val = dt.Rows(0)(0).ToString

                    ' With a comma separator, "1.5" becomes "1,5" before the second IsNumeric
                    ' check lets CDbl convert it. Text values pass both checks unchanged.
                    If IsNumeric(Return_Val) Then
                        If Common.DecimalSeparator() = "," Then Return_Val = Return_Val.ToString.Replace(".", ",")
                    End If
                    If IsNumeric(Return_Val) Then
                        Return_Val = CDbl(Return_Val)
                    End If

                Else

                    Return_Val = "AreaCode Not Found"

                End If

                Return Return_Val
            Else
                Return "N/A"
            End If
        Catch ex As Exception

            Return ex.Message

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Runs the same lookup against the state feed, keyed by the state code. The demo tier allows
    ''' only NJ and MA, and no match returns "State Not Found".
    ''' </summary>
    Function JALRARENState(ByVal StateIn As Object, ByVal FieldName As String)

        Dim State As String = Common.RangeCheck(StateIn)

        If UDF.DataProvided = Nothing Then
            SetLicense()
        End If

        Select Case UDF.DataProvided
            Case "Trial Period Has Ended"

                Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Case Else
                ' Upper-casing happens before both the demo check and the query, so "nj" is
                ' matched as "NJ".
                State = UCase(State)
                If (UDF.DataProvided = "Premium ZipCode Demo" And State <> "NJ" And State <> "MA") Or Left(UDF.DataProvided, 18) = "Basic ZipCode Data" Then
                    Return "Not Available in Demo"
                End If
        End Select
        Try
            If UDF.DataProvided = "Premium ZipCode Data" Or UDF.DataProvided = "Premium ZipCode Data Lite" Or UDF.DataProvided = "Premium ZipCode Demo" Then

                Dim feed = UserSession.DataFeeds.FirstOrDefault(Function(m) m.FeedName = "JALRARENState")

                Dim sql As New StringBuilder("SELECT [")

                sql.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                sql.Append(feed.FeedName)
                sql.Append(" WHERE State = '").Append(Replace(State, "'", "''"))
                sql.Append("'")

                Dim dt = UserSession.FeedManager.ExecuteSql(sql.ToString)

                Dim Return_Val As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then

                    If dt.Rows(0)(0).ToString.IsNullOrEmpty() Then

                        Return "FieldName Not Found"

                    End If

                    Return_Val = dt.Rows(0)(0).ToString

                    If IsNumeric(Return_Val) Then
                        If Common.DecimalSeparator() = "," Then Return_Val = Return_Val.ToString.Replace(".", ",")
                    End If
                    If IsNumeric(Return_Val) Then
                        Return_Val = CDbl(Return_Val)
                    End If

                Else

                    Return_Val = "State Not Found"

                End If

                Return Return_Val
            Else
                Return "N/A"
            End If
        Catch ex As Exception

            Return ex.Message

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Looks up a county field either by a county ID, recognised by a pipe in the value, or by
    ''' county name together with a state. No match returns "County Not Found".
    ''' </summary>
    Function JALRARENCounty(ByVal CountyIn As Object, ByVal FieldName As String, Optional ByVal StateIn As Object = "")

        If UDF.DataProvided = Nothing Then
            SetLicense()
        End If

        Dim County As String = Common.RangeCheck(CountyIn)
        Dim State As String = Common.RangeCheck(StateIn)

        Select Case UDF.DataProvided
            Case "Trial Period Has Ended"

                Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Case Else
                ' A plain county name needs a state, because the query matches on both. A value
                ' such as "TRAVIS|TX" is taken as an ID and needs no state.
                If County.Contains("|") = False And State.IsNullOrEmpty() Then

                    Return "You must specify a county and state unless using a County ID"

                End If

                ' The demo tier accepts Travis, Los Angeles and Fairfield, either bare or with
                ' their state after a pipe, compared without regard to case. Basic tiers are
                ' refused as in the other lookups.
                If (UDF.DataProvided = "Premium ZipCode Demo" And UCase(County) <> "TRAVIS|TX" And UCase(County) <> "TRAVIS" And UCase(County) <> "LOS ANGELES|CA" And UCase(County) <> "LOS ANGELES" And UCase(County) <> "FAIRFIELD|CT" And UCase(County) <> "FAIRFIELD" And UCase(State) <> "CT") Or Left(UDF.DataProvided, 18) = "Basic ZipCode Data" Then
                    Return "Not Available in Demo"
                End If

        End Select
        Try
            If UDF.DataProvided = "Premium ZipCode Data" Or UDF.DataProvided = "Premium ZipCode Data Lite" Or UDF.DataProvided = "Premium ZipCode Demo" Then

                Dim feed = UserSession.DataFeeds.FirstOrDefault(Function(m) m.FeedName = "JALRARENCounty")

                Dim sql As New StringBuilder("SELECT [")

                ' The pipe test picks the WHERE clause: either the whole value is matched against
                ' CountyID, or County and State are matched separately.
                If InStr(1, County, "|") > 0 Then
                    sql.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                    sql.Append(feed.FeedName)
                    sql.Append(" WHERE CountyID = '").Append(Replace(County, "'", "''"))
                    sql.Append("'")
                Else
                    sql.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                    sql.Append(feed.FeedName)
                    sql.Append(" WHERE County = '").Append(Replace(County, "'", "''"))
                    sql.Append("' And State= '").Append(Replace(State, "'", "''"))
                    sql.Append("'")
                End If

                Dim dt = UserSession.FeedManager.ExecuteSql(sql.ToString)

                Dim Return_Val As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then

                    If dt.Rows(0)(0).ToString.IsNullOrEmpty() Then

                        Return "FieldName Not Found"

                    End If

                    Return_Val = dt.Rows(0)(0).ToString

                    If IsNumeric(Return_Val) Then
                        If Common.DecimalSeparator() = "," Then Return_Val = Return_Val.ToString.Replace(".", ",")
                    End If
                    If IsNumeric(Return_Val) Then
                        Return_Val = CDbl(Return_Val)
                    End If

                Else

                    Return_Val = "County Not Found"

                End If

                Return Return_Val
            Else
                Return "N/A"
            End If
        Catch ex As Exception

            Return ex.Message

        Finally

        End Try


    End Function

End Class
