Imports ZalvaRa

''' <summary>
''' The ZIP function dialogs (FindZip, ZipList, Distance, Radius, ClosestZip, Distance2WP), each
''' shown as its command shows it once past the trial warning and closed by its OK button, and the
''' worksheet functions they write, on the sample data. Each test uses its own rows of the sheet.
''' </summary>
<Collection("Excel")>
Public Class ZipFunctionTests
    Private ReadOnly Session As ExcelSession

    Public Sub New(session As ExcelSession)
        Me.Session = session
    End Sub

    ''' <summary>
    ''' Gives the value of one cell, or a two-dimensional array when the range has several cells.
    ''' </summary>
    Private Function Cell(address As String) As Object
        Return Session.Sheet.Range(address).Value
    End Function

    ''' <summary>The values of a range, row by row.</summary>
    Private Function Values(address As String) As Object()
        ' Cast enumerates the two-dimensional array in row-major order. For A111:D112 that yields
        ' row 111's four cells and then row 112's.
        Return CType(Cell(address), Array).Cast(Of Object)().ToArray()
    End Function

    ''' <summary>Selects the target cell, shows the dialog, lets fill set it, then clicks OK.</summary>
    Private Sub RunDialog(target As String, dialog As Form, fill As Action)
        ' The target is selected first because the dialog writes its formula into the active cell.
        Session.Sheet.Range(target).Select()
        ' Using disposes the form passed in, so callers only construct it.
        Using dialog
            dialog.Show()
            fill()
            ' Find searches child containers too. Its first match is taken as the OK button.
            CType(dialog.Controls.Find("btnOK", True)(0), Button).PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub FindZipListsBothZipsOfACity()
        Dim dialog As New InsertFindZip(Session.App, "JALRARENZipCodePremium")
        RunDialog("A101", dialog, Sub()
                                      dialog.cmbState.SelectedItem = "Texas"
                                      dialog.cmbCity.SelectedItem = "Austin"
                                  End Sub)
        ' The formula takes the city first, then the state.
        Assert.Equal("=JALRARENFindZip(""Austin"",""Texas"")", Session.Sheet.Range("A101").Formula)
        ' The bar-separated ZIPs are sorted, so the check passes whatever order the function
        ' returns them in.
        Assert.Equal({"78704", "78746"}, CStr(Cell("A101")).Split("|"c).OrderBy(Function(z) z))

        ' An unknown city is reported by both its city and state names.
        Assert.Equal("Zip Code for Nowhere,Texas Not Found", Session.Enter("A102", "=JALRARENFindZip(""Nowhere"",""Texas"")"))
    End Sub

    <Fact>
    Public Sub ZipListFillsAnArrayFormulaForACounty()
        Dim dialog As New InsertZipList(Session.App, "JALRARENZipCodePremium")
        RunDialog("A111", dialog, Sub()
                                      dialog.cmbState.SelectedItem = "Texas"
                                      dialog.cmbCounty.SelectedItem = "Travis"
                                      dialog.chkShowZip.Checked = False
                                      dialog.txtNumber.Text = "100"
                                      dialog.cmbResultOut.SelectedIndex = 0
                                  End Sub)
        ' With ZIPs hidden, a limit of 100 and output 0, the result spills as an array two rows by
        ' four columns: ZIP, city, state and county for each of the two ZIPs.
        Assert.True(Session.Sheet.Range("A111").HasArray)
        Assert.Equal("A111:D112", Session.Sheet.Range("A111").CurrentArray.Address(False, False))
        Assert.Equal(New Object() {"78704", "Austin", "TX", "Travis", "78746", "Austin", "TX", "Travis"}, Values("A111:D112"))

        ' With 1,1 the same list comes back as one string with a bar before, between and after the
        ' ZIPs.
        Assert.Equal("|78704|78746|", Session.Enter("A114", "=JALRARENZipList(""Texas"",""Travis"","""",1,1)"))
        ' A116 is empty, so city, state and county are all blank.
        Assert.Equal("City, State and County Fields Can Not All Be Blank", Session.Enter("A115", "=JALRARENZipList(A116,A116,A116)"))
    End Sub

    <Fact>
    Public Sub DistanceBetweenTwoZipsInMilesAndKilometres()
        Session.Enter("A121", "90210")
        Session.Enter("B121", "78746")
        ' Unit 0 writes miles into C121 and unit 1 writes kilometres into C122. The address is
        ' built as "C12" & (1 + unit).
        For Each unit In {0, 1}
            Dim dialog As New InsertJALRARENDistance(Session.App, "JALRARENZipCodePremium")
            RunDialog("C12" & (1 + unit), dialog, Sub()
                                                       dialog.txtZipCode1.Text = "A121"
                                                       dialog.txtZipCode2.Text = "B121"
                                                       dialog.cmbDistanceIn.SelectedIndex = unit
                                                   End Sub)
        Next
        Assert.Equal("=JALRARENDistance(A121,B121)", Session.Sheet.Range("C121").Formula)
        Assert.Equal(1229.8367, CDbl(Cell("C121")))
        Assert.Equal("=JALRARENDistance(A121,B121,""KM"")", Session.Sheet.Range("C122").Formula)
        ' The kilometre result is about 1.6093 times the miles: 1229.8367 × 1.6093 ≈ 1979.23.
        Assert.Equal(1979.2303, CDbl(Cell("C122")))
        Assert.Equal(1229.8367, CDbl(Session.Enter("C123", "=JALRARENDistance2(A121,B121)")))

        ' The error names which ZIP argument could not be found.
        Assert.Equal("ZipCode2 Not Found", Session.Enter("C124", "=JALRARENDistance(A121,""99999"")"))
        Assert.Equal("ZipCode1 Not Found", Session.Enter("C125", "=JALRARENDistance2(""99999"",B121)"))
    End Sub

    <Fact>
    Public Sub RadiusListsTheZipsWithinItNearestFirst()
        Session.Enter("A131", "90210")
        Dim dialog As New InsertJALRARENRadius(Session.App, "JALRARENZipCode")
        RunDialog("B131", dialog, Sub()
                                      dialog.txtZipCode1.Text = "A131"
                                      dialog.txtMileage.Text = "10"
                                      dialog.cmbDistanceIn.SelectedIndex = 0
                                      dialog.cmbResultOut.SelectedIndex = 0
                                  End Sub)
        Assert.Equal("B131:C133", Session.Sheet.Range("B131").CurrentArray.Address(False, False))
        ' The ZIP and distance pairs come nearest first, with the centre ZIP at distance 0.
        Assert.Equal(New Object() {"90210", 0.0, "90272", 7.4584, "90012", 9.8165}, Values("B131:C133"))

        ' A "lat|lon" centre with a 20 km radius finds the same three ZIPs in km. For example,
        ' 7.4584 miles becomes 12.0031 km.
        Assert.Equal("|90210,0|90272,12.0031|90012,15.7981|", Session.Enter("B135", "=JALRARENRadius(""34.0901|-118.4065"",20,""KM"",1)"))
        Assert.Equal("|90210,0|90272,7.4584|90012,9.8165|", Session.Enter("B136", "=JALRARENRadiusOld(A131,10,"""",1)"))

        ' 51 miles and 81 km are each just over the demo caps, so only the message comes back.
        Assert.Equal("Demo Limited to 50 mile Radius. No Limit in Registered Version.", Session.Enter("B137", "=JALRARENRadius(A131,51)"))
        Assert.Equal("Demo Limited to 80 KM Radius. No Limit in Registered Version.", Session.Enter("B138", "=JALRARENRadius(A131,81,""KM"")"))
        Assert.Equal("ZipCode Not Found", Session.Enter("B139", "=JALRARENRadius(""99999"",10,"""",1)"))
        ' At latitude 47.6 a degree of longitude is 46.6 miles: Seattle, 48.9 miles due west, is inside 50.
        Assert.Equal("|98101,48.9292|", Session.Enter("B140", "=JALRARENRadius(""47.6114|-121.28"",50,"""",1)"))
    End Sub

    <Fact>
    Public Sub RadiusSearchesCanadaAgainAfterAUsOnlySearch()
        ' A search whose last argument is 1 runs first. The dialog's search below then shows
        ' whether that choice carries over.
        Session.Enter("A161", "=JALRARENRadius(""90210"",10,"""",1,1)")
        Dim dialog As New InsertJALRARENRadius(Session.App, "JALRARENZipCode")
        RunDialog("B161", dialog, Sub()
                                      dialog.txtZipCode1.Text = "43.6426|-79.3871"
                                      dialog.txtMileage.Text = "10"
                                      dialog.cmbResultOut.SelectedIndex = 0
                                      dialog.cmbTable.SelectedIndex = 0
                                  End Sub)
        ' The dialog's search with table 0 still finds the Toronto code at distance 0 from its own
        ' point.
        Assert.Equal(New Object() {"M5V 3L9", 0.0}, Values("B161:C161"))
        ' The old function's search for another table choice drops the table cached for Canada alone.
        Session.Enter("A162", "=JALRARENRadius(""43.6426|-79.3871"",10,"""",1,2)")
        Session.Enter("A163", "=JALRARENRadiusOld(""90210"",10,"""",1,0)")
        ' After searches with table arguments 2 and 0, a table-0 search around 90210 must return
        ' the full US list.
        Assert.Equal("|90210,0|90272,7.4584|90012,9.8165|", Session.Enter("A164", "=JALRARENRadius(""90210"",10,"""",1,0)"))
    End Sub

    <Fact>
    Public Sub ClosestZipFindsTheNearestOfThree()
        Session.Enter("A141", "90210")
        Session.Enter("B141", "78746")
        Session.Enter("B142", "94102")
        Session.Enter("B143", "90012")
        Dim dialog As New InsertJALRARENClosestZip(Session.App, "JALRARENZipCode")
        RunDialog("C141", dialog, Sub()
                                      dialog.txtZipCode1.Text = "A141"
                                      dialog.txtZipCode2.Text = "B141:B143"
                                      dialog.cmbDistanceIn.SelectedIndex = 0
                                  End Sub)
        ' The dialog writes the target, the mode 0, then the candidate range. Of the three
        ' candidates, 90012 is nearest to 90210.
        Assert.Equal("=JALRARENClosestZip(A141,0,B141:B143)", Session.Sheet.Range("C141").Formula)
        Assert.Equal("90012", Cell("C141"))

        ' Other modes pick other results from the same ranking: mode 5 gives a distance, and mode
        ' 8 gives 78746.
        Assert.Equal(339.5689, CDbl(Session.Enter("C142", "=JALRARENClosestZip(A141,5,B141:B143)")))
        Assert.Equal("78746", Session.Enter("C143", "=JALRARENClosestZipWrapper(A141,8,B141:B143)"))
        ' A144 is empty, so the target is blank and the function returns an error.
        Assert.Equal("Target Zip Field Can Not Be Blank", Session.Enter("C144", "=JALRARENClosestZip(A144,0,B141:B143)"))
        ' The coordinates it looked up leave the ZIP lookups whole.
        Assert.Equal("Los Angeles", Session.Enter("C145", "=JALRARENZipCode(B143,""City"")"))
        ' Two equal distances, then a nearer one: the tie moves down to second and third.
        Session.Enter("B146", "78746")
        Session.Enter("B147", "78746")
        Session.Enter("B148", "90012")
        ' Two copies of 78746 and one nearer 90012 must rank as 90012 then both copies. Range and
        ' literal arguments, plain and wrapper, must all agree.
        Assert.Equal("78746", Session.Enter("C146", "=JALRARENClosestZip(A141,8,B146:B148)"))
        Assert.Equal("78746", Session.Enter("C147", "=JALRARENClosestZip(A141,8,""78746"",""78746"",""90012"")"))
        Assert.Equal("78746", Session.Enter("C148", "=JALRARENClosestZipWrapper(A141,8,B146:B148)"))
        Assert.Equal("78746", Session.Enter("C149", "=JALRARENClosestZipWrapper(A141,8,""78746"",""78746"",""90012"")"))
        ' With a single candidate, mode 0 returns that candidate.
        Assert.Equal("78746", Session.Enter("C150", "=JALRARENClosestZip(A141,0,""78746"")"))
        Assert.Equal("78746", Session.Enter("C151", "=JALRARENClosestZipWrapper(A141,0,""78746"")"))
    End Sub

    <Fact>
    Public Sub Distance2WPBetweenTwoPoints()
        Dim dialog As New InsertJALRARENDistance2WP(Session.App, "JALRARENZipCode")
        RunDialog("A151", dialog, Sub()
                                      dialog.txtLatitude1.Text = "34.0901"
                                      dialog.txtLongitude1.Text = "-118.4065"
                                      dialog.txtLatitude2.Text = "30.2957"
                                      dialog.txtLongitude2.Text = "-97.8156"
                                      dialog.cmbDistanceIn.SelectedIndex = 1
                                  End Sub)
        ' The dialog writes each coordinate as quoted text, and index 1 adds "KM".
        Assert.Equal("=JALRARENDistance2WP(""34.0901"",""-118.4065"",""30.2957"",""-97.8156"",""KM"")", Session.Sheet.Range("A151").Formula)
        ' The value is rounded to 4 places. It matches the km distance between 90210 and 78746 in
        ' C122, because these are the same two points.
        Assert.Equal(1979.2303, Math.Round(CDbl(Cell("A151")), 4))

        ' A153 is empty, so the first latitude is missing and the message names waypoint 1.
        Assert.Equal("You must enter a latitude for WayPoint 1", Session.Enter("A152", "=JALRARENDistance2WP(A153,-118.4065,30.2957,-97.8156)"))
        ' Under a culture that writes 34,0901, text typed with a dot is read the same.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal(1979.2303, Math.Round(CDbl(Session.Enter("A154", "=JALRARENDistance2WP(""34.0901"",""-118.4065"",""30.2957"",""-97.8156"",""KM"")")), 4))
        Finally
            ' The thread's culture is restored, so later tests are not affected.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
