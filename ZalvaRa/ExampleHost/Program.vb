Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The example host: plays Excel's part for the add-in. It makes one workbook, connects the
''' worksheet functions (UDF) and the add-in (AddinModule) the way Add-in Express would, prints
''' the ribbon and session state, then runs the commands typed on standard input:
'''   click NAME              click a ribbon, toolbar or cell-menu control (e.g. rbtnZalvaRa)
'''   select A1[:B2]          select cells
'''   set A1 TEXT             put a value, or a formula starting with =, in a cell
'''   array A1:B3 =F(...)     enter an array formula
'''   show A1:C5              print the cells of a range
'''   form                    print the open dialog's title (and a message box's text) and controls
'''   type NAME TEXT          set a control's text (check boxes and options: true/false)
'''   pick NAME INDEX         select an item of a list or combo box
'''   press NAME              click a button of the open dialog (a message box's by its text, e.g. OK)
'''   close                   close the open dialog, as its window's close box does
'''   state                   print the ribbon and session state
''' Commands are read on their own thread and run on the window thread, so a dialog that a click
''' opened can be filled in and closed by the commands that follow.
''' </summary>
Module Program
    Private ExcelApp As Excel.Application
    Private Addin As ZalvaRa.AddinModule
    Private Pump As Form

    <STAThread>
    Sub Main()
        ExcelApp = New Excel.Application()
        Dim udf As New ZalvaRa.UDF()
        ExcelApp.AddFunctionModule(udf)
        udf.ConnectToHost(ExcelApp)
        Addin = New ZalvaRa.AddinModule()
        Addin.ConnectToHost(ExcelApp)
        ShowState()

        Pump = New Form()
        Dim handle = Pump.Handle
        Dim reader As New Threading.Thread(AddressOf ReadCommands) With {.IsBackground = True}
        reader.Start()
        Application.Run()
    End Sub

    Private Sub ReadCommands()
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Dim command = line
            Pump.BeginInvoke(New MethodInvoker(Sub() Run(command)))
            line = Console.ReadLine()
        End While
        Pump.BeginInvoke(New MethodInvoker(Sub() Application.Exit()))
    End Sub

    Private Sub Run(line As String)
        Dim parts = line.Trim().Split(New Char() {" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length = 0 Then Return
        Console.WriteLine("> " & line)
        Dim sheet = ExcelApp.ActiveSheet
        Try
            Select Case parts(0).ToLower()
                Case "click"
                    If Not Addin.ClickControl(parts(1)) Then Console.WriteLine("No enabled control named " & parts(1))
                Case "select"
                    sheet.Range(parts(1)).Select()
                Case "set"
                    sheet.Range(parts(1)).Formula = If(parts.Length > 2, parts(2), "")
                Case "array"
                    sheet.Range(parts(1)).FormulaArray = parts(2)
                Case "show"
                    ShowRange(sheet.Range(parts(1)))
                Case "form"
                    ' Mono's message box draws its text itself and keeps it in this field.
                    Dim message = OpenDialog().GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    Console.WriteLine("  [{0}] {1}", OpenDialog().Text, If(message Is Nothing, "", message.GetValue(OpenDialog())))
                    For Each c As Control In AllControls(OpenDialog())
                        Console.WriteLine("  {0} ({1}): {2}", c.Name, c.GetType().Name, c.Text)
                    Next
                Case "type"
                    Dim c = FindControl(parts(1))
                    If TypeOf c Is CheckBox Then
                        CType(c, CheckBox).Checked = CBool(parts(2))
                    ElseIf TypeOf c Is RadioButton Then
                        CType(c, RadioButton).Checked = CBool(parts(2))
                    Else
                        c.Text = If(parts.Length > 2, parts(2), "")
                    End If
                Case "pick"
                    Dim c = FindControl(parts(1))
                    If TypeOf c Is ListBox Then CType(c, ListBox).SelectedIndex = CInt(parts(2)) Else CType(c, ComboBox).SelectedIndex = CInt(parts(2))
                Case "press"
                    CType(FindControl(parts(1)), Button).PerformClick()
                Case "close"
                    OpenDialog().Close()
                Case "state"
                    ShowState()
                Case Else
                    Console.WriteLine("Unknown command")
            End Select
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
        End Try
        If Not TypeOf ExcelApp.StatusBar Is Boolean Then Console.WriteLine("Status bar: " & ExcelApp.StatusBar)
        If parts(0).ToLower() <> "show" Then ShowRange(sheet.Range("A1:L40"))
    End Sub

    Private Sub ShowRange(range As Excel.Range)
        For Each cell As Excel.Range In range
            If CStr(cell.Formula) <> "" Then
                Dim shown = cell.Address(False, False) & " = " & cell.Text
                If CStr(cell.Formula).StartsWith("=") Then shown &= "    [" & CStr(cell.Formula) & "]"
                Console.WriteLine("  " & shown)
            End If
        Next
        Dim sheet = ExcelApp.ActiveSheet
        For i = 1 To sheet.Shapes.Count
            Console.WriteLine("  picture {0} at ({1}, {2}), {3} x {4}", sheet.Shapes(i).Name, sheet.Shapes(i).Left, sheet.Shapes(i).Top, sheet.Shapes(i).Width, sheet.Shapes(i).Height)
        Next
    End Sub

    Private Function OpenDialog() As Form
        For i = Application.OpenForms.Count - 1 To 0 Step -1
            If Application.OpenForms(i) IsNot Pump AndAlso Application.OpenForms(i).Visible Then Return Application.OpenForms(i)
        Next
        Throw New InvalidOperationException("No dialog is open")
    End Function

    Private Function AllControls(parent As Control) As IEnumerable(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(AllControls(c))
        Next
        Return found
    End Function

    Private Function FindControl(name As String) As Control
        Dim c = AllControls(OpenDialog()).FirstOrDefault(Function(x) String.Equals(If(x.Name = "", x.Text, x.Name), name, StringComparison.OrdinalIgnoreCase))
        If c Is Nothing Then Throw New InvalidOperationException("The dialog has no control named " & name)
        Return c
    End Function

    Private Sub ShowState()
        Console.WriteLine("Add-in started. Registered: {0}; data provided: {1}; trial days left: {2}", ZalvaRa.UDF.IsRegistered, ZalvaRa.UDF.DataProvided, If(ZalvaRa.UserSession.Licensing Is Nothing, "?", ZalvaRa.UserSession.Licensing.GetTrialDays()))
        Console.WriteLine("Feeds: " & If(ZalvaRa.UserSession.DataFeeds Is Nothing, "none", String.Join(", ", ZalvaRa.UserSession.DataFeeds.Select(Function(f) f.FeedName))))
        Console.WriteLine("ZIP table: {0}; Maptitude: {1}; HERE: {2}; Google: {3}", ZalvaRa.UserSession.FeedDataTableName, ZalvaRa.UserSession.HasMaptitude, ZalvaRa.UserSession.HasAccessToHERE, ZalvaRa.UserSession.HasAccessToGoogle)
        Dim shown As New List(Of String)
        For Each p In GetType(ZalvaRa.AddinModule).GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            If GetType(ADXRibbonButton).IsAssignableFrom(p.PropertyType) Then
                Dim control = p.GetValue(Addin)
                If control IsNot Nothing AndAlso control.Visible Then shown.Add(p.Name & If(control.Enabled, "", " (disabled)"))
            End If
        Next
        shown.Sort()
        Console.WriteLine("Ribbon buttons shown: " & String.Join(", ", shown))
    End Sub
End Module
