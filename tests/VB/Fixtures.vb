Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports JALRAREN.ZipStream.DataClient
Imports Microsoft.Win32

' The tests share the data folder, the registry, the sample database and the add-in's shared state.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Excel (the stand-in) with the worksheet functions and the add-in connected the way Add-in
''' Express connects them, as the example host does, on the sample database, a fresh 30-day trial
''' and the web services stand-in. The machine's trial state is put back afterwards.
''' </summary>
Public Class ExcelSession
    Implements IDisposable

    Public Const ServiceKey As String = "test-key"
    ''' <summary>The registry key of the add-in's settings and of Licensing's trial values.</summary>
    Public Const TrialKey As String = "SOFTWARE\JALRARENTechnologies\ZalvaRa\"
    Private Shared ReadOnly TrialFiles As String() = {"JALRAREN.ZipStream.dat", "JALRAREN.ZipStream.lic", "JALRAREN.ZipStream.map"}
    Public Shared ReadOnly DataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/JALRARENTechnologies/ZalvaRa/"

    Public ReadOnly App As Excel.Application
    Public ReadOnly Addin As ZalvaRa.AddinModule
    Public ReadOnly Udf As ZalvaRa.UDF
    Private ReadOnly Server As WebServices.StandInServer
    Private ReadOnly SavedValues As Dictionary(Of String, Object)
    Private ReadOnly SavedFiles As Dictionary(Of String, Byte())

    Public Sub New()
        MakeDatabase()
        Using key = Registry.CurrentUser.OpenSubKey(TrialKey)
            SavedValues = If(key Is Nothing, New Dictionary(Of String, Object), key.GetValueNames().ToDictionary(Function(n) n, Function(n) key.GetValue(n)))
        End Using
        SavedFiles = TrialFiles.ToDictionary(Function(f) f, Function(f) If(File.Exists(DataFolder & f), File.ReadAllBytes(DataFolder & f), Nothing))
        ClearTrial()

        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Server = New WebServices.StandInServer(port, {ServiceKey})
        Server.Start()
        For Each name In {"ZALVARA_BING_URL", "ZALVARA_GOOGLE_URL", "ZALVARA_HERE_URL", "ZALVARA_GEODATA_URL"}
            Environment.SetEnvironmentVariable(name, Server.BaseAddress)
        Next

        App = New Excel.Application()
        Udf = New ZalvaRa.UDF()
        App.AddFunctionModule(Udf)
        Udf.ConnectToHost(App)
        Addin = New ZalvaRa.AddinModule()
        Addin.ConnectToHost(App)
    End Sub

    ''' <summary>A machine that never ran the trial: no trial values, licence or install date.</summary>
    Public Shared Sub ClearTrial()
        ' Under Mono each spelling of the key (with and without the last backslash; the add-in and
        ' Licensing use the one with it) keeps its own copy of the values and saves it seconds after
        ' a change: save both first, so that neither writes its values back after the key is deleted.
        For Each spelling In {TrialKey, TrialKey.TrimEnd("\"c)}
            Using key = Registry.CurrentUser.OpenSubKey(spelling)
                If key IsNot Nothing Then key.Flush()
            End Using
        Next
        Registry.CurrentUser.DeleteSubKeyTree(TrialKey, False)
        For Each f In TrialFiles
            File.Delete(DataFolder & f)
        Next
    End Sub

    ''' <summary>The sample ZalvaRa.db, made from ZalvaRa.sql through FeedManager as stubs/setup.sh does.</summary>
    Public Shared Sub MakeDatabase()
        Directory.CreateDirectory(DataFolder)
        Dim sql = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZalvaRa.sql"))
        Using feedManager As New FeedManager()
            For Each statement In sql.Split(";"c)
                If statement.Trim() <> "" Then feedManager.ExecuteSql(statement)
            Next
        End Using
    End Sub

    Public ReadOnly Property Sheet As Object
        Get
            Return App.ActiveSheet
        End Get
    End Property

    ''' <summary>A ribbon, toolbar or cell-menu control of the add-in, by its name.</summary>
    Public Function Control(name As String) As Object
        Return GetType(ZalvaRa.AddinModule).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).GetValue(Addin)
    End Function

    ''' <summary>Puts a formula (or value) in a cell and returns what the cell then shows.</summary>
    Public Function Enter(cell As String, formula As String) As Object
        Sheet.Range(cell).Formula = formula
        Return Sheet.Range(cell).Value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
        ClearTrial()
        Using key = Registry.CurrentUser.CreateSubKey(TrialKey)
            For Each value In SavedValues
                key.SetValue(value.Key, value.Value)
            Next
        End Using
        For Each saved In SavedFiles
            If saved.Value IsNot Nothing Then File.WriteAllBytes(DataFolder & saved.Key, saved.Value)
        Next
    End Sub
End Class

<CollectionDefinition("Excel")>
Public Class ExcelCollection
    Implements ICollectionFixture(Of ExcelSession)
End Class
