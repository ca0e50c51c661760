' Spreadsheet functions that look up one census attribute for a CBSA, county, place, state, ZCTA
' or census tract and return it as a cell value. Each function follows the same path. It loads the
' shared license state in DataProvided if needed, converts the input through RangeCheck and
' rejects expired or demo-limited use with a message. It then builds a single-column SELECT
' against a feed table and runs it through UserSession.FeedManager. Only the first cell of the
' first returned row is used: numeric text becomes a Double after adjusting for a comma decimal
' separator, and other text is returned as is. Exceptions raised inside each Try block come back
' as their message text instead of being thrown.
Imports System.Text
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.Common.Extensions

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    ''' <summary>
    ''' Returns one field of the CBSA row whose ID equals the given code, or a status string. There
    ''' is no As clause, so the result is Object and can be either a Double or text.
    ''' </summary>
    Public Function CDXACSCBSA(CBSAIn As Object, FieldName As String)
        ' VB compares a String with Nothing as it would with empty text, so the license is loaded
        ' on the first call and again whenever DataProvided is still empty.
        If DataProvided = Nothing Then SetLicense()

        Try
            Dim CBSA As String = RangeCheck(CBSAIn)

            If DataProvided = "Trial Period Has Ended" Then
                CDXACSCBSA = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
                Exit Function
            End If

            ' And binds tighter than Or, so this reads as (demo and code not among the three
            ' listed) Or basic plan. Any value starting with the 18 characters Basic ZipCode Data
            ' is blocked whatever the code; in the demo only 14860, 12420 and 31080 get through.
            If DataProvided = "Premium ZipCode Demo" And CBSA <> "14860" And CBSA <> "12420" And CBSA <> "31080" Or Left(DataProvided, 18) = "Basic ZipCode Data" Then
                CDXACSCBSA = "Not Available in Demo"
                Exit Function
            End If

            If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Demo" Then
                ' feed is looked up, but the table name below is written literally, so this query
                ' does not depend on the lookup finding a match.
                Dim feed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "CDXACSCBSA").FirstOrDefault

                ' The field name goes inside square brackets with any ] doubled, and the code
                ' inside single quotes with any ' doubled. For example, a field named A]B becomes
                ' [A]]B] and an ID O'X becomes 'O''X'.
                Dim strSQL As New StringBuilder("SELECT [")
                strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                strSQL.Append("CDXACSCBSA")
                strSQL.Append(" WHERE ID = '").Append(Replace(CBSA, "'", "''"))
                strSQL.Append("'")

                ' Only column 0 of row 0 of the returned table is read, so if several rows match,
                ' the rest are ignored.
                Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(strSQL.ToString)

                Dim ReturnVal As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then
                    ' When the first cell's text counts as empty to IsNullOrEmpty, the call
                    ' reports FieldName Not Found instead of returning a blank cell.
                    If dt.Rows(0).Item(0).ToString.IsNullOrEmpty Then
                        CDXACSCBSA = "FieldName Not Found"
                        Exit Function
                    End If

                    ReturnVal = dt.Rows(0).Item(0).ToString
                    ' On a locale whose decimal separator is a comma, numeric text is rewritten
                    ' before CDbl, which parses with the current culture: 12.5 becomes 12,5 and
                    ' then the Double 12.5.
                    If IsNumeric(ReturnVal) Then
                        If Common.DecimalSeparator = "," Then ReturnVal = ReturnVal.ToString.Replace(".", ",")
                    End If

                    ' IsNumeric is tested again after the rewrite, and only text that still parses
                    ' is turned into a Double; anything else stays a String.
                    If IsNumeric(ReturnVal) Then ReturnVal = CDbl(ReturnVal)
                Else
                    ReturnVal = "CBSA Not Found"
                End If

                Return ReturnVal
            Else
                Return "N/A"
            End If

        Catch ex As Exception
            ' Because RangeCheck runs inside this Try, a failure converting the input also comes
            ' back as message text.
            Return ex.Message
        Finally
        End Try
    End Function

    ''' <summary>
    ''' County lookup by either a pipe-joined ID or a county name plus state. StateIn defaults to an
    ''' empty string, which is accepted only when the county text contains a pipe.
    ''' </summary>
    Public Function CDXACSCounty(CountyIn As Object, FieldName As String, Optional StateIn As Object = "")
        If DataProvided = Nothing Then SetLicense()

        ' Both conversions run outside the Try, so an exception from RangeCheck here reaches the
        ' caller rather than becoming message text.
        Dim County As String = RangeCheck(CountyIn)
        Dim State As String = RangeCheck(StateIn)

        ' This runs before the trial check, so a call with neither a pipe nor a state reports the
        ' missing state even after the trial has ended.
        If Not County.Contains("|") And State = "" Then
            CDXACSCounty = "You must specify a county and state unless using a County ID"
            Exit Function
        End If

        If DataProvided = "Trial Period Has Ended" Then
            CDXACSCounty = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function
        End If

        ' With And above Or, the demo branch is built around the listed counties in ID or
        ' plain-name form, while any Basic plan value is blocked whatever is passed. Text is
        ' upper-cased first, so Travis and TRAVIS compare alike.
        If DataProvided = "Premium ZipCode Demo" And UCase(County) <> "TRAVIS|TX" And UCase(County) <> "TRAVIS" And UCase(County) <> "LOS ANGELES|CA" And UCase(County) <> "LOS ANGELES" And UCase(County) <> "FAIRFIELD|CT" And (UCase(County) <> "FAIRFIELD" And UCase(State) <> "CT") Or Left(DataProvided, 18) = "Basic ZipCode Data" Then
            CDXACSCounty = "Not Available in Demo"
            Exit Function
        End If

        Try
            If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Demo" Then
                ' If no feed carries this name, FirstOrDefault yields Nothing and reading
                ' feed.FeedName below throws; the Catch then returns that exception's message.
                Dim feed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "CDXACSCounty").FirstOrDefault

                Dim strSQL As New StringBuilder("SELECT [")
                ' A pipe selects the ID column, so Travis|TX is matched whole against ID;
                ' otherwise the text is matched against County and State separately.
                If InStr(1, County, "|") > 0 Then
                    strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                    strSQL.Append(feed.FeedName)
                    strSQL.Append(" WHERE ID = '").Append(Replace(County, "'", "''"))
                    strSQL.Append("'")
                Else
                    strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                    strSQL.Append(feed.FeedName)
                    strSQL.Append(" WHERE County = '").Append(Replace(County, "'", "''"))
                    strSQL.Append("' And State= '").Append(Replace(State, "'", "''"))
                    strSQL.Append("'")
                End If

                Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(strSQL.ToString)

                Dim ReturnVal As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then
                    If dt.Rows(0).Item(0).ToString.IsNullOrEmpty Then
                        CDXACSCounty = "FieldName Not Found"
                        Exit Function
                    End If

                    ReturnVal = dt.Rows(0).Item(0).ToString

                    If IsNumeric(ReturnVal) Then
                        If Common.DecimalSeparator = "," Then ReturnVal = ReturnVal.ToString.Replace(".", ",")
                    End If

                    If IsNumeric(ReturnVal) Then ReturnVal = CDbl(ReturnVal)
                Else
                    ReturnVal = "County Not Found"
                End If

                Return ReturnVal
            Else
                Return "N/A"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Place lookup, built like the county one but matching the Name column. Here the trial check
    ''' comes before the place-and-state requirement, so an expired trial is reported first.
    ''' </summary>
    Public Function CDXACSPlace(PlaceIn As Object, FieldName As String, Optional StateIn As Object = "")
        If DataProvided = Nothing Then SetLicense()

        Dim Place As String = RangeCheck(PlaceIn)
        Dim State As String = RangeCheck(StateIn)

        If DataProvided = "Trial Period Has Ended" Then
            CDXACSPlace = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function
        End If

        If Not Place.Contains("|") And State = "" Then
            CDXACSPlace = "You must specify a Place and State unless using a Place ID"
            Exit Function
        End If

        ' Demo gate listing Bridgeport, Beverly Hills and Austin in ID or name form; the trailing
        ' Or blocks every Basic plan value whatever the place.
        If DataProvided = "Premium ZipCode Demo" And UCase(Place) <> "BRIDGEPORT|CT" And (UCase(Place) <> "BRIDGEPORT" And UCase(State) <> "CT") And UCase(Place) <> "BEVERLY HILLS|CA" And (UCase(Place) <> "BEVERLY HILLS" And UCase(State) <> "CA") And UCase(Place) <> "AUSTIN|TX" And (UCase(Place) <> "AUSTIN" And UCase(State) <> "TX") Or Left(DataProvided, 18) = "Basic ZipCode Data" Then
            CDXACSPlace = "Not Available in Demo"
            Exit Function
        End If

        Try
            If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Demo" Then
                Dim feed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "CDXACSPlace").FirstOrDefault

                Dim strSQL As New StringBuilder("SELECT [")
                If InStr(1, Place, "|") > 0 Then
                    strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                    strSQL.Append(feed.FeedName)
                    strSQL.Append(" WHERE ID = '").Append(Replace(Place, "'", "''"))
                    strSQL.Append("'")
                Else
                    strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                    strSQL.Append(feed.FeedName)
                    ' Without a pipe, both Name and State must match. The state text is used as
                    ' given, with only quotes doubled.
                    strSQL.Append(" WHERE Name = '").Append(Replace(Place, "'", "''"))
                    strSQL.Append("' And State= '").Append(Replace(State, "'", "''"))
                    strSQL.Append("'")
                End If

                Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(strSQL.ToString)

                Dim ReturnVal As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then
                    If dt.Rows(0).Item(0).ToString.IsNullOrEmpty Then
                        CDXACSPlace = "FieldName Not Found"
                        Exit Function
                    End If

                    ReturnVal = dt.Rows(0).Item(0).ToString
                    If IsNumeric(ReturnVal) Then
                        If Common.DecimalSeparator = "," Then ReturnVal = ReturnVal.ToString.Replace(".", ",")
                    End If

                    If IsNumeric(ReturnVal) Then ReturnVal = CDbl(ReturnVal)
                Else
                    ReturnVal = "Place Not Found"
                End If

                Return ReturnVal
            Else
                Return "N/A"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
        End Try
    End Function

    ''' <summary>
    ''' State lookup by the State column. Unlike the other gates, the demo check compares State
    ''' without upper-casing it, so only exactly NJ or MA pass.
    ''' </summary>
    Public Function CDXACSState(StateIn As Object, FieldName As String)
        If DataProvided = Nothing Then SetLicense()

        Dim State As String = RangeCheck(StateIn)

        If DataProvided = "Trial Period Has Ended" Then
            CDXACSState = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function
        End If

        If DataProvided = "Premium ZipCode Demo" And State <> "NJ" And State <> "MA" Or Left(DataProvided, 18) = "Basic ZipCode Data" Then
            CDXACSState = "Not Available in Demo"
            Exit Function
        End If

        Try
            If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Demo" Then
                Dim feed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "CDXACSState").FirstOrDefault

                Dim strSQL As New StringBuilder("SELECT [")
                strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                strSQL.Append(feed.FeedName)
                strSQL.Append(" WHERE State = '").Append(Replace(State, "'", "''"))
                strSQL.Append("'")

                Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(strSQL.ToString)

                Dim ReturnVal As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then
                    If dt.Rows(0).Item(0).ToString.IsNullOrEmpty Then
                        CDXACSState = "FieldName Not Found"
                        Exit Function
                    End If

                    ReturnVal = dt.Rows(0).Item(0).ToString

                    If IsNumeric(ReturnVal) Then
                        If Common.DecimalSeparator = "," Then ReturnVal = ReturnVal.ToString.Replace(".", ",")
                    End If

                    If IsNumeric(ReturnVal) Then ReturnVal = CDbl(ReturnVal)
                Else
                    ReturnVal = "State Not Found"
                End If

                Return ReturnVal
            Else
                Return "N/A"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
        End Try
    End Function


    ''' <summary>
    ''' ZCTA lookup. The demo list is tested against the text exactly as RangeCheck returns it,
    ''' before FormatZip is applied.
    ''' </summary>
    Public Function CDXACSZCTA(ZCTAIn As Object, FieldName As String)
        If DataProvided = Nothing Then SetLicense()

        Dim ZCTA As String = RangeCheck(ZCTAIn)

        If DataProvided = "Trial Period Has Ended" Then
            CDXACSZCTA = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function
        End If

        If DataProvided = "Premium ZipCode Demo" And ZCTA <> "90210" And ZCTA <> "90272" And ZCTA <> "78746" And ZCTA <> "06830" Or Left(DataProvided, 18) = "Basic ZipCode Data" Then
            CDXACSZCTA = "Not Available in Demo"
            Exit Function
        End If

        Try
            If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Demo" Then
                Dim feed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "CDXACSZCTA").FirstOrDefault

                ' FormatZip runs after the demo gate, so only the query sees its result.
                ZCTA = FormatZip(ZCTA)

                Dim strSQL As New StringBuilder("SELECT [")
                strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                strSQL.Append(feed.FeedName)
                strSQL.Append(" WHERE ZCTA = '").Append(Replace(ZCTA, "'", "''"))
                strSQL.Append("'")

                Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(strSQL.ToString)

                Dim ReturnVal As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then
                    If dt.Rows(0).Item(0).ToString.IsNullOrEmpty Then
                        CDXACSZCTA = "FieldName Not Found"
                        Exit Function
                    End If

                    ReturnVal = dt.Rows(0).Item(0).ToString

                    If IsNumeric(ReturnVal) Then
                        If Common.DecimalSeparator = "," Then ReturnVal = ReturnVal.ToString.Replace(".", ",")
                    End If

                    ' A ZIPCODE field is kept as text so that leading zeros survive: 06830 would
                    ' otherwise become the Double 6830. FieldName is upper-cased for this test, so
                    ' zipcode and ZipCode are treated the same.
                    If IsNumeric(ReturnVal) And UCase(FieldName) <> "ZIPCODE" Then ReturnVal = CDbl(ReturnVal)
                Else
                    ReturnVal = "ZCTA Not Found"
                End If

                Return ReturnVal
            Else
                Return "N/A"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Census tract lookup by ID. It also requires the tract database flagged by HasTractData, and
    ''' it accepts a wider set of plans than the other lookups.
    ''' </summary>
    Public Function JALRARENTract(CensusIn As Object, FieldName As String)
        ' Unlike the other lookups, the input is converted before the license is loaded and
        ' outside the Try.
        Dim census As String = RangeCheck(CensusIn)

        If DataProvided = Nothing Then SetLicense()

        If DataProvided = "Trial Period Has Ended" Then
            JALRARENTract = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Exit Function
        End If

        ' This runs after the trial test, so an expired trial is reported before a missing tract
        ' database.
        If HasTractData = False Then
            JALRARENTract = "You must install the JALRAREN Census Tract Database for this function to work."
            Exit Function
        End If

        ' Demo and Basic users get plain N/A here rather than the Not Available in Demo text the
        ' other functions return. In the demo, only three tract IDs pass.
        If DataProvided = "Premium ZipCode Demo" And census <> "34027045701" And census <> "06037700801" And census <> "36061002100" Or Left(DataProvided, 18) = "Basic ZipCode Data" Then
            JALRARENTract = "N/A"
            Exit Function
        End If

        Try
            ' Lite, Population and Express plans are accepted here, whereas the other lookups send
            ' those plans to their N/A branch.
            If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Or DataProvided = "Premium Data Population" Or DataProvided = "Premium Data Express" Then
                Dim feed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENTract").FirstOrDefault

                Dim strSQL As New StringBuilder("SELECT [")
                strSQL.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
                strSQL.Append(feed.FeedName)
                strSQL.Append(" WHERE ID = '").Append(Replace(census, "'", "''"))
                strSQL.Append("'")

                Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(strSQL.ToString)

                Dim ReturnVal As Object = "Unknown Request Error"

                If dt.Rows.Count > 0 Then
                    If dt.Rows(0).Item(0).ToString.IsNullOrEmpty Then
                        JALRARENTract = "FieldName Not Found"
                        Exit Function
                    End If

                    ReturnVal = dt.Rows(0).Item(0).ToString

                    If IsNumeric(ReturnVal) Then
                        If Common.DecimalSeparator = "," Then ReturnVal = ReturnVal.ToString.Replace(".", ",")
                    End If

                    If IsNumeric(ReturnVal) Then ReturnVal = CDbl(ReturnVal)
                Else
                    ReturnVal = "Census Tract Not Found"
                End If

                Return ReturnVal
            Else
                ' Reached by any DataProvided value not in the list above.
                Return "N/A"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
        End Try
    End Function

End Class
