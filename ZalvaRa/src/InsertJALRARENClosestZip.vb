' A Windows Forms dialog that builds a JALRARENClosestZip worksheet formula from a target zip or
' cell, an output choice and a list range, and writes it into Excel's active cell. The constructor
' checks the session's database settings to pick US or postal-code wording, fills the output combo
' and restores the last choice from the registry. OK runs GetData, which validates both inputs
' with TestAddress, maps the combo text to a numeric code, writes the formula and closes. On any
' validation failure the form stays open with focus on the field to correct.
Option Strict Off
Imports Excel = Microsoft.Office.Interop.Excel

Public Class InsertJALRARENClosestZip
    Private _objApp As Excel._Application
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
    Private _cancelled As Boolean
    Private _FeedName As String
    ''' <summary>
    ''' Set once in the constructor when any database setting is international. Combined with
    ''' Canada_flg, it chooses postal-code wording in labels, combo items and messages.
    ''' </summary>
    Private isInternational As Boolean = False
#Region " Class Properties "
    Public Property SelectedDataFeed() As JALRAREN.Data.Entities.ZipStream.DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As JALRAREN.Data.Entities.ZipStream.DataFeed)
            _dataFeed = value
        End Set
    End Property

    Public Property Cancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property
    Public Property FeedName() As String
        Get
            Return _FeedName
        End Get
        Set(ByVal value As String)
            _FeedName = value
        End Set
    End Property
#End Region
#Region " Event Handlers "
    ''' <summary>
    ''' The form closes only when GetData succeeds. Validation failures and exceptions leave it
    ''' open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#End Region
#Region " Private Functions "
    ''' <summary>
    ''' Checks run in a fixed order: target empty, then list empty, then list must resolve as a
    ''' range. The registry is saved only after all three pass, so a rejected attempt never changes
    ''' the stored choice.
    ''' </summary>
    Private Sub GetData()
        Dim outputCode As Integer
        Dim targetQuote, listQuote As String

        Dim formula As String = String.Empty

        Try
            Me.Cursor = Cursors.WaitCursor

            ' Each argument starts wrapped in double quotes so that typed text goes into the
            ' formula as a string literal. The quotes are dropped when Excel resolves the text as
            ' a range, so the argument is passed as a reference. For example, target B2 with list
            ' Zips and miles gives =JALRARENClosestZip(B2,1,Zips).
            targetQuote = Chr(34)
            listQuote = Chr(34)

            If txtZipCode1.Text = "" Then
                If Canada_flg Or isInternational = True Then
                    MsgBox("You must enter a target Zip (Postal Code) in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                Else
                    MsgBox("You must enter a target zip code in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                End If
                txtZipCode1.Focus()
                Exit Sub
            ElseIf txtZipCode2.Text = "" Then
                If Canada_flg Or isInternational = True Then
                    MsgBox("You must enter the Excel range or name of your Zip (Postal Code) list in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                Else
                    MsgBox("You must enter the Excel range or name of your zip code list in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                End If
                txtZipCode2.Focus()
                Exit Sub
            End If

            ' The target may be a literal rather than a cell. A typed zip such as 90210 does not
            ' resolve, so it keeps its quotes, and with the 3rd closest zip on list A1:A50 this
            ' gives =JALRARENClosestZip("90210",8,A1:A50).
            If TestAddress(txtZipCode1.Text) Then
                targetQuote = ""
            End If

            ' Unlike the target, the list must resolve to an address or a defined name. Literal
            ' text is rejected here.
            If TestAddress(txtZipCode2.Text) Then
                listQuote = ""
            Else
                If Canada_flg Or isInternational = True Then
                    MsgBox("You must enter a valid Excel range or name of your Zip (Postal Code) list in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                Else
                    MsgBox("You must enter a valid Excel range or name of your zip code list in order to continue.", MsgBoxStyle.Exclamation, "Missing Required Data")
                End If
                txtZipCode2.Focus()
                Exit Sub
            End If

            ' Save the last selection to the Registry.
            SetValue("ClosestZip", cmbDistanceIn.SelectedIndex)

            ' Codes run in the same order as the combo items: four per rank (nearest code, miles,
            ' kilometres, nautical miles), so code = 4 × (rank − 1) + kind. For example, "2nd
            ' Distance in Kilometers" is 4 × 1 + 2 = 6. Text matching no case leaves outputCode
            ' at 0.
            Select Case cmbDistanceIn.Text
                Case "Closest Zip Code", "Closest Zip (Postal Code)"
                    outputCode = 0
                Case "Distance in Miles"
                    outputCode = 1
                Case "Distance in Kilometers"
                    outputCode = 2
                Case "Distance in Nautical Miles"
                    outputCode = 3
                Case "2nd Closest Zip Code", "2nd Closest Zip (Postal Code)"
                    outputCode = 4
                Case "2nd Distance in Miles"
                    outputCode = 5
                Case "2nd Distance in Kilometers"
                    outputCode = 6
                Case "2nd Distance in Nautical Miles"
                    outputCode = 7
                Case "3rd Closest Zip Code", "3rd Closest Zip (Postal Code)"
                    outputCode = 8
                Case "3rd Distance in Miles"
                    outputCode = 9
                Case "3rd Distance in Kilometers"
                    outputCode = 10
                Case "3rd Distance in Nautical Miles"
                    outputCode = 11
            End Select

            ' The output code is concatenated as an unquoted number, so Excel reads it as a
            ' numeric argument.
            formula = "=JALRARENClosestZip(" & targetQuote & txtZipCode1.Text & _
            targetQuote & "," & outputCode & "," & _
            listQuote & txtZipCode2.Text & listQuote & _
              ")"

            ' Assigning text that begins with "=" to a cell's Value makes Excel enter it as a
            ' formula, not as a string.
            _objApp.ActiveCell.Value = formula
            Me.Close()

        Catch ex As Exception
            ' Any failure, such as Excel refusing the formula, is shown as a message, and the form
            ' stays open. Finally restores the cursor on every path, including the early Exit Sub
            ' returns.
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Returns True when Excel can resolve the text as a range, whether it is an address like B2 or
    ''' a defined name. Range raises an error for unknown text. Under Resume Next the assignment is
    ''' then skipped, objRange stays Nothing, and the result is False.
    ''' </summary>
    Private Function TestAddress(ByVal argCell As String) As Boolean
        On Error Resume Next
        Dim objRange As Excel.Range
        objRange = _objApp.Range(argCell)
        TestAddress = Not objRange Is Nothing
        On Error GoTo 0
    End Function
#End Region

    ''' <summary>
    ''' Resume Next applies to the whole constructor, so a failing step, such as a bad registry
    ''' value, is skipped silently and the form still opens.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)
        ' This call is required by the Windows Form Designer.
        On Error Resume Next
        InitializeComponent()
        _objApp = objApp
        FeedName = JALRARENDataFeed

        ' Only whether any international setting exists matters, so FirstOrDefault is compared
        ' with Nothing.
        Dim intAccountSetting = From m In UserSession.DatabaseSettings
        Where m.IsInternational = True
        Select m

        Dim firstInternational = intAccountSetting.FirstOrDefault()

        If firstInternational IsNot Nothing Then
            isInternational = True
        End If

        If Canada_flg Or isInternational = True Then
            Label1.Text = "Zip (Postal Code)"
            Label2.Text = "List Range"
            lblInstructions.Text = "Find the nearest address in a list to a target Postal Code."
            Label4.Text = "Enter the cell reference or range name for the list of Zips (Postal Codes) to be checked for the closest to the target."
        Else
            Label1.Text = "Target Zip Code"
            Label2.Text = "Zip List Range"
            lblInstructions.Text = "Find the nearest address in a list to a target Zip Code."
            Label4.Text = "Enter the cell reference or range name for the list of zip codes to be checked for the closest to the target zip."
        End If

        ' Items are added in outputCode order: four per rank, then the next rank. Each item's
        ' SelectedIndex therefore equals its code, for example index 6 is "2nd Distance in
        ' Kilometers", and that index is what gets stored in the registry.
        With cmbDistanceIn.Items
            If Canada_flg Or isInternational = True Then
                .Add("Closest Zip (Postal Code)")
            Else
                .Add("Closest Zip Code")
            End If
            .Add("Distance in Miles")
            .Add("Distance in Kilometers")
            .Add("Distance in Nautical Miles")
            If Canada_flg Or isInternational = True Then
                .Add("2nd Closest Zip (Postal Code)")
            Else
                .Add("2nd Closest Zip Code")
            End If
            .Add("2nd Distance in Miles")
            .Add("2nd Distance in Kilometers")
            .Add("2nd Distance in Nautical Miles")
            If Canada_flg Or isInternational = True Then
                .Add("3rd Closest Zip (Postal Code)")
            Else
                .Add("3rd Closest Zip Code")
            End If
            .Add("3rd Distance in Miles")
            .Add("3rd Distance in Kilometers")
            .Add("3rd Distance in Nautical Miles")
        End With

        If Canada_flg Or isInternational = True Then
            cmbDistanceIn.SelectedValue = "Closest Zip (Postal Code)"
        Else
            cmbDistanceIn.SelectedValue = "Closest Zip Code"
        End If
        ' Get the registry value.
        If GetValue("ClosestZip") = "" Then
            ' First run: there is no stored choice yet, so 0 is stored and the closest-zip item is
            ' selected.
            SetValue("ClosestZip", 0)
            cmbDistanceIn.SelectedIndex = 0
        Else
            ' The stored text is converted to a number and then, because Option Strict is Off,
            ' implicitly to an integer index. An index outside 0–11 raises an error, which Resume
            ' Next skips, so the selection set above is kept.
            cmbDistanceIn.SelectedIndex = CSng(GetValue("ClosestZip"))
        End If
    End Sub


End Class
