' Shared helpers for spreadsheet automation and postal-code mapping. They turn cell references and
' column numbers into A1 form, normalise postal codes using the database's international setting
' or US and Canadian shapes, sort a two-dimensional array by one chosen row, and measure
' great-circle distance between coordinates. distance relies on DecimalSeparator, deg2rad and
' rad2deg, and returns the text "N/A" instead of throwing when input cannot be converted.
' FormatZip reads UserSession.DatabaseSettings, so those settings must be loaded before it is
' called.
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Data.Entities.ZipStream

Partial Public Class Common

    Public Const BlankField As String = "- - -"

    Public Shared BlockMapStyle As Boolean
    ''' <summary>
    ''' Miles-to-kilometres factor, applied by distance when the unit is "KM".
    ''' </summary>
    Public Const KM As Double = 1.609344
    Public Shared InsertMapTop As Double
    Public Shared InsertMapLeft As Double
    Public Shared ZipArray(1000000, 2) As Object
    Public Shared RadiusArray(1, 1000) As Object
    Public Shared ZipcodeCoordinates As DataTable = Nothing


    ''' <summary>
    ''' objApp is late-bound and must expose ConvertFormula and Range. Text starting with "R" with a
    ''' "C" somewhere in positions 3 to 10 is treated as R1C1 style and converted to A1 (style 2 to
    ''' 1) first. For example, "R12C3" resolves to the address of column C, row 12; anything else
    ''' goes straight to Range.
    ''' </summary>
    Public Shared Function RefAddress_chk(ByRef objApp As Object, ByVal reference As String) As String
        Dim ReturnString As String = ""
        With objApp
            If Mid(reference, 1, 1) = "R" Then
                If Mid(reference, 3, 1) = "C" Or Mid(reference, 4, 1) = "C" Or Mid(reference, 5, 1) = "C" Or Mid(reference, 6, 1) = "C" Or Mid(reference, 7, 1) = "C" Or Mid(reference, 8, 1) = "C" Or Mid(reference, 9, 1) = "C" Or Mid(reference, 10, 1) = "C" Then
                    ReturnString = objApp.ConvertFormula(Formula:=reference, fromReferenceStyle:=2, toReferenceStyle:=1)
                    ReturnString = .Range(ReturnString).Address
                Else
                    ReturnString = .Range(reference).Address
                End If
            Else
                ReturnString = .Range(reference).Address
            End If
        End With
        Return ReturnString
    End Function

    ''' <summary>
    ''' Numbers above 26 get two letters: the first from Int((n-1)/26) and the second from (n-1) Mod
    ''' 26. For example, 28 gives 1 → "A" and 1 → "B", so "AB"; 702 gives "ZZ".
    ''' </summary>
    Public Shared Function ColumnLetter(ByVal ColumnNumber As Integer) As String
        If ColumnNumber > 26 Then
            ColumnLetter = Chr(Int((ColumnNumber - 1) / 26) + 64) & Chr(((ColumnNumber - 1) Mod 26) + 65)
        Else
            ColumnLetter = Chr(ColumnNumber + 64)
        End If
    End Function

    Public Shared Function FormatZip(ByVal ZipCode1 As String) As String
        ' The first setting flagged international decides the format, and when one exists the US
        ' and Canadian handling below is skipped entirely.
        Dim InternationalSetting As DatabaseSetting = UserSession.DatabaseSettings.Where(Function(m) m.IsInternational).FirstOrDefault()
        If InternationalSetting IsNot Nothing Then
            ' THE DATABASE SUPPORTS NON US POSTAL CODES
            Dim PostalCodeFormat As String = InternationalSetting.PostalCodeFormat
            ' A numeric format is read as a fixed length: the code is cut to that length and then
            ' left-padded with zeros. For example, format "4" turns "123" into "0123"; a
            ' non-numeric format returns the input unchanged.
            If IsNumeric(PostalCodeFormat) Then
                ZipCode1 = Microsoft.VisualBasic.Left(ZipCode1, CType(PostalCodeFormat, Integer))
                ZipCode1 = ZipCode1.PadLeft(CType(PostalCodeFormat, Integer), "0"c)
                Return ZipCode1
            Else
                Return ZipCode1
            End If
        End If
        ' Check for Zip-4 formats and strip if present.
        Dim intCheckZipFour As Long = Microsoft.VisualBasic.InStr(ZipCode1, "-")
        ' Drops the plus-four part, so "12345-6789" becomes "12345".
        If intCheckZipFour >= 1 Then
            ZipCode1 = Microsoft.VisualBasic.Left(ZipCode1, intCheckZipFour - 1)
        End If
        If IsNumeric(ZipCode1) Then
            'us zip
            ZipCode1 = Microsoft.VisualBasic.Left(ZipCode1, 5)
            ' Pads short codes with leading zeros, so "501" becomes "00501".
            Return Microsoft.VisualBasic.Left("00000", 5 - Microsoft.VisualBasic.Len(ZipCode1)) + ZipCode1
        Else
            'canadian
            If Mid(ZipCode1, 4, 1) <> " " Then
                Return Microsoft.VisualBasic.Left(ZipCode1, 3) & " " & Mid(ZipCode1, 4, 3)
            Else
                Return Microsoft.VisualBasic.Left(ZipCode1, 7)
            End If
        End If
    End Function

    Public Shared Function DecimalSeparator() As String
        ' Formats 0.5 under the current culture and takes its second character, which is "." or
        ' ",".
        Return Mid(CStr(0.5), 2, 1)
    End Function

    ''' <summary>
    ''' SortArray holds fields in the first dimension and records in the second. Columns First..Last
    ''' are sorted in place by row PrimeSort, and whole records are swapped so their fields stay
    ''' together. The function itself never assigns a return value.
    ''' </summary>
    Public Shared Function QuickSort(ByRef SortArray As Object, ByVal First As Long, ByVal Last As Long, ByVal PrimeSort As Integer, ByVal Ascending As Boolean) As Object
        Dim swapColumn(0 To UBound(SortArray)) As Object, i As Long, j As Long, x As Long
        Dim varMidPt As Object

        i = First                           ' set up looping variables
        j = Last ' to starting values
        ' The midpoint index is a Double that is rounded on use. For example, First 0 and Last 5
        ' give 2.5, which rounds to 2.
        varMidPt = SortArray(PrimeSort, (First + Last) / 2)  ' get value of the middle element

        Do                                  ' split the array in to two parts
            If Ascending Then
                While (SortArray(PrimeSort, i) < varMidPt)
                    i = i + 1
                End While
                While (SortArray(PrimeSort, j) > varMidPt)
                    j = j - 1
                End While
            Else
                While (SortArray(PrimeSort, i) > varMidPt)
                    i = i + 1
                End While
                While (SortArray(PrimeSort, j) < varMidPt)
                    j = j - 1
                End While
            End If
            ' Moving both pointers after each swap guarantees progress, and the loop ends once
            ' they cross, leaving First..j and i..Last to recurse on.
            If (i <= j) Then
                For x = LBound(SortArray, 1) To UBound(SortArray, 1)
                    swapColumn(x) = SortArray(x, i)     ' Swap elements around
                Next
                For x = LBound(SortArray, 1) To UBound(SortArray, 1)
                    SortArray(x, i) = SortArray(x, j)
                Next
                For x = LBound(SortArray, 1) To UBound(SortArray, 1)
                    SortArray(x, j) = swapColumn(x)
                Next
                i = i + 1
                j = j - 1
            End If

        Loop Until (i > j)
        ' Quicksort the two halves
        If First < j Then QuickSort(SortArray, First, j, PrimeSort, Ascending)
        If i < Last Then QuickSort(SortArray, i, Last, PrimeSort, Ascending)
    End Function

    ''' <summary>
    ''' Uses the spherical law of cosines: the arc in degrees times 60 gives nautical miles, and
    ''' times 1.1515 gives statute miles. One degree is about 69.09 miles, or 111.19 km with "KM";
    ''' "NM" scales by 0.8684, and any other unit returns miles.
    ''' </summary>
    Public Shared Function distance(ByVal Lat1, ByVal Lon1, ByVal Lat2, ByVal Lon2, ByVal Unit) As Object
        Dim unitName As Object
        Dim theta As Object
        Dim dist As Object
        Try
            ' Identical points return 0 at once, before Acos sees a value that rounding could push
            ' past 1.
            If Lat1 = Lat2 And Lon1 = Lon2 Then
                distance = 0
                Exit Function
            End If
            ' On comma-decimal cultures, dot-formatted inputs are rewritten so that CDbl parses
            ' them correctly; both branches then compute the same formula.
            If DecimalSeparator() = "," Then
                Lat1 = Replace(Lat1, ".", ",")
                Lon1 = Replace(Lon1, ".", ",")
                Lat2 = Replace(Lat2, ".", ",")
                Lon2 = Replace(Lon2, ".", ",")
                theta = CDbl(Lon1) - CDbl(Lon2)
                dist = Math.Sin(deg2rad(Lat1)) * Math.Sin(deg2rad(Lat2)) + Math.Cos(deg2rad(Lat1)) * Math.Cos(deg2rad(Lat2)) * Math.Cos(deg2rad(theta))
                dist = Math.Acos(dist)
                dist = rad2deg(dist)
                dist = dist * 60 * 1.1515
                unitName = UCase(Unit)
                If unitName = "KM" Then
                    dist = dist * KM
                ElseIf unitName = "NM" Then
                    dist = dist * 0.8684
                End If
                distance = dist
                Exit Function
            Else
                theta = CDbl(Lon1) - CDbl(Lon2)
                dist = Math.Sin(deg2rad(Lat1)) * Math.Sin(deg2rad(Lat2)) + Math.Cos(deg2rad(Lat1)) * Math.Cos(deg2rad(Lat2)) * Math.Cos(deg2rad(theta))
                dist = Math.Acos(dist)
                dist = rad2deg(dist)
                dist = dist * 60 * 1.1515
                Select Case UCase(Unit)
                    Case "KM"
                        dist = dist * KM
                    Case "NM"
                        dist = dist * 0.8684
                End Select
                distance = dist
            End If
        Catch ex As Exception
            ' Any conversion failure, including an "N/A" passed back from deg2rad, makes the
            ' result the string "N/A" rather than a Double.
            dist = "N/A"
            distance = dist
        End Try
    End Function

    Public Shared Function deg2rad(ByVal deg As Object) As Object
        Try
            ' Non-numeric input yields the string "N/A" instead of throwing; distance then fails
            ' on that string and reports "N/A" itself.
            deg2rad = CDbl((deg * Math.PI) / 180)
        Catch ex As Exception
            deg2rad = "N/A"
        End Try
    End Function

    Public Shared Function rad2deg(ByVal rad As Object) As Object
        Try
            rad2deg = CDbl((rad * 180) / Math.PI)
        Catch ex As Exception
            rad2deg = "N/A"
        End Try
    End Function


End Class
