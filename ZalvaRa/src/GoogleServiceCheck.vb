' Shows a read-only grid reporting whether the configured Google API key can use each of four
' Google Maps services. On load the form reads the key from UDF, builds two columns and calls
' CheckApiServices. That method asks UserSession.GoogleMapsApi to validate each service and writes
' one coloured row per service. OK and Cancel only hide the form, and the link opens the Google
' Cloud console.
Imports Excel = Microsoft.Office.Interop.Excel
Imports JALRAREN.Common.Extensions

Public Class GoogleServiceCheck

    Private _objApp As Excel._Application
    Private _addin As Object
    Private _dataFeed As JALRAREN.Data.Entities.ZipStream.DataFeed
    Private _cancelled As Boolean
    Public Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
        Set(value As Boolean)
            _cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Set only in the Load handler, so the grid shows results for the key as it was when the form
    ''' loaded.
    ''' </summary>
    Private _googleApiKey As String

    Private Sub GoogleServiceCheck_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        _googleApiKey = UDF.GoogleApiKey

        grid.RowHeadersVisible = False
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.AllowUserToOrderColumns = False
        grid.AllowUserToResizeColumns = False
        grid.AllowUserToResizeRows = False
        grid.MultiSelect = False

        ' Column 0 holds the service name and column 1 its status, and CheckApiServices writes
        ' cells by these positions, so any added or reordered column must be matched there.
        Dim col1 As New DataGridViewTextBoxColumn
        col1.HeaderText = "Google API Service"
        col1.Name = "ApiService"
        col1.Width = 350
        col1.ReadOnly = True
        col1.SortMode = DataGridViewColumnSortMode.NotSortable
        grid.Columns.Add(col1)

        Dim col2 As New DataGridViewTextBoxColumn
        col2.HeaderText = "Status"
        col2.Name = "Status"
        col2.Width = 75
        col2.ReadOnly = True
        col2.SortMode = DataGridViewColumnSortMode.NotSortable
        grid.Columns.Add(col2)

        ' The checks run synchronously during Load, so the form appears only after all four
        ' validation calls return.
        CheckApiServices()

    End Sub

    ''' <summary>
    ''' Hiding rather than closing keeps the form instance and its grid alive for the caller.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("https://console.cloud.google.com/home/dashboard")
    End Sub


    ''' <summary>
    ''' Rows come in a fixed order: 0 Geocoding, 1 Routes, 2 Directions, 3 Static Maps. A service
    ''' counts as enabled only when its validator leaves the error message empty, and the returned
    ''' value is not consulted. For example, if only the Routes check fills in an error, row 1 shows
    ''' DISABLED in red and rows 0, 2 and 3 show ENABLED in green.
    ''' </summary>
    Private Sub CheckApiServices()

        ' Clearing first makes the hard-coded row indices below line up with the row each block
        ' adds.
        grid.Rows.Clear()

        ' Each check has its own Try, so an exception in one leaves that row without status or
        ' colour while the later checks still run.
        Try
            grid.Rows.Add()
            grid.Rows(0).Cells(0).Value = "Geocoding API"
            Dim gc_errMessage As String = String.Empty
            Dim gc_result = UserSession.GoogleMapsApi.ValidateGeocodingService(_googleApiKey, gc_errMessage)
            Dim gc_color As Color
            If gc_errMessage.IsNullOrEmpty Then
                gc_color = Color.Green
                grid.Rows(0).Cells(1).Value = "ENABLED"
            Else
                gc_color = Color.Red
                grid.Rows(0).Cells(1).Value = "DISABLED"
            End If

            ' Colouring every cell, not just the status, tints the whole row.
            For Each cell As DataGridViewCell In grid.Rows(0).Cells
                cell.Style.ForeColor = gc_color
            Next

        Catch ex As Exception

        End Try


        Try
            grid.Rows.Add()
            grid.Rows(1).Cells(0).Value = "Routes API"
            Dim rt_errMessage As String = String.Empty
            Dim rt_result = UserSession.GoogleMapsApi.ValidateRoutingService(_googleApiKey, rt_errMessage)
            Dim rt_color As Color
            If rt_errMessage.IsNullOrEmpty Then
                rt_color = Color.Green
                grid.Rows(1).Cells(1).Value = "ENABLED"
            Else
                rt_color = Color.Red
                grid.Rows(1).Cells(1).Value = "DISABLED"
            End If

            For Each cell As DataGridViewCell In grid.Rows(1).Cells
                cell.Style.ForeColor = rt_color
            Next

        Catch ex As Exception

        End Try


        Try
            grid.Rows.Add()
            grid.Rows(2).Cells(0).Value = "Directions API"
            Dim di_errMessage As String = String.Empty
            Dim di_result = UserSession.GoogleMapsApi.ValidateDirectionsService(_googleApiKey, di_errMessage)
            Dim di_color As Color
            If di_errMessage.IsNullOrEmpty Then
                di_color = Color.Green
                grid.Rows(2).Cells(1).Value = "ENABLED"
            Else
                di_color = Color.Red
                grid.Rows(2).Cells(1).Value = "DISABLED"
            End If

            For Each cell As DataGridViewCell In grid.Rows(2).Cells
                cell.Style.ForeColor = di_color
            Next

        Catch ex As Exception
            Dim msg As String = ""
        End Try

        Try
            grid.Rows.Add()
            grid.Rows(3).Cells(0).Value = "Static Maps API"
            Dim sm_errMessage As String = String.Empty
            Dim sm_result = UserSession.GoogleMapsApi.ValidateStaticMapsService(_googleApiKey, sm_errMessage)
            Dim sm_color As Color
            If sm_errMessage.IsNullOrEmpty Then
                sm_color = Color.Green
                grid.Rows(3).Cells(1).Value = "ENABLED"
            Else
                sm_color = Color.Red
                grid.Rows(3).Cells(1).Value = "DISABLED"
            End If

            For Each cell As DataGridViewCell In grid.Rows(3).Cells
                cell.Style.ForeColor = sm_color
            Next
        Catch ex As Exception

        End Try

        ' Removes the default selection on the first row so its status colour is not covered by
        ' the selection style.
        grid.ClearSelection()

    End Sub


End Class
