' Excel worksheet functions on the add-in's UDF class, each looking up one named field for a city,
' ZIP code or CBSA number in a data feed and returning it to the cell. Every function follows the
' same path. It loads the shared DataProvided tier string if it is unset, normalizes the input
' with Common.RangeCheck, and rejects the request for an ended trial, a Basic tier, or a demo
' value outside a short allow-list. It then builds a one-column SELECT against the feed found in
' UserSession.DataFeeds, runs it through UserSession.FeedManager.ExecuteSql, and converts the
' first cell. Numeric text is adjusted for a comma decimal separator and returned as a Double, and
' failures come back as status text or an exception message rather than being raised into Excel.
Imports System.Text
Imports AddinExpress.MSO
Imports JALRAREN.Common
Imports JALRAREN.Common.IO
Imports JALRAREN.Common.Net
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream
Imports JALRAREN.ZipStream.DataClient
Imports Microsoft.Win32
Imports JALRAREN.Common.IO.Extensions
Imports JALRAREN.Common.Configuration.Extensions
Imports JALRAREN.Common.Extensions
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Common.Components.Net

Partial Public Class UDF
	Inherits ADXExcelAddinModule

#Region "Combined City"

	''' <summary>
	''' Looks up one field from the JALRARENCity feed, either by a City ID (any text containing a
	''' pipe, matched against the CityID column) or by separate city and state. StateIn defaults to
	''' an empty string, which is accepted only on the City ID path.
	''' </summary>
	Public Function JALRARENCity(ByVal CityIn As Object, ByVal FieldName As String, Optional ByVal StateIn As Object = "") As Object
		' Fills DataProvided on first use; every tier test below reads it, so it has to be set
		' before any of them run.
		If DataProvided = Nothing Then
			SetLicense()
		End If

		Dim City As String = Common.RangeCheck(CityIn)
		Dim State As String = Common.RangeCheck(StateIn)
		Dim JALRARENValue As Object
		Dim sqlString As StringBuilder

		If DataProvided = "Trial Period Has Ended" Then
			JALRARENValue = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
			Return JALRARENValue
		End If

		' Without a pipe the input is not an ID, so a state is required: "AUSTIN" with no state
		' gets this message, while "AUSTIN|TX" passes.
		If InStr(1, City, "|") = 0 And State = "" Then
			JALRARENValue = "You must specify a City and state unless using a City ID"
		Else
			' In VB, And binds tighter than Or and does not short-circuit, so the long And chain
			' forms the demo allow-list test. The trailing Or blocks any tier whose name starts
			' with "Basic ZipCode Data", whatever the city. The allow-list takes pipe IDs and, for
			' some entries, separate city and state values.
			If DataProvided = "Premium ZipCode Demo" And UCase(City) <> "GREENWICH|CT" And (UCase(City) <> "GREENWICH" And UCase(State) <> "CT") _
			And UCase(City) <> "BEVERLY HILLS|CA" And (UCase(City) <> "BEVERLY HILLS" And UCase(State) <> "CA") _
			And UCase(City) <> "FAIRFIELD|CT" _
			And UCase(City) <> "PACIFIC GROVE|CA" And UCase(City) <> "PACIFIC GROVE" _
			And UCase(City) <> "AUSTIN|TX" And (UCase(City) <> "AUSTIN" And UCase(State) <> "TX") Or (Left(DataProvided, 18) = "Basic ZipCode Data") Then
				JALRARENValue = "Not Available in Demo"
			Else

				Try
					' Only these three tiers query the feed; any other tier value falls through to
					' N/A below.
					If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Then
						' If no feed has this name, dataFeed is Nothing and the FeedName access
						' throws, so the catch returns that exception's message as the cell value.
						Dim dataFeed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCity").FirstOrDefault()

						sqlString = New StringBuilder("SELECT [")
						' The column name is bracket-quoted with ] doubled, and literals have '
						' doubled, so FieldName "a]b" becomes [a]]b] and City "A'B" becomes
						' 'A''B'.
						If InStr(1, City, "|") > 0 Then
							sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
							sqlString.Append(dataFeed.FeedName)
							sqlString.Append(" WHERE CityID = '").Append(Replace(City, "'", "''"))
							sqlString.Append("'")
						Else
							sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
							sqlString.Append(dataFeed.FeedName)
							sqlString.Append(" WHERE City = '").Append(Replace(City, "'", "''"))
							sqlString.Append("' And State= '").Append(Replace(State, "'", "''"))
							sqlString.Append("'")
						End If

						' Only the first column of the first row is read below; extra rows are
						' ignored.
						Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(sqlString.ToString())

						' This is a placeholder, since both branches of the row-count test
						' overwrite it.
						JALRARENValue = "Unknown Request Error"

						If dt.Rows.Count > 0 Then
							' An empty first cell, including a DBNull, which prints as empty, is
							' reported as a missing field and returned at once.
							If dt.Rows(0).Item(0).ToString().IsNullOrEmpty() Then
								JALRARENValue = "FieldName Not Found"
								Return JALRARENValue
							End If

							JALRARENValue = dt.Rows(0).Item(0).ToString()

							' When Common.DecimalSeparator reports a comma, "12.5" becomes "12,5",
							' so the culture-aware IsNumeric and CDbl below parse the intended
							' number.
							If IsNumeric(JALRARENValue) Then
								If Common.DecimalSeparator() = "," Then
									JALRARENValue = JALRARENValue.ToString().Replace(".", ",")
								End If
							End If

							If IsNumeric(JALRARENValue) Then
								' Numeric text is returned as a Double so Excel treats it as a
								' number; anything else stays a string.
								JALRARENValue = CDbl(JALRARENValue)
							End If
						Else
							JALRARENValue = "City Not Found"
						End If

						Return JALRARENValue
					End If

					' Reached only for tiers outside the three tested above.
					JALRARENValue = "N/A"
				Catch ex As Exception
					' Any failure, such as a feed or query error, is returned as text instead of
					' propagating into Excel.
					JALRARENValue = ex.Message
				Finally
				End Try

			End If
		End If

		Return JALRARENValue
	End Function

#End Region

#Region "Census 2020"

	''' <summary>
	''' This works like JALRARENCensus, but reads the JALRARENCensus2020 feed, keyed by ZipCode.
	''' </summary>
	Public Function JALRARENCensus2020(ByVal ZipCodeIn As Object, ByVal FieldName As String) As Object

		' This is the same lazy tier load as in the city lookup; it must precede the trial and
		' demo tests.
		If DataProvided = Nothing Then
			SetLicense()
		End If

		Dim ZipCode As String = Common.RangeCheck(ZipCodeIn)
		Dim JALRARENValue As Object
		Dim sqlString As StringBuilder

		If DataProvided = "Trial Period Has Ended" Then
			JALRARENValue = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
			Return JALRARENValue
		End If

		' Demo users may query only the four listed ZIPs. The comparison uses the RangeCheck
		' string before FormatZip runs, so the input must already equal one of these strings
		' exactly. Basic tiers are blocked through the Or regardless of ZIP.
		If DataProvided = "Premium ZipCode Demo" And ZipCode <> "90210" And ZipCode <> "90272" And ZipCode <> "78746" And ZipCode <> "06830" Or (Left(DataProvided, 18) = "Basic ZipCode Data") Then
			JALRARENValue = "Not Available in Demo"
		Else
			Try
				If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Then
					' A missing feed leaves dataFeed as Nothing, and the resulting exception
					' message is what the catch returns.
					Dim dataFeed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCensus2020").FirstOrDefault()

					' The ZIP is normalized only after the demo test, just before it goes into the
					' WHERE clause.
					ZipCode = Common.FormatZip(ZipCode)

					sqlString = New StringBuilder("SELECT [")
					sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
					sqlString.Append(dataFeed.FeedName)
					sqlString.Append(" WHERE ZipCode = '").Append(Replace(ZipCode, "'", "''"))
					sqlString.Append("'")

					Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(sqlString.ToString())

					JALRARENValue = "Unknown Request Error"

					If dt.Rows.Count > 0 Then
						If dt.Rows(0).Item(0).ToString().IsNullOrEmpty() Then
							JALRARENValue = "FieldName Not Found"
							Return JALRARENValue
						End If

						JALRARENValue = dt.Rows(0).Item(0).ToString()

						If IsNumeric(JALRARENValue) Then
							If Common.DecimalSeparator() = "," Then
								JALRARENValue = JALRARENValue.ToString().Replace(".", ",")
							End If
						End If

						' ZIPCODE stays text so leading zeros survive: "06830" would become 6830
						' as a Double.
						If IsNumeric(JALRARENValue) And UCase(FieldName) <> "ZIPCODE" Then
							JALRARENValue = CDbl(JALRARENValue)
						End If
					Else
						' No row matched this ZIP, which differs from an empty field, the case
						' that gives FieldName Not Found.
						JALRARENValue = "ZipCode Not Found"
					End If

					Return JALRARENValue
				End If

				JALRARENValue = "N/A"
			Catch ex As Exception
				JALRARENValue = ex.Message
			Finally
			End Try
		End If

		Return JALRARENValue

	End Function

#End Region

#Region "Census"

	''' <summary>
	''' This works like JALRARENCensus, but reads the JALRARENCensus2010 feed.
	''' </summary>
	Public Function JALRARENCensus2010(ByVal ZipCodeIn As Object, ByVal FieldName As String) As Object

		If DataProvided = Nothing Then
			SetLicense()
		End If

		Dim ZipCode As String = Common.RangeCheck(ZipCodeIn)
		Dim JALRARENValue As Object
		Dim sqlString As StringBuilder

		If DataProvided = "Trial Period Has Ended" Then
			JALRARENValue = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
			Return JALRARENValue
		End If

		' The demo allow-list and Basic-tier block are identical to the 2020 lookup, and the raw
		' input is compared before formatting.
		If DataProvided = "Premium ZipCode Demo" And ZipCode <> "90210" And ZipCode <> "90272" And ZipCode <> "78746" And ZipCode <> "06830" Or (Left(DataProvided, 18) = "Basic ZipCode Data") Then
			JALRARENValue = "Not Available in Demo"
		Else
			Try
				If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Then
					' The feed name is matched exactly; if nothing matches, the later FeedName
					' access throws into the catch.
					Dim dataFeed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCensus2010").FirstOrDefault()

					ZipCode = Common.FormatZip(ZipCode)

					sqlString = New StringBuilder("SELECT [")
					sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
					sqlString.Append(dataFeed.FeedName)
					sqlString.Append(" WHERE ZipCode = '").Append(Replace(ZipCode, "'", "''"))
					sqlString.Append("'")

					Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(sqlString.ToString())

					JALRARENValue = "Unknown Request Error"

					If dt.Rows.Count > 0 Then
						If dt.Rows(0).Item(0).ToString().IsNullOrEmpty() Then
							JALRARENValue = "FieldName Not Found"
							Return JALRARENValue
						End If

						' The value is read as text first so the separator swap below can act on
						' it.
						JALRARENValue = dt.Rows(0).Item(0).ToString()

						If IsNumeric(JALRARENValue) Then
							If Common.DecimalSeparator() = "," Then
								JALRARENValue = JALRARENValue.ToString().Replace(".", ",")
							End If
						End If

						' Non-short-circuit And evaluates both tests, but only the combination
						' matters: a numeric ZIPCODE value stays a string.
						If IsNumeric(JALRARENValue) And UCase(FieldName) <> "ZIPCODE" Then
							JALRARENValue = CDbl(JALRARENValue)
						End If
					Else
						JALRARENValue = "ZipCode Not Found"
					End If

					Return JALRARENValue
				End If

				JALRARENValue = "N/A"
			Catch ex As Exception
				JALRARENValue = ex.Message
			Finally
			End Try
		End If

		Return JALRARENValue

	End Function

#End Region

	''' <summary>
	''' This returns one field for a ZIP code from the JALRARENCensus feed. Demo users are limited
	''' to four ZIPs. Numeric fields other than ZIPCODE are returned as Double.
	''' </summary>
	Public Function JALRARENCensus(ByVal ZipCodeIn As Object, ByVal FieldName As String) As Object

		If DataProvided = Nothing Then
			SetLicense()
		End If

		Dim ZipCode As String = Common.RangeCheck(ZipCodeIn)
		Dim JALRARENValue As Object
		Dim sqlString As StringBuilder

		If DataProvided = "Trial Period Has Ended" Then
			JALRARENValue = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
			Return JALRARENValue
		End If

		' Demo access is restricted to the same four ZIP strings, tested on the unformatted input.
		If DataProvided = "Premium ZipCode Demo" And ZipCode <> "90210" And ZipCode <> "90272" And ZipCode <> "78746" And ZipCode <> "06830" Or (Left(DataProvided, 18) = "Basic ZipCode Data") Then
			JALRARENValue = "Not Available in Demo"
		Else
			Try
				If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Then
					' A missing feed surfaces as an exception message via the catch.
					Dim dataFeed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCensus").FirstOrDefault()

					ZipCode = Common.FormatZip(ZipCode)

					sqlString = New StringBuilder("SELECT [")
					sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
					sqlString.Append(dataFeed.FeedName)
					sqlString.Append(" WHERE ZipCode = '").Append(Replace(ZipCode, "'", "''"))
					sqlString.Append("'")

					Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(sqlString.ToString())

					JALRARENValue = "Unknown Request Error"

					' Zero rows yields "ZipCode Not Found", while a row with an empty first cell
					' yields "FieldName Not Found".
					If dt.Rows.Count > 0 Then
						If dt.Rows(0).Item(0).ToString().IsNullOrEmpty() Then
							JALRARENValue = "FieldName Not Found"
							Return JALRARENValue
						End If

						JALRARENValue = dt.Rows(0).Item(0).ToString()

						If IsNumeric(JALRARENValue) Then
							If Common.DecimalSeparator() = "," Then
								JALRARENValue = JALRARENValue.ToString().Replace(".", ",")
							End If
						End If

						If IsNumeric(JALRARENValue) And UCase(FieldName) <> "ZIPCODE" Then
							JALRARENValue = CDbl(JALRARENValue)
						End If
					Else
						JALRARENValue = "ZipCode Not Found"
					End If

					Return JALRARENValue
				End If

				' Tiers outside the three premium values get N/A rather than an error.
				JALRARENValue = "N/A"
			Catch ex As Exception
				JALRARENValue = ex.Message
			Finally
			End Try
		End If

		Return JALRARENValue

	End Function

#Region "Census TEST"

	''' <summary>
	''' This has the same steps as JALRARENCensus, but queries the JALRARENCensus2 feed.
	''' </summary>
	Public Function JALRARENCensus2(ByVal ZipCodeIn As Object, ByVal FieldName As String) As Object

		If DataProvided = Nothing Then
			SetLicense()
		End If

		Dim ZipCode As String = Common.RangeCheck(ZipCodeIn)
		Dim JALRARENValue As Object
		Dim sqlString As StringBuilder

		If DataProvided = "Trial Period Has Ended" Then
			JALRARENValue = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
			Return JALRARENValue
		End If

		' The same demo and Basic-tier gate as JALRARENCensus applies here.
		If DataProvided = "Premium ZipCode Demo" And ZipCode <> "90210" And ZipCode <> "90272" And ZipCode <> "78746" And ZipCode <> "06830" Or (Left(DataProvided, 18) = "Basic ZipCode Data") Then
			JALRARENValue = "Not Available in Demo"
		Else
			Dim watch As New Stopwatch

			Try

				If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Then
					' The lookup targets the JALRARENCensus2 feed; a missing entry ends in the
					' catch.
					Dim dataFeed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "JALRARENCensus2").FirstOrDefault()

					ZipCode = Common.FormatZip(ZipCode)

					sqlString = New StringBuilder("SELECT [")
					sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
					sqlString.Append(dataFeed.FeedName)
					sqlString.Append(" WHERE ZipCode = '").Append(Replace(ZipCode, "'", "''"))
					sqlString.Append("'")

					Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(sqlString.ToString())

					JALRARENValue = "Unknown Request Error"

					If dt.Rows.Count > 0 Then
						If dt.Rows(0).Item(0).ToString().IsNullOrEmpty() Then
							JALRARENValue = "FieldName Not Found"
							Return JALRARENValue
						End If

						JALRARENValue = dt.Rows(0).Item(0).ToString()

						If IsNumeric(JALRARENValue) Then
							If Common.DecimalSeparator() = "," Then
								JALRARENValue = JALRARENValue.ToString().Replace(".", ",")
							End If
						End If

						' Numeric values other than the ZIPCODE field are converted to Double
						' after the separator swap.
						If IsNumeric(JALRARENValue) And UCase(FieldName) <> "ZIPCODE" Then
							JALRARENValue = CDbl(JALRARENValue)
						End If
					Else
						JALRARENValue = "ZipCode Not Found"
					End If

					Return JALRARENValue
				End If

				JALRARENValue = "N/A"
			Catch ex As Exception
				JALRARENValue = ex.Message
			Finally
			End Try
		End If

		Return JALRARENValue

	End Function

#End Region


#Region "Combined CBSA"

	''' <summary>
	''' Returns one field from the CDXCBSA feed for a CBSA number, matched as text against the
	''' Number column.
	''' </summary>
	Public Function CDXCBSA(ByVal CBSAIn As Object, ByVal FieldName As String) As Object
		If DataProvided = Nothing Then
			SetLicense()
		End If

		Dim JALRARENValue As Object
		Dim selection As String = Common.RangeCheck(CBSAIn)
		Dim sqlString As StringBuilder

		If DataProvided = "Trial Period Has Ended" Then
			JALRARENValue = "Trial Period Has Ended.  Please register JALRAREN ZipStream."
			Return JALRARENValue
		End If

		' Demo users are limited to the three listed numbers. The input is compared as the
		' RangeCheck string, with no formatting step before or after.
		If DataProvided = "Premium ZipCode Demo" And selection <> "14860" And selection <> "12420" And selection <> "31100" Or (Left(DataProvided, 18) = "Basic ZipCode Data") Then
			JALRARENValue = "Not Available in Demo"
		Else

			Try
				If DataProvided = "Premium ZipCode Data" Or DataProvided = "Premium ZipCode Data Lite" Or DataProvided = "Premium ZipCode Demo" Then
					Dim dataFeed As DataFeed = UserSession.DataFeeds.Where(Function(m) m.FeedName = "CDXCBSA").FirstOrDefault()

					sqlString = New StringBuilder("SELECT [")
					sqlString.Append(Replace(FieldName, "]", "]]")).Append("] FROM ")
					sqlString.Append(dataFeed.FeedName)
					' The CBSA value is quoted as a string literal with ' doubled, so it is
					' compared as text, not as a number.
					sqlString.Append(" WHERE Number = '").Append(Replace(selection, "'", "''"))
					sqlString.Append("'")

					Dim dt As DataTable = UserSession.FeedManager.ExecuteSql(sqlString.ToString())

					JALRARENValue = "Unknown Request Error"

					If dt.Rows.Count > 0 Then
						If dt.Rows(0).Item(0).ToString().IsNullOrEmpty() Then
							JALRARENValue = "FieldName Not Found"
							Return JALRARENValue
						End If

						JALRARENValue = dt.Rows(0).Item(0).ToString()

						If IsNumeric(JALRARENValue) Then
							If Common.DecimalSeparator() = "," Then
								JALRARENValue = JALRARENValue.ToString().Replace(".", ",")
							End If
						End If

						' Unlike the ZIP lookups, no field is exempt, so any numeric-looking
						' value, including an identifier column, comes back as a Double.
						If IsNumeric(JALRARENValue) Then
							JALRARENValue = CDbl(JALRARENValue)
						End If
					Else
						' No row matched this number; an empty field instead gives FieldName Not
						' Found.
						JALRARENValue = "CBSA Not Found"
					End If

					Return JALRARENValue
				End If

				JALRARENValue = "N/A"
			Catch ex As Exception
				' As in the other lookups, the exception message becomes the cell's value.
				JALRARENValue = ex.Message
			Finally
			End Try
		End If

		Return JALRARENValue
	End Function

#End Region

End Class
