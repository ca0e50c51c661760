' Builds a worksheet formula that calls JALRARENDistance2WP with two waypoints and places it in
' the active cell of the Excel application passed to the constructor. The constructor stores that
' application and restores the last chosen distance unit from the registry. Clicking OK runs
' GetData, which checks the four coordinate boxes, and then assembles and writes the formula.
' GetData saves the unit index back to the registry and closes the form only after the write
' succeeds. TestAddress uses the same Excel application to tell typed cell references apart from
' literal numbers.
Imports Excel = Microsoft.Office.Interop.Excel
Imports JALRAREN.Data.Entities.ZipStream
Imports JALRAREN.ZipStream.DataClient
Imports JALRAREN.Common

''' <summary>
''' Dialog that writes a JALRARENDistance2WP formula into the active cell of the Excel application
''' passed to the constructor.
''' </summary>
Public Class InsertJALRARENDistance2WP
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Excel application whose Range and ActiveCell are used by TestAddress and GetData; it is set
    ''' once in the constructor and must be set before either runs.
    ''' </summary>
    Private _objApp As Excel._Application
    Private _dataFeed As DataFeed
    Private _cancelled As Boolean
    ''' <summary>
    ''' Holds the feed name given to the constructor; within this class it is only stored and
    ''' exposed through FeedName.
    ''' </summary>
    Private _FeedName As String

    Public Property SelectedDataFeed() As DataFeed
        Get
            Return _dataFeed
        End Get
        Set(ByVal value As DataFeed)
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

    ''' <summary>
    ''' The formula is built and written only on OK; GetData closes the form itself on success and
    ''' leaves it open after any failed check.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Yes, what we want to do is open datafeed
        'and then paste in the returned data
        GetData()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each input is either a number or a cell address. Checks run in order: empty, then
    ''' number-or-address, then range for numeric text. The first failing check focuses its box and
    ''' exits, which still restores the cursor through Finally. Numbers are wrapped in double quotes
    ''' and addresses are left bare. For example, 51.5, -0.1, A2, B2 with kilometers produce
    ''' =JALRARENDistance2WP("51.5","-0.1",A2,B2,"KM").
    ''' </summary>
    Private Sub GetData()
        Dim lat1Quote As String
        Dim long1Quote As String
        Dim lat2Quote As String
        Dim long2Quote As String
        Dim blnLat As Boolean
        blnLat = False
        Dim result As String = ""
        Dim xx As Integer
        Try
            Me.Cursor = Cursors.WaitCursor

            lat1Quote = """"
            long1Quote = """"
            lat2Quote = """"
            long2Quote = """"

            If txtLatitude1.Text = "" Then
                MsgBox("You must enter a latitude for WayPoint 1 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLatitude1.Focus()
                Exit Sub
            End If

            If txtLongitude1.Text = "" Then
                MsgBox("You must enter a longitude for WayPoint 1 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLongitude1.Focus()
                Exit Sub
            End If

            If txtLatitude2.Text = "" Then
                MsgBox("You must enter a latitude for WayPoint 2 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLatitude2.Focus()
                Exit Sub
            End If

            If txtLongitude2.Text = "" Then
                MsgBox("You must enter a longitude for WayPoint 2 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLongitude2.Focus()
                Exit Sub
            End If

            If Not IsNumeric(txtLatitude1.Text) And Not TestAddress(txtLatitude1.Text) Then
                MsgBox("You must enter a valid latitude for WayPoint 1 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLatitude1.Focus()
                Exit Sub
            End If

            If Not IsNumeric(txtLongitude1.Text) And Not TestAddress(txtLongitude1.Text) Then
                MsgBox("You must enter a valid longtitude for WayPoint 1 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLongitude1.Focus()
                Exit Sub
            End If

            If Not IsNumeric(txtLatitude2.Text) And Not TestAddress(txtLatitude2.Text) Then
                MsgBox("You must enter a valid latitude for WayPoint 2 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLatitude2.Focus()
                Exit Sub
            End If

            If Not IsNumeric(txtLongitude2.Text) And Not TestAddress(txtLongitude2.Text) Then
                MsgBox("You must enter a valid longtitude for WayPoint 2 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                txtLongitude2.Focus()
                Exit Sub
            End If

            If IsNumeric(txtLatitude1.Text) Then
                ' A value that is numeric and also resolves as an Excel range skips the -90 to 90
                ' bound, because the And Not TestAddress clause makes the condition false.
                If (CDbl(txtLatitude1.Text) < -90 Or CDbl(txtLatitude1.Text) > 90) And Not TestAddress(txtLatitude1.Text) Then
                    MsgBox("You must enter a valid latitude for WayPoint 1 between -90 and 90.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                    txtLatitude1.Focus()
                    Exit Sub
                End If
            End If

            If IsNumeric(txtLongitude1.Text) Then
                ' Longitude uses a wider bound of -180 to 180; text that passes as an address is
                ' exempt in the same way as latitude.
                If (CDbl(txtLongitude1.Text) < -180 Or CDbl(txtLongitude1.Text) > 180) And Not TestAddress(txtLongitude1.Text) Then
                    MsgBox("You must enter a valid longtitude for WayPoint 1 between -180 and 180 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                    txtLongitude1.Focus()
                    Exit Sub
                End If
            End If

            If IsNumeric(txtLatitude2.Text) Then
                If (CDbl(txtLatitude2.Text) < -90 Or CDbl(txtLatitude2.Text) > 90) And Not TestAddress(txtLatitude2.Text) Then
                    MsgBox("You must enter a valid latitude for WayPoint 2 between -90 and 90.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                    txtLatitude2.Focus()
                    Exit Sub
                End If
            End If

            If IsNumeric(txtLongitude2.Text) Then
                If (CDbl(txtLongitude2.Text) < -180 Or CDbl(txtLongitude2.Text) > 180) And Not TestAddress(txtLongitude2.Text) Then
                    MsgBox("You must enter a valid longtitude for WayPoint 2 between -180 and 180 to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                    txtLongitude2.Focus()
                    Exit Sub
                End If
            End If

            ' Clearing the quote for an address makes Excel treat the argument as a cell reference
            ' rather than a text literal; numeric entries keep their quotes.
            If TestAddress(txtLatitude1.Text) Then lat1Quote = ""
            If TestAddress(txtLongitude1.Text) Then long1Quote = ""
            If TestAddress(txtLatitude2.Text) Then lat2Quote = ""
            If TestAddress(txtLongitude2.Text) Then long2Quote = ""

            ' If the combo text matches none of the three items, result stays empty and the user
            ' is asked to choose a unit.
            If cmbDistanceIn.Text = "distance in miles" Then
                ' The miles form passes no fourth-position unit argument, while the kilometers and
                ' nautical miles forms append "KM" or "NM" as a fifth argument.
                result = "=" + "JALRARENDistance2WP(" & lat1Quote & txtLatitude1.Text & lat1Quote & "," & long1Quote & txtLongitude1.Text & long1Quote & "," & lat2Quote & txtLatitude2.Text & lat2Quote & "," & long2Quote & txtLongitude2.Text & long2Quote & ")"
            Else
                If cmbDistanceIn.Text = "distance in kilometers" Then
                    result = "=" + "JALRARENDistance2WP(" & lat1Quote & txtLatitude1.Text & lat1Quote & "," & long1Quote & txtLongitude1.Text & long1Quote & "," & lat2Quote & txtLatitude2.Text & lat2Quote & "," & long2Quote & txtLongitude2.Text & long2Quote & ",""KM"")"
                Else
                    If cmbDistanceIn.Text = "distance in nautical miles" Then
                        result = "=" + "JALRARENDistance2WP(" & lat1Quote & txtLatitude1.Text & lat1Quote & "," & long1Quote & txtLongitude1.Text & long1Quote & "," & lat2Quote & txtLatitude2.Text & lat2Quote & "," & long2Quote & txtLongitude2.Text & long2Quote & ",""NM"")"
                    End If
                End If
            End If

            If result = "" Then
                MsgBox("You must select a unit of distance to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Required Data")
                cmbDistanceIn.Focus()
                Exit Sub
            End If

            ' Assigning text that begins with "=" to the cell value makes Excel store it as a
            ' formula and evaluate it.
            _objApp.ActiveCell.Value = result
            ' The unit is persisted as its combo index, and only after the cell write succeeded,
            ' so that a failed write leaves the stored preference unchanged.
            RegistryHelper.SetValue("Distance2WP", CStr(cmbDistanceIn.SelectedIndex))
            Close()

        Catch ex As Exception
            ' Any exception, such as having no active cell to write to, is shown as a message;
            ' Close is then skipped and the dialog stays open.
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default

        End Try
    End Sub
    ''' <summary>
    ''' Returns True when Excel accepts the text as a range reference. On Error Resume Next means a
    ''' rejected address leaves objRange as Nothing, which gives False instead of raising an error.
    ''' </summary>
    Private Function TestAddress(argCell As String) As Boolean
        'Test the validity of a specified cell address.
        On Error Resume Next
        Dim objRange As Excel.Range = _objApp.Range(argCell)
        TestAddress = (Not objRange Is Nothing)
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Under On Error Resume Next, any failing statement in this constructor, including the
    ''' registry reads, is skipped and execution continues with the next one.
    ''' </summary>
    Public Sub New(ByRef objApp As Excel._Application, ByVal JALRARENDataFeed As String)

        ' This call is required by the Windows Form Designer.
        Dim blnDesignerLoaded As Boolean = True
        On Error Resume Next
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _objApp = objApp
        FeedName = JALRARENDataFeed

        ' An empty registry value means no unit was saved before, so index 0 is stored and
        ' selected as the default.
        If RegistryHelper.GetValue("Distance2WP") = "" Then
            RegistryHelper.SetValue("Distance2WP", CStr(0))
            cmbDistanceIn.SelectedIndex = 0
        Else
            ' The stored text is parsed as Single and then converted to Integer to give the combo
            ' index, for example "2" selects the third item.
            cmbDistanceIn.SelectedIndex = CInt(CSng(RegistryHelper.GetValue("Distance2WP")))
        End If


    End Sub
    ''' <summary>
    ''' Changing the selection has no immediate effect; GetData reads the combo text when OK is
    ''' clicked and saves SelectedIndex then.
    ''' </summary>
    Private Sub cmbDistanceIn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDistanceIn.SelectedIndexChanged
    End Sub

    Private Sub InsertJALRARENDistance2WP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub
End Class
