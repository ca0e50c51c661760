Imports System.IO
Imports JALRAREN.ZipStream.AccountManager
Imports JALRAREN.ZipStream.Utilities
Imports ZalvaRa

''' <summary>Account (registration) and the browser the trial warning hands its addresses to.</summary>
<Collection("Excel")>
Public Class AccountTests
    ''' <summary>
    ''' The collection fixture that xUnit injects. Its Addin and App are handed to each form, so the
    ''' forms act on the same add-in and host as the ribbon.
    ''' </summary>
    Private ReadOnly Session As ExcelSession

    Public Sub New(session As ExcelSession)
        Me.Session = session
    End Sub

    <Fact>
    Public Sub AccountDemoRefusesAWrongKeyCode()
        Using demo As New AccountDemo(Session.Addin, New Version(1, 0))
            demo.Show()
            demo.txtUserName.Text = "Test User"
            demo.txtKeyCode.Text = "WRONG-KEY-CODE"
            ' Answers closes the modal box from a timer so the click returns. The test expects
            ' exactly one box with this text.
            Assert.Equal({"The key code entered is not valid for this computer."}, Answers(AddressOf demo.btnRegister.PerformClick))
            Assert.False(demo.RegistrationSuccess)
        End Using
        ' A new Licensing reads the stored state again. This checks that the refused code left no
        ' registration behind, not only that the form's own flag stayed false.
        Assert.False(New Licensing().IsRegistered)
        Assert.False(UDF.IsRegistered)
        Assert.False(File.Exists(ExcelSession.DataFolder & "JALRAREN.ZipStream.lic"))
    End Sub

    <Fact>
    Public Sub AccountRefusesAWrongCodeAndLeavesTheAccessAsItWas()
        Dim lic As New Licensing
        ' What Licensing holds before any code is tried. It is compared at the end with a fresh
        ' Licensing.
        Dim stored = {lic.IsMaptitudeAvailable, lic.IsHereApiAvailable, lic.IsGoogleApiAvailable, lic.IsHereInDemo, lic.IsGoogleInDemo}
        ' The session's access differs from what Licensing holds, so a code wrongly applied shows.
        Dim access = {UserSession.HasMaptitude, UserSession.HasAccessToHERE, UserSession.HasAccessToGoogle}
        ' Each session flag is set to the opposite of Licensing's value. If a button wrongly
        ' reapplied the stored licence, the flags would flip back and the check after the form
        ' would see it.
        Session.Addin.SetHasAccessToMaptitude(Not stored(0))
        Session.Addin.SetHasAccessToHERE(Not stored(1))
        Session.Addin.SetHasAccessToGoogle(Not stored(2))
        Try
            Using account As New Account(Session.Addin, New Version(1, 0))
                account.Show()
                account.txtCode.Text = "WRONG-CODE"
                ' Each box is closed before the next click runs, so the texts come back in the
                ' order of the three clicks.
                Assert.Equal({"Invalid License Code", "Invalid License Code", "Invalid Code"}, Answers(Sub()
                                                                                                         account.btnLicenceCode.PerformClick()
                                                                                                         account.btnSiteLicence.PerformClick()
                                                                                                         account.btnMaptitudeDemo.PerformClick()
                                                                                                     End Sub))
            End Using
            ' The session flags must still be the inverted values set above.
            Assert.Equal({Not stored(0), Not stored(1), Not stored(2)}, {UserSession.HasMaptitude, UserSession.HasAccessToHERE, UserSession.HasAccessToGoogle})
            lic = New Licensing
            Assert.Equal(stored, {lic.IsMaptitudeAvailable, lic.IsHereApiAvailable, lic.IsGoogleApiAvailable, lic.IsHereInDemo, lic.IsGoogleInDemo})
            Assert.False(lic.IsMaptitudeDemo)
        Finally
            ' Restored in Finally so a failed assertion can't leave changed access for the other
            ' tests sharing the fixture.
            Session.Addin.SetHasAccessToMaptitude(access(0))
            Session.Addin.SetHasAccessToHERE(access(1))
            Session.Addin.SetHasAccessToGoogle(access(2))
        End Try
    End Sub

    ''' <summary>
    ''' Process.Start(url) of Help, Quick Start and Website fails under Mono 6.8 before any opener
    ''' runs, so the trial warning's tutorial button, which starts the browser by name, is the one
    ''' that can be seen here. The browser is the stand-in in stubs/bin.
    ''' </summary>
    <Fact>
    Public Sub TheTrialWarningsTutorialButtonHandsItsAddressToTheBrowser()
        ' GetTempFileName creates the file empty. The browser script appends its command line to
        ' it.
        Dim log = Path.GetTempFileName()
        Dim searchPath = Environment.GetEnvironmentVariable("PATH")
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/bin"))
        ' With the stubs folder first on PATH, a browser started by name resolves there.
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & searchPath)
        Environment.SetEnvironmentVariable("ZALVARA_OPENED_LOG", log)
        Try
            Using warning As New TrialWarning(Session.Addin, Session.App)
                warning.Show()
                warning.btnSupport.PerformClick()
            End Using
            ' The browser runs as a separate process, so the log is polled every 100 ms for up to
            ' 10 seconds.
            Dim waited = Stopwatch.StartNew()
            While File.ReadAllText(log) = "" AndAlso waited.ElapsedMilliseconds < 10000
                Threading.Thread.Sleep(100)
            End While
            ' The logged line is the browser's full path, then the address, hence the stubs
            ' prefix.
            Assert.Equal(stubs & "/iexplore https://www.vendor.example/support/tutorials/", File.ReadAllText(log).Trim())
        Finally
            ' PATH and the log variable are put back and the file deleted even if the wait timed
            ' out.
            Environment.SetEnvironmentVariable("PATH", searchPath)
            Environment.SetEnvironmentVariable("ZALVARA_OPENED_LOG", Nothing)
            File.Delete(log)
        End Try
    End Sub

    ''' <summary>Runs an action that shows message boxes, closing each; returns their texts.</summary>
    Private Shared Function Answers(action As Action) As String()
        ' Tick is the Windows Forms timer event, raised on the UI thread inside the modal box's
        ' message loop, so the list needs no locking.
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ' Boxes are matched by their form type's name. ToList
                                       ' copies the open forms so closing one doesn't change the
                                       ' collection being enumerated.
                                       For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                           ' The box text is read by reflection from a private
                                           ' field. If that field is absent, GetField returns
                                           ' Nothing and the call throws.
                                           texts.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box)))
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            ' Each box the action opens pumps messages, which is what lets the timer tick and
            ' close it.
            action()
        End Using
        Return texts.ToArray()
    End Function
End Class
