''' <summary>
''' Dialog that syncs five options between the stored values on UDF and the working values on
''' UserSession. On load, UDF's strings and 0/1 numbers are converted into UserSession enums and
''' booleans, and the controls are then set from UserSession. OK reads the controls into
''' UserSession, writes the same values back to UDF in UDF's encoding, and closes. Cancel closes
''' without writing anything, so UserSession keeps the values copied from UDF when the form opened.
''' </summary>
Public Class Settings
  Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    If UDF.IndexListOrientation = "Columns" Then
      UserSession.IndexList = UserSession.IndexType.Columns
    Else
      UserSession.IndexList = UserSession.IndexType.Rows
    End If
    ' Only the exact string "NearestOverwrite" selects Nearest; any other text, including
    ' "NearestNOOverwrite", selects Override.
    If UDF.FieldLocations = "NearestOverwrite" Then
      UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest
    Else
      UserSession.DataFieldLocation = UserSession.FieldsLocationType.Override
    End If
    ' Any nonzero value counts as True here, but OK only ever writes 0 or 1.
    If UDF.UseFormatting = 0 Then
      UserSession.Formatting = False
    Else
      UserSession.Formatting = True
    End If
    If UDF.ShowRowHeadings = 0 Then
      UserSession.Headings = False
    Else
      UserSession.Headings = True
    End If
    ' Zero means formulas and any other number means values.
    If UDF.InsertType = 0 Then
      UserSession.InsertOpt = UserSession.InsertType.Formulas
    Else
      UserSession.InsertOpt = UserSession.InsertType.Values
    End If
    ' The controls are set from the freshly loaded UserSession values, so the dialog shows the
    ' stored settings.
    If UserSession.IndexList = UserSession.IndexType.Columns Then
      optInColumns.Checked = True
    Else
      optInRows.Checked = True
    End If
    If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
      optNoRangeOverride.Checked = True
    Else
      optRangeOverride.Checked = True
    End If
    If UserSession.InsertOpt = UserSession.InsertType.Values Then
      optValues.Checked = True
    Else
      optFormulas.Checked = True
    End If
    If UserSession.Headings = True Then
      chkShowHeadings.Checked = True
    Else
      chkShowHeadings.Checked = False
    End If
    If UserSession.Formatting = True Then
      chkDataFormatting.Checked = True
    Else
      chkDataFormatting.Checked = False
    End If
  End Sub

  ''' <summary>
  ''' Nothing is written to UDF; UserSession still holds what Settings_Load copied in.
  ''' </summary>
  Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
    Me.Close()
  End Sub

  Private Sub OK_Click(sender As Object, e As EventArgs) Handles OK.Click
    ' Each option starts at a default and switches only if the alternate control is checked; for
    ' example, if optInRows is unchecked, Columns is kept.
    UserSession.IndexList = UserSession.IndexType.Columns
    If optInRows.Checked = True Then
      UserSession.IndexList = UserSession.IndexType.Rows
    End If
    UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest
    If optRangeOverride.Checked = True Then
      UserSession.DataFieldLocation = UserSession.FieldsLocationType.Override
    End If
    UserSession.Headings = False
    If chkShowHeadings.Checked = True Then
      UserSession.Headings = True
    End If
    UserSession.Formatting = False
    If chkDataFormatting.Checked = True Then
      UserSession.Formatting = True
    End If
    UserSession.InsertOpt = UserSession.InsertType.Formulas
    If optValues.Checked = True Then
      UserSession.InsertOpt = UserSession.InsertType.Values
    End If
    ' This reverses the conversion in Settings_Load, so reopening the dialog shows the same
    ' choices; for example, Override is stored as "NearestNOOverwrite" and loads back as Override.
    If UserSession.IndexList = UserSession.IndexType.Columns Then
      UDF.IndexListOrientation = "Columns"
    Else
      UDF.IndexListOrientation = "Rows"
    End If
    If UserSession.DataFieldLocation = UserSession.FieldsLocationType.Nearest Then
      UDF.FieldLocations = "NearestOverwrite"
    Else
      UDF.FieldLocations = "NearestNOOverwrite"
    End If
    If UserSession.Formatting = False Then
      UDF.UseFormatting = 0
    Else
      UDF.UseFormatting = 1
    End If
    If UserSession.Headings = False Then
      UDF.ShowRowHeadings = 0
    Else
      UDF.ShowRowHeadings = 1
    End If
    If UserSession.InsertOpt = UserSession.InsertType.Formulas Then
      UDF.InsertType = 0
    Else
      UDF.InsertType = 1
    End If

    Me.Close()
  End Sub
End Class
