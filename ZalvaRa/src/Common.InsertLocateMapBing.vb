' Builds a static map picture in the active Excel sheet from one or more locations. Each input is
' either a "lat | lon" pair, which is used directly, or address text, which must first pass a
' confidence check through CheckLocateBing (mode 10) and is then resolved to coordinates through a
' second call (mode 3). Resolved points become pushpin entries of the form "coords;;label". Map
' style and size come from UDF settings. UserSession.BingMaps.GetLocationGraphic returns a bitmap,
' which is saved under a fixed name in the temp folder and embedded at the active cell's top-left
' corner.
Imports JALRAREN.Common.Extensions
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop

Partial Public Class Common

    ''' <summary>
    ''' Places a single pin labelled "A". WPoint may hold "lat | lon", a latitude with the longitude
    ''' passed in City, or the street part of an address. The function returns Nothing on every
    ''' path, including when it stops early.
    ''' </summary>
    Public Shared Function InsertLocateMapBing(ByRef objExcel As Excel.Application, _
                                               ByVal WPoint As String, _
                                               Optional ByVal City As String = "", _
                                               Optional ByVal State As String = "", _
                                               Optional ByVal Zip As String = "", _
                                               Optional ByVal Country As String = "")

        Dim Cmap As String
        Dim sLocx As Object
        Dim sLocy As Object
        Dim boo As Boolean
        Dim lstRowIdx As Object
        Dim lstRow As Integer
        Dim valid As Integer
        Dim str As String
        Dim tmpWPoint As String
        Dim Locations(25) As String
        Dim valueext As String
        Dim posx As Object
        Dim posy As Object
        Dim pos As Long
        Dim mapvalue As List(Of String)
        Dim imagePath As String, pathImage As Object
        Dim tmpbmp As System.Drawing.Bitmap
        Dim imagery As JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType
        Dim counter As Integer = 0
        Try
            Dim confidence

            ' A point rejected by ChkWpoint is cleared. Text shorter than 5 characters is sent
            ' through FormatZip, except when City is numeric, because then City holds a longitude
            ' and WPoint holds a latitude.
            If ChkWpoint(WPoint) = False Then
                WPoint = ""
            End If
            If Len(WPoint) < 5 And IsNumeric(City) = False Then
                WPoint = FormatZip(WPoint)
            End If

            ' Takes the coordinate route when there are no address parts, or when WPoint and City
            ' are both numeric and State and Zip are empty. For example, WPoint "40.7" and City
            ' "-74.0" give str "40.7 | -74.0".
            If (City = "" And State = "" And Zip = "") Or _
                (IsNumeric(WPoint) And IsNumeric(City) And State = "" And Zip = "") Then
                'lookup by coordinates

                If City <> "" Then
                    str = WPoint & " | " & City
                Else
                    str = WPoint
                End If

                ' Splits at the first "|". For "40.7 | -74.0", pos is 6, posx is "40.7" and posy
                ' is "-74.0", which gives tmpWPoint "40.7,-74.0" and valid = 1. Unlike the pushpin
                ' version, no latitude/longitude range check is made here.
                pos = InStr(1, str, "|")

                tmpWPoint = str
                If pos > 0 Then

                    posx = Trim(Left(str, pos - 1))
                    posy = Trim(Right(str, Len(str) - pos))

                    If IsNumeric(posx) And IsNumeric(posy) Then

                        posx = CType(posx, Double)
                        posy = CType(posy, Double)
                        tmpWPoint = posx & "," & posy
                        valid = 1
                    Else
                        ' If either part is not numeric, the original WPoint text is used without
                        ' City and is sent to the text lookup below.
                        tmpWPoint = WPoint
                    End If
                Else
                    tmpWPoint = WPoint
                End If
            Else

                If Len(Zip) < 5 And Zip <> "" Then
                    Zip = FormatZip(Zip)
                End If
                ' Joins the address parts into one query, e.g. "1 Main St, Springfield, IL, 62701
                ' US". Zips shorter than 5 characters are first passed through FormatZip.
                tmpWPoint = WPoint & ", " & City & ", " & State & ", " & Zip & " " & Country
            End If

            ' Only text lookups (valid = 0) are checked. A result other than "High" or "Medium"
            ' shows a message and leaves without inserting anything.
            If valid = 0 Then

                confidence = CheckLocateBing(10, tmpWPoint, "", "", "", "", 1)
                If confidence <> "High" And confidence <> "Medium" Then
                    MsgBox("Location Not Found!", MsgBoxStyle.Information, "Insert Location Map Bing")
                    System.Windows.Forms.Application.DoEvents()
                    Exit Function
                End If
            End If

            ' MapStyle values 0 to 4 select an imagery set. Any other value falls back to
            ' CanvasDark.
            Select Case UDF.MapStyle
                Case 0
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.Road
                Case 1
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.Aerial
                Case 2
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.AerialWithLabels
                Case 3
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.CanvasLight
                Case 4
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.CanvasDark
                Case Else
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.CanvasDark
            End Select

            ' Coordinates are used as both the map centre and the pin. For text, the mode 3 lookup
            ' result has "|" replaced by "," so it matches the "lat,lon" form built above.
            If valid = 1 Then

                Locations(0) = tmpWPoint & ";;A"
                Cmap = tmpWPoint
            Else

                Dim mapvaluesub As String = CheckLocateBing(3, tmpWPoint, "", "", "", "", 1)
                Cmap = Replace(mapvaluesub, "|", ",")
                Locations(0) = Cmap & ";;A"
            End If
            counter = 1

            ' Shrinks Locations from 26 slots to 1, so only the filled entry is passed to the map
            ' call.
            ReDim Preserve Locations(counter - 1)

            ' Maps the MapSize index to a "width,height" string. Values outside 0 to 8 fall back
            ' to "400,400".
            Dim mapSizeValue As String = "400,400"
            Select Case UDF.MapSize
                Case 0
                    mapSizeValue = "300,300"
                Case 1
                    mapSizeValue = "350,350"
                Case 2
                    mapSizeValue = "400,400"
                Case 3
                    mapSizeValue = "500,500"
                Case 4
                    mapSizeValue = "700,700"
                Case 5
                    mapSizeValue = "1000,1000"
                Case 6
                    mapSizeValue = "1200,1200"
                Case 7
                    mapSizeValue = "1500,1500"
                Case 8
                    mapSizeValue = "2000,1500"
                Case Else
                    mapSizeValue = "400,400"
            End Select

            ' Requests the image with zoom 12 around Cmap, with Locations supplying the pins.
            tmpbmp = UserSession.BingMaps _
                .GetLocationGraphic(imagery, Cmap, 12, mapSizeValue, False, Locations).MapImage

            Dim tmpFolder As String = IO.Path.GetTempPath
            ' The file name is fixed, so each call overwrites the previous image.
            imagePath = tmpFolder & "ZalvaRaLocateBing.bmp"

            tmpbmp.Save(imagePath, System.Drawing.Imaging.ImageFormat.Bmp)

            ' Width and height of -1 make AddPicture keep the image's own size. LinkToFile False
            ' with SaveWithDocument True embeds a copy, so later overwrites of the temp file do
            ' not change it.
            Const OriginalSize As Int32 = -1
            pathImage = objExcel.ActiveSheet.Shapes.AddPicture _
                (imagePath, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, OriginalSize, OriginalSize)

            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Insert Location Map Bing")
        Finally
            ' Finally also runs after the early exits, when tmpbmp is still Nothing, hence the
            ' check.
            If tmpbmp IsNot Nothing Then tmpbmp.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Places numbered pins for several points. WPoints is enumerated item by item, either as cells
    ''' with a Value or as plain strings. Any failed lookup aborts the whole map.
    ''' </summary>
    Public Shared Function InsertPushPinMapBing(ByRef objExcel As Excel.Application,
                                                ByVal WPoints As Object)
        Dim Cmap As String
        Dim sLocx As Object
        Dim sLocy As Object
        Dim ExcelFile As String
        Dim boo As Boolean
        Dim lstRowIdx As Object
        Dim lstRow As Integer
        Dim valid As Boolean
        Dim str As String
        Dim tmpWPoint As String
        Dim i As Integer
        Dim ZZz As Object, shape As Object
        Dim Locations(100) As String
        Dim SELECTEXCELFILE As String
        Dim valueext As String
        Dim Zips As String
        Dim Adresses As String
        Dim NameCol As String
        Dim DescCol As String
        Dim posx As Object
        Dim posy As Object
        Dim pos As Object
        Dim mapvalue As List(Of String)
        Dim imagePath As String, pathImage As Object
        Dim tmpbmp As System.Drawing.Bitmap
        Dim imagery As JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType
        Dim counter As Integer = 0

        Try
            Dim ii As Integer = 0
            Dim confidence

            ' Counts the items before any lookup, so a selection of more than 100 is refused at
            ' once. Locations has 101 slots (0 to 100).
            For Each WPoint In WPoints
                ii += 1
            Next
            If ii > 100 Then
                MsgBox("Only 100 locations can be added to a map.",
                       MsgBoxStyle.Information, "Insert Location Map Bing")
                System.Windows.Forms.Application.DoEvents()
                Exit Function
            End If

            Dim val As String
            For Each WPoint In WPoints
                ' Cells are read through their late-bound Value. If that fails, the item itself is
                ' trimmed as a string.
                Try
                    val = Trim(WPoint.value)
                Catch
                    val = Trim(WPoint)
                End Try

                If ChkWpoint(val) = False Then
                    val = ""
                End If
                If val <> "" Then
                    ' Values shorter than 5 characters are passed through FormatZip.
                    If Len(val) < 5 Then
                        val = FormatZip(val)
                    End If

                    valid = False
                    pos = InStr(1, val, "|")
                    If pos > 0 Then

                        posx = Trim(Left(val, pos - 1))
                        posy = Trim(Right(val, Len(val) - pos))

                        If IsNumeric(posx) And IsNumeric(posy) Then

                            posx = CType(posx, Double)
                            posy = CType(posy, Double)
                            ' posx is treated as a latitude (-90 to 90) and posy as a longitude
                            ' (-180 to 180). For example, "95|10" fails the check and goes to the
                            ' text lookup as "95|10".
                            If posx < -90 Or posx > 90 Or posy < -180 Or posy > 180 Then
                                valid = False
                            Else
                                valid = True
                            End If
                        Else
                            valid = False
                        End If
                    End If
                Else
                    valid = False
                End If

                If Not valid Then
                    tmpWPoint = val
                Else
                    tmpWPoint = posx & "," & posy
                End If

                If tmpWPoint.IsNullOrEmpty Then
                End If

                ' The LocateAmbBing registry value defaults to 1 when empty. With 1, "Medium"
                ' confidence is accepted and the lookups get 1 as the last argument. Otherwise
                ' only "High" passes and the last argument is 0.
                Dim locateAmbiguous As String = RegistryHelper.GetValue("LocateAmbBing")
                If locateAmbiguous = "" Then
                    locateAmbiguous = 1
                End If

                ' One point that fails the check ends the function, so no picture is inserted even
                ' if other points resolved.
                If Not valid And tmpWPoint <> "" Then
                    If locateAmbiguous = 1 Then
                        confidence = CheckLocateBing(10, tmpWPoint, "", "", "", "", 1)
                        If confidence <> "High" And confidence <> "Medium" Then
                            MsgBox("Location Not Found! (" & tmpWPoint & ")",
                                   MsgBoxStyle.Information,
                                   "Insert Location Map Bing")
                            System.Windows.Forms.Application.DoEvents()
                            Exit Function
                        End If
                    Else
                        confidence = CheckLocateBing(10, tmpWPoint, "", "", "", "", 0)
                        If confidence <> "High" Then
                            MsgBox("Location Not Found! (" & tmpWPoint & ")",
                                   MsgBoxStyle.Information,
                                   "Insert Location Map Bing")
                            System.Windows.Forms.Application.DoEvents()
                            Exit Function

                        End If

                    End If
                End If

                ' Pins are labelled i + 1 and i advances only for non-empty points. Blank cells
                ' are skipped without using a slot, so labels run 1, 2, 3 over the filled entries.
                If valid Then
                    Locations(i) = tmpWPoint & ";;" & (i + 1)
                    If i = 0 Then Cmap = tmpWPoint
                Else
                    If tmpWPoint <> "" Then
                        Dim mapvaluesub As String
                        If locateAmbiguous = 1 Then
                            mapvaluesub = CheckLocateBing(3, tmpWPoint, "", "", "", "", 1)
                        Else
                            mapvaluesub = CheckLocateBing(3, tmpWPoint, "", "", "", "", 0)
                        End If
                        mapvaluesub = Replace(mapvaluesub, "|", ",")
                        If i = 0 Then Cmap = mapvaluesub
                        Locations(i) = mapvaluesub & ";;" & (i + 1)
                    End If
                End If


                If tmpWPoint <> "" Then i = i + 1
                ' Cmap is reset after every item, so it is empty when passed to GetLocationGraphic
                ' below.
                Cmap = ""
            Next
            ' Trims the array to the i filled entries. When every item was blank, i is 0 and the
            ' bound -1 gives an empty array.
            ReDim Preserve Locations(i - 1)

            ' Same style mapping as the single-location map: 0 to 4 select an imagery set, other
            ' values fall back to CanvasDark.
            Select Case UDF.MapStyle
                Case 0
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.Road
                Case 1
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.Aerial
                Case 2
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.AerialWithLabels
                Case 3
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.CanvasLight
                Case 4
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.CanvasDark
                Case Else
                    imagery = JALRAREN.Data.Entities.ZipStream.BingMaps.Enums.ImagerySetType.CanvasDark
            End Select

            Dim mapSizeValue As String = "400,400"
            ' Same size table as the single-location map, with "400,400" as the fallback.
            Select Case UDF.MapSize
                Case 0
                    mapSizeValue = "300,300"
                Case 1
                    mapSizeValue = "350,350"
                Case 2
                    mapSizeValue = "400,400"
                Case 3
                    mapSizeValue = "500,500"
                Case 4
                    mapSizeValue = "700,700"
                Case 5
                    mapSizeValue = "1000,1000"
                Case 6
                    mapSizeValue = "1200,1200"
                Case 7
                    mapSizeValue = "1500,1500"
                Case 8
                    mapSizeValue = "2000,1500"
                Case Else
                    mapSizeValue = "400,400"
            End Select

            tmpbmp = UserSession.BingMaps _
                .GetLocationGraphic(imagery, Cmap, 12, mapSizeValue, False, Locations).MapImage

            Dim tmpFolder As String = IO.Path.GetTempPath

            ' Uses a different fixed name from the single-location map, so the two do not
            ' overwrite each other's file.
            imagePath = tmpFolder & "ZalvaRaPushPinBing.bmp"


            tmpbmp.Save(imagePath, System.Drawing.Imaging.ImageFormat.Bmp)

            Const OriginalSize As Int32 = -1
            pathImage = objExcel.ActiveSheet.Shapes.AddPicture _
                (imagePath, False, True, objExcel.ActiveCell.Left, objExcel.ActiveCell.Top, OriginalSize, OriginalSize)

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' The exception message is shown and the function returns Nothing. The bitmap is still
            ' disposed in Finally.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Insert Location Map Bing")
            Exit Function
        Finally
            If tmpbmp IsNot Nothing Then tmpbmp.Dispose()
        End Try

    End Function

End Class
