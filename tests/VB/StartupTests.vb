Imports JALRAREN.Common.Encryption
Imports JALRAREN.ZipStream.Utilities
Imports Microsoft.Win32
Imports ZalvaRa

''' <summary>Start-up, the trial warning and a worksheet function reached through a formula.</summary>
<Collection("Excel")>
Public Class StartupTests
    Private ReadOnly Session As ExcelSession

    Public Sub New(session As ExcelSession)
        Me.Session = session
    End Sub

    <Fact>
    Public Sub StartupSetsTheSessionAndRibbonFromTheSampleData()
        ' The start-up state comes from the sample data: unregistered, 18 data feeds, the premium
        ' table, and the premium, tract and Canada flags set. And does not short-circuit, so it
        ' evaluates every operand and fails if any one is False.
        Assert.False(UDF.IsRegistered)
        Assert.Equal("Premium ZipCode Demo", UDF.DataProvided)
        Assert.Equal(18, UserSession.DataFeeds.Count)
        Assert.Equal("JALRARENZipCodePremium", UserSession.FeedDataTableName)
        Assert.True(UDF.HasPremiumDataTables And UDF.HasTractData And UDF.Canada_flg)
        Assert.Equal(UserSession.IndexType.Columns, UserSession.IndexList)
        Assert.True(UserSession.Headings And UserSession.Formatting)
        ' Ribbon visibility follows that data, and the repeat-query button starts disabled.
        Assert.True(Session.Control("rbtnJALRARENCensus2020").Visible)
        Assert.True(Session.Control("rbtnJALRARENRouteHere").Visible)
        Assert.False(Session.Control("rbtnRepeatLastQuery").Enabled)
    End Sub

    <Fact>
    Public Sub AWorksheetFunctionGetsItsValueThroughAFormula()
        Session.Enter("A1", "90210")
        ' B1 holds a live formula, so changing A1 makes Excel recalculate it to Austin.
        Assert.Equal("Beverly Hills", Session.Enter("B1", "=JALRARENZipCode(A1,""City"")"))
        Session.Enter("A1", "78746")
        Assert.Equal("Austin", Session.Sheet.Range("B1").Value)
    End Sub

    <Fact>
    Public Sub ASettingSavedByTheAddinIsReadAtOnceUnderLicensingsKey()
        ' The current value is saved and restored in Finally, so the shared setting is unchanged
        ' for other tests.
        Dim saved = RegistryHelper.GetValue("InsertType")
        Try
            RegistryHelper.SetValue("InsertType", "1")
            ' Reading through a separate helper with an explicit key shows the add-in's write
            ' reached the registry under TrialKey at once.
            Assert.Equal("1", Helpers.RegistryHelper.GetValue(ExcelSession.TrialKey, "InsertType"))
        Finally
            RegistryHelper.SetValue("InsertType", saved)
        End Try
    End Sub

    <Fact>
    Public Sub TheTrialWarningLetsTheUserEvaluateUntilTheTrialEnds()
        Using warning As New TrialWarning(Session.Addin, Session.App)
            Assert.Equal("Premium ZipCode Demo", warning.DataProvided)
            ' A fresh trial shows a progress value of 30 and leaves Evaluate enabled.
            Assert.Equal(30, warning.ProgressBar1.Value)
            Assert.True(warning.btnEvaluate.Enabled)
        End Using

        ' A last use after today means the clock was put back: the trial ends.
        Dim salt = CStr(GetType(Licensing).GetField("_salt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetRawConstantValue())
        Using key = Registry.CurrentUser.CreateSubKey(ExcelSession.TrialKey)
            ' The stored date is three days ahead, written as a short date in the current culture.
            key.SetValue("7DCC5E537560C40552A7548BEC1D86E8", AES2.Encrypt(Date.Now.AddDays(3).ToShortDateString(), salt))
        End Using
        Try
            Using warning As New TrialWarning(Session.Addin, Session.App)
                Assert.Equal("Trial Period Has Ended", warning.DataProvided)
                Assert.False(warning.btnEvaluate.Enabled)
                Assert.Contains("expired", warning.Label1.Text)
            End Using
        Finally
            ' The value is deleted in Finally so later trial warnings don't see the future date.
            Registry.CurrentUser.CreateSubKey(ExcelSession.TrialKey).DeleteValue("7DCC5E537560C40552A7548BEC1D86E8")
        End Try
    End Sub
End Class
