' Inserts MapPoint map images into the active Excel worksheet at the active cell. Both public
' functions reuse one MapPoint application held in UDF.objappMP, create a new map, search for the
' location, add a pushpin, copy the map to the clipboard, and save the bitmap to a file in the
' temp folder. Excel then adds that file as a picture. InsertRadiusMap also draws an oval of the
' given radius and uses AltitudeCalc to choose a zoom that fits it. Neither function assigns a
' return value, so callers get Nothing.
Imports System.Windows.Forms
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Data.Entities.ZipStream
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Common
#Region "Excel and MapPoint"

    ''' <summary>
    ''' Finds a place from either a coordinate pair, a single search string, or address parts, then
    ''' pastes a pinned map picture at the active cell. Any exception is caught and the function
    ''' ends without a message.
    ''' </summary>
    Public Shared Function InsertLocateMap(ByRef objExcel As Excel.Application, ByVal WPoint As String, Optional ByVal City As String = "", Optional ByVal State As String = "", Optional ByVal Zip As String = "", Optional ByVal Country As String = "")
        Dim objMap, objRecSet, objPinRecSet As Object
        Dim objPicture, objPins As Object
        Dim i As Object
        Dim Pinnedit As String

        Dim intLoc As Long
        Dim lng As Object
        Dim lat As Object
        Dim pinLabel As String
        Dim bitmap1 As System.Drawing.Bitmap
        ' Set to 1 when the place came from numeric latitude and longitude, which skips the
        ' ResultsQuality check further down.
        Dim coordinateLookup As Integer

        Try
            ' MapPoint is created only once and shared with InsertRadiusMap. UDF.MapPoint chooses
            ' among three program IDs. Units is set only when the application is created.
            If (UDF.objappMP Is Nothing) Then
                Select Case UDF.MapPoint
                    Case 0
                        UDF.objappMP = CreateObject("MapPoint.Application")
                    Case 1
                        UDF.objappMP = CreateObject("MapPoint.Application.NA")
                    Case 2
                        UDF.objappMP = CreateObject("MapPoint.Application.EU")
                End Select
                UDF.objappMP.Units = 0
            End If

            UDF.objappMP.NewMap()
            objMap = UDF.objappMP.ActiveMap

            ' When ChkWpoint returns False, WPoint is cleared before any search uses it.
            If ChkWpoint(WPoint) = False Then
                WPoint = ""
            End If

            'format zip if present - added 2/19/08
            If Len(WPoint) < 5 And IsNumeric(City) = False Then
                ' This runs only for short WPoint values when City is not numeric, so a coordinate
                ' pair passed in WPoint and City is left unchanged.
                WPoint = FormatZip(WPoint)
            End If

            ' The coordinate path is taken when City, State and Zip are all empty, or when WPoint
            ' and City are both numeric and State and Zip are empty.
            If (City = "" And State = "" And Zip = "") Or (IsNumeric(WPoint) And IsNumeric(City) And State = "" And Zip = "") Then
                ' Pinnedit first holds the label text. It is reused later for the bitmap file
                ' path.
                Pinnedit = IIf(City <> "", WPoint & " | " & City, WPoint)
                intLoc = InStr(1, Pinnedit, "|")
                pinLabel = Pinnedit
                If intLoc > 0 Then
                    ' The text is split at the first "|". For example, WPoint "47.6" and City
                    ' "-122.3" give "47.6 | -122.3", so lat is 47.6 and lng is -122.3.
                    lat = (Trim(Left(Pinnedit, intLoc - 1)))
                    lng = (Trim(Right(Pinnedit, Len(Pinnedit) - intLoc)))
                    If IsNumeric(lat) And IsNumeric(lng) Then
                        lat = CDbl(lat)
                        lng = CDbl(lng)
                        objPinRecSet = objMap.GetLocation(lat, lng, 1)
                        objPinRecSet.Goto()
                        coordinateLookup = 1
                    Else
                        ' A "|" without two numeric halves falls back to a plain text search on
                        ' WPoint alone.
                        objRecSet = objMap.FindResults(WPoint)
                        pinLabel = WPoint
                    End If
                Else
                    objRecSet = objMap.FindResults(WPoint)
                    pinLabel = WPoint
                End If
            Else
                If Len(Zip) < 5 And Zip <> "" Then
                    Zip = FormatZip(Zip)
                End If
                pinLabel = WPoint & ", " & City & ", " & State & ", " & Zip & " " & Country
                Select Case Country
                    Case ""
                        objRecSet = objMap.FindAddressResults(WPoint, City, , State, Zip)
                    Case "US"
                        ' The last argument is a numeric region code passed directly to
                        ' FindAddressResults.
                        objRecSet = objMap.FindAddressResults(WPoint, City, , State, Zip, 244)
                    Case "Canada"
                        objRecSet = objMap.FindAddressResults(WPoint, City, , State, Zip, 39)
                End Select
            End If

            If coordinateLookup = 0 Then
                ' Only quality values 1 and 2 are accepted. Any other value shows a message and
                ' jumps to Cleanup without inserting a picture.
                i = objRecSet.ResultsQuality
                If i <> 1 And i <> 2 Then
                    MsgBox("Location Not Found!", vbInformation, "Insert Location Map")
                    GoTo Cleanup
                End If
                objPinRecSet = objRecSet.Item(1)
            End If

            objPinRecSet.Goto()
            objPins = objMap.AddPushpin(objPinRecSet, pinLabel)
            objPins.BalloonState = 1 'GeoBalloonDisplayNone:=0 
            If coordinateLookup = 1 Then
                ' Coordinate lookups zoom in closer than altitude 2. These are raised to 5 before
                ' the map is copied.
                If objMap.Altitude < 2 Then
                    objMap.Altitude = 5
                End If
            End If
            objMap.CopyMap()

            Dim gpath As String = System.IO.Path.GetTempPath
            Pinnedit = gpath & "ZalvaRaLocate.bmp"


            ' CopyMap leaves the map on the clipboard. If reading it as a Bitmap returns Nothing,
            ' the code retries with the Bitmap type's full name as the format.
            bitmap1 = Clipboard.GetData(DataFormats.Bitmap)
            If bitmap1 Is Nothing Then bitmap1 = Clipboard.GetData(GetType(System.Drawing.Bitmap).FullName)
            bitmap1.Save(Pinnedit, System.Drawing.Imaging.ImageFormat.Bmp)
            bitmap1.Dispose()

            ' The pushpin is removed after capture, so the shared map does not keep it.
            objPins.Delete()

            ' LinkToFile False and SaveWithDocument True embed the image in the workbook. Width
            ' and height of -1 keep the image at its own size, with its top-left corner at the
            ' active cell.
            objPicture = objExcel.ActiveSheet.Shapes.AddPicture(Pinnedit, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)
            objPicture = Nothing

Cleanup:
            ' Marking the map as saved lets the next NewMap or a shutdown proceed without a save
            ' prompt.
            objMap.Saved = True
            objMap = Nothing
            objPins = Nothing
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Pins WPoint, draws an oval around it whose width and height are each 2 * Radius, zooms to
    ''' fit the oval, and pastes the map image at the active cell.
    ''' </summary>
    Public Shared Function InsertRadiusMap(ByRef objExcel As Excel.Application, ByVal WPoint As String, ByVal Radius As Double)
        Dim objMap As Object
        Dim objPinRecSet, objPins, CircleShape As Object
        Dim i As Object
        Dim Pinnedit As String
        Dim AltitudeCommon As Double

        Try
            If (UDF.objappMP Is Nothing) Then
                Select Case UDF.MapPoint
                    Case 0
                        UDF.objappMP = CreateObject("MapPoint.Application")
                    Case 1
                        UDF.objappMP = CreateObject("MapPoint.Application.NA")
                    Case 2
                        UDF.objappMP = CreateObject("MapPoint.Application.EU")
                End Select
                UDF.objappMP.Units = 0
            End If

            UDF.objappMP.NewMap()
            objMap = UDF.objappMP.ActiveMap

            If ChkWpoint(WPoint) = False Then
                WPoint = ""
            End If

            ' FindResults is called twice: once for the quality check and again to take the first
            ' match.
            i = objMap.FindResults(WPoint).ResultsQuality
            If i <> 1 And i <> 2 Then
                MsgBox("Zip Code Not Found!", vbInformation, "Insert Radius Map")
            Else
                objPinRecSet = objMap.FindResults(WPoint).Item(1)

                'MapPoint Version 5.0.218 or later is required if you
                'wish to us the AddShape event for a ShapeSet: 

                CircleShape = objMap.Shapes.AddShape(1009, objPinRecSet, 2 * Radius, 2 * Radius) 'geoShapeOval

                With CircleShape
                    .Name = "Result"
                    .SizeVisible = False
                End With

                objPins = objMap.AddPushpin(objPinRecSet, WPoint)
                objPins.BalloonState = 1 'GeoBalloonDisplayNone:=0 

                objPinRecSet.Goto()

                ' AltitudeCalc receives the diameter. Its result is kept at 2 or above.
                AltitudeCommon = AltitudeCalc(2 * Radius, objMap)
                If AltitudeCommon < 2 Then AltitudeCommon = 2

                objMap.Altitude = AltitudeCommon

                objMap.CopyMap()

                Dim gpath As String = System.IO.Path.GetTempPath
                Pinnedit = gpath & "ZalvaRaMap.bmp"

                Dim bitmap1 As System.Drawing.Bitmap
                bitmap1 = Clipboard.GetData(DataFormats.Bitmap)
                bitmap1.Save(Pinnedit, System.Drawing.Imaging.ImageFormat.Bmp)
                bitmap1.Dispose()

                ' The oval is taken as shape 1 and deleted after the image is saved.
                objMap.Shapes.Item(1).Delete()

                Dim objPicture = objExcel.ActiveSheet.Shapes.AddPicture(Pinnedit, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, -1, -1)
                objPicture = Nothing

                objPins.Delete()
            End If

        Catch ex As Exception
            If Err.Number = 429 Then 'means that ActiveX didn't initialize 
                MsgBox("Microsoft MapPoint Not Installed!")
            Else
                MsgBox("Error: " & Err.Description)
                If objMap IsNot Nothing Then objMap.Saved = True
            End If
        Finally
            ' Finally runs on both success and error, so the map is marked saved and the
            ' references are released every time.
            If objMap IsNot Nothing Then objMap.Saved = True
            objPinRecSet = Nothing
            objMap = Nothing
            objPins = Nothing
            Application.DoEvents()
        End Try
    End Function

    ''' <summary>
    ''' Returns the larger of two scale factors, one for width and one for height. Each factor is
    ''' the screen size divided by the map size, times Radius, divided by twice the view span at
    ''' altitude 2. For example, a 1920x1080 screen, a 960x540 map and Radius 10 give 2*10/0.7 =
    ''' 28.57 horizontally and 2*10/0.525 = 38.10 vertically, so the result is 38.10.
    ''' </summary>
    Private Shared Function AltitudeCalc(ByVal Radius As Double, ByRef objMPMap As Object) As Double

        Dim HorStart As Double
        Dim VertStart As Double
        Dim ViewHor As Double
        Dim ViewVert As Double
        Dim HorRatio As Double
        Dim VertRatio As Double
        Dim HorRadiusRat As Double 'Horizontal Radius Ratio
        Dim VertRadiusRat As Double 'Vertical Radius Ratio 

        HorStart = My.Computer.Screen.Bounds.Size.Width 'Screen width
        VertStart = My.Computer.Screen.Bounds.Size.Height 'Screen height
        ViewHor = 0.35 'Mappoint horizontal view at altitude 2 
        ViewVert = 0.2625 'Mappoint vertical view at altitude 2 
        HorRatio = HorStart / objMPMap.Width
        HorRadiusRat = (HorRatio * Radius) / (4 * (ViewHor / 2))
        VertRatio = VertStart / objMPMap.Height
        VertRadiusRat = (VertRatio * Radius) / (4 * (ViewVert / 2))

        If HorRadiusRat > VertRadiusRat Then
            AltitudeCalc = HorRadiusRat
        Else
            AltitudeCalc = VertRadiusRat
        End If

    End Function

#End Region

End Class
