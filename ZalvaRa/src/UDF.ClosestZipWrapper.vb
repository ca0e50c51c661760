Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports CountryData
Imports ZalvaRa.ZipStreamData
Imports JALRAREN.ZipStream.AccountManager.License
Imports FindZip.Web_Services
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.Common
Imports Microsoft.Office.Core

Partial Public Class UDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

#Region "Closest Zip"
    ''' <summary>
    ''' High performance Closest Zip in Miles, Kilometers, Nautical Miles, by Address, City, or State 
    ''' </summary>
    ''' <param name="TargetZipIn">Zip Code to compare against.</param>
    ''' <param name="Output">Choose desired output format:
    '''    0=FullAddress/City/State/Zip; 
    '''    1=Miles; 
    '''    2=Kilometers; 
    '''    3=Nautical Miles;
    '''    4=Address; 
    '''    5=City; 
    '''    6=State; 
    '''    7=Zip; 
    '''    8=Distance and FullAddress/City/State/Zip;
    '''    9=Distance in Miles and Address;
    '''   10=Distance in Kilometers and Address;
    '''   11=Distance in Nautical Miles and Address
    ''' </param>
    ''' <param name="Zips">Worksheet range or array of multiple Zips to compare against Target.  If Zips contains Source, then Source duplicate will be ignored.
    ''' If Zips contains a column with Addresses, Cities, States, Countries, and Zips, then Output will be specified address, e.g. 0=FullAddress/City/State/Zip and 1 thru 11=FullAddress</param>
    ''' <returns>Several Options.  If Source=Zips, then zero distance and Source looping is ignored, i.e. first occurence is returned.</returns>
    Public Function JALRARENClosestZipWrapper(TargetZipIn As Object, Output As Integer, ParamArray Zips() As Object) As Object
        Dim Unit As String
        Dim FirstValue As Object = Nothing, SecondValue As Object = Nothing, CurrentValue As Object
        Dim SecondAddress As Object = Nothing, FirstAddress As Object = Nothing
        Dim ThirdValue As Object = Nothing, ThirdAddress As Object = Nothing
        Dim ArrayItem As Object
        Dim ArrayItemText As String
        Dim TargetZip As String = RangeCheck(TargetZipIn)
        If TargetZip = "" Then Return "Target Zip Field Can Not Be Blank"
        ' DataProvided is loaded only when it is still Nothing, normally on the first call.
        If DataProvided = Nothing Then SetLicense()
        Select Case DataProvided
            Case "Trial Period Has Ended" : Return "Trial Period Has Ended.  Please register JALRAREN ZipStream."
            Case "Basic ZipCode Data FindZip", "Basic ZipCode Data MapPoint", "Basic ZipCode Data Free", "Premium Data Express", "Premium Data Population" : Return "This feature is not included with the version you purchased.  Please upgrade."
        End Select
        Dim ClosestZip As Object = Nothing
        Dim ClosestZipString As String = ""
        ' Only a single-argument call gets a cache key: the target, the output code and the
        ' range address, or a literal zip's own value, joined by "|".
        If UBound(Zips) = 0 Then
            ClosestZipString = TargetZip + "|" + Output.ToString + "|" + If(TypeOf Zips(0) Is Excel.Range, Zips(0).Address, CStr(Zips(0)))
        End If
        ' Multi-argument calls skip the cache lookup, so every one of them counts toward the demo
        ' limit.
        If UBound(Zips) > 0 Then
            If IsRegistered = False Then
                ClosestZip_cnt = ClosestZip_cnt + 1
                ' The count rises before any distance is computed, so calls that later fail or
                ' find no valid zip still use up the allowance.
                If ClosestZip_cnt > ClosestZipDemoLimit Then Return String.Format("Demo Limited to {0} ClosestZip Calculations. No Limit in Registered Version.", ClosestZipDemoLimit)
            End If
        Else
            If IsRegistered = False Then
                ' A cache hit returns before the counter is incremented, so recalculating an
                ' unchanged cell does not use up demo calls.
                If ClosestZipCacheDemo.Contains(ClosestZipString) Then ClosestZip = ClosestZipCacheDemo.Item(ClosestZipString)
                If ClosestZip IsNot Nothing Then Return ClosestZip.ClosestZipOutput
                ClosestZip_cnt = ClosestZip_cnt + 1
                If ClosestZip_cnt > ClosestZipDemoLimit Then Return String.Format("Demo Limited to {0} ClosestZip Calculations. No Limit in Registered Version.", ClosestZipDemoLimit)
            End If
        End If

        Try 'compute distances
            ' Outputs 0, 4, 8 and any value outside 1-11 leave Unit as Nothing when it is passed
            ' to JALRARENDistance2.
            Select Case Output
                Case 1, 5, 9 : Unit = "M"
                Case 2, 6, 10 : Unit = "KM"
                Case 3, 7, 11 : Unit = "NM"
            End Select
            ' Each argument is either a Range, walked cell by cell, or a single value converted
            ' with CStr.
            For Each ZipItem In Zips
                If TypeOf ZipItem Is Excel.Range Then 'selected Zip Code Range may contain mixture of Zip Codes and Text
                    For Each ZipCell In ZipItem
                        ' Text is the cell's displayed value, so the number format decides what is
                        ' looked up. For example, a zip shown with leading zeros keeps them.
                        ArrayItemText = ZipCell.Text
                        CurrentValue = JALRARENDistance2(TargetZip, ArrayItemText, Unit)
                        ' Three ranked slots are kept, nearest first, so FirstValue <=
                        ' SecondValue <= ThirdValue whenever they are set. FirstAddress,
                        ' SecondAddress and ThirdAddress follow their values. For example,
                        ' distances 5, 2, 8, 1 end as 1, 2, 5.
                        If FirstValue Is Nothing Then
                            ' Only numeric distances become candidates. Anything else returned by
                            ' JALRARENDistance2 is skipped.
                            If IsNumeric(CurrentValue) Then
                                FirstValue = CurrentValue
                                FirstAddress = ZipCell.Text
                            End If
                        Else
                            If IsNumeric(CurrentValue) Then
                                ' A new nearest value pushes the old nearest down one slot, even
                                ' when it ties with SecondValue, which then moves to third.
                                If CurrentValue < FirstValue Then
                                    If SecondValue Is Nothing Then
                                        SecondValue = FirstValue
                                        SecondAddress = FirstAddress
                                    Else
                                        If FirstValue <= SecondValue Then
                                            If ThirdValue Is Nothing Then
                                                ThirdValue = SecondValue
                                                ThirdAddress = SecondAddress
                                            Else
                                                If SecondValue < ThirdValue Then
                                                    ThirdValue = SecondValue
                                                    ThirdAddress = SecondAddress
                                                End If
                                            End If
                                            SecondValue = FirstValue
                                            SecondAddress = FirstAddress
                                        End If
                                    End If
                                    FirstValue = CurrentValue
                                    FirstAddress = ZipCell.Text
                                Else
                                    ' A distance equal to the nearest lands here, so a repeated
                                    ' distance fills the second slot.
                                    If SecondValue Is Nothing Then
                                        SecondValue = CurrentValue
                                        SecondAddress = ZipCell.Text
                                    Else
                                        If CurrentValue < SecondValue Then
                                            ' SecondValue is never above ThirdValue, so it can
                                            ' move down without a comparison.
                                            ThirdValue = SecondValue
                                            ThirdAddress = SecondAddress
                                            SecondValue = CurrentValue
                                            SecondAddress = ZipCell.Text
                                        Else
                                            If ThirdValue Is Nothing Then
                                                ThirdValue = CurrentValue
                                                ThirdAddress = ZipCell.Text
                                            Else
                                                If CurrentValue < ThirdValue Then
                                                    ThirdValue = CurrentValue
                                                    ThirdAddress = ZipCell.Text
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else 'it is a Zip Code Array
                    ArrayItem = ZipItem
                    ArrayItemText = CStr(ArrayItem)
                    CurrentValue = JALRARENDistance2(TargetZip, ArrayItemText, Unit)
                    If FirstValue Is Nothing Then
                        If IsNumeric(CurrentValue) Then 'don't include non-Zips
                            FirstValue = CurrentValue
                            FirstAddress = ArrayItem
                        End If
                    Else
                        If IsNumeric(CurrentValue) Then
                            If CurrentValue < FirstValue Then
                                If SecondValue Is Nothing Then
                                    SecondValue = FirstValue
                                    SecondAddress = FirstAddress
                                Else
                                    If FirstValue <= SecondValue Then
                                        If ThirdValue Is Nothing Then
                                            ThirdValue = SecondValue
                                            ThirdAddress = SecondAddress
                                        Else
                                            If SecondValue < ThirdValue Then
                                                ThirdValue = SecondValue
                                                ThirdAddress = SecondAddress
                                            End If
                                        End If
                                        SecondValue = FirstValue
                                        SecondAddress = FirstAddress
                                    End If
                                End If
                                FirstValue = CurrentValue
                                FirstAddress = ArrayItem
                            Else
                                If SecondValue Is Nothing Then
                                    SecondValue = CurrentValue
                                    SecondAddress = ArrayItem
                                Else
                                    If CurrentValue < SecondValue Then
                                        ThirdValue = SecondValue
                                        ThirdAddress = SecondAddress
                                        SecondValue = CurrentValue
                                        SecondAddress = ArrayItem
                                    Else
                                        If ThirdValue Is Nothing Then
                                            ThirdValue = CurrentValue
                                            ThirdAddress = ArrayItem
                                        Else
                                            If CurrentValue < ThirdValue Then
                                                ThirdValue = CurrentValue
                                                ThirdAddress = ArrayItem
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next ZipItem
            ' No item produced a numeric distance.
            If FirstValue Is Nothing Then Return "Error - Invalid Zip Codes"
            Dim Result As Object
            ' Outputs 0 and 1-3 give the nearest address or distance, 4 and 5-7 the second
            ' nearest, and 8 and 9-11 the third. If fewer valid zips were found than the slot
            ' needs, the result is Nothing.
            Select Case Output
                Case 0 : Result = FirstAddress 'full address will be in single column
                Case 1, 2, 3 : Result = FirstValue
                Case 4 : Result = SecondAddress
                Case 5, 6, 7 : Result = SecondValue
                Case 8 : Result = ThirdAddress
                Case 9, 10, 11 : Result = ThirdValue
                Case Else : Result = FirstAddress 'full address will be in single column
            End Select
            If IsRegistered = False Then
                ClosestZip = New clsZipCode
                ClosestZip.UniqueZip = TargetZip 'no lat/lng held in cache
                ClosestZip.ClosestZipOutput = Result
                Try
                    ' Collection.Add throws on an existing key, so any old entry is removed first.
                    ' Remove throws when the key is absent, and that is ignored.
                    ClosestZipCacheDemo.Remove(ClosestZipString)
                Catch ex As Exception
                End Try
                ClosestZipCacheDemo.Add(ClosestZip, ClosestZipString)
                ClosestZip = Nothing
            End If
            ' Processes pending Windows messages before the value goes back to Excel.
            System.Windows.Forms.Application.DoEvents()
            Return Result
        Catch ex As Exception
            ' Failures are returned as the cell's text, prefixed with the function name, rather
            ' than thrown.
            Return String.Format("ZalvaRa.ClosestZipWrapper: {0}", ex.Message)
        End Try
    End Function
#End Region 'Closest Zip

End Class
