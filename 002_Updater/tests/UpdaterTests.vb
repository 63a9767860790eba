<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives Form1 through its own buttons against the stand-ins: the download server that test.sh
' starts (it serves UPDATER_SERVER_ROOT to the proxy address UPDATER_PROXY) and StandIn.exe as
' installer and main program. A timer notes the text of each message box and closes it.
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Compared for exact equality with the text of each closed message box, so any change in the
    ''' form's wording breaks the assertions.
    ''' </summary>
    Private Const Found As String = "Nadogradnja za aplikaciju je pronađena na poslužitelju"
    Private Const NotFound As String = "Nadogradnja za aplikaciju nije pronađena na poslužitelju"
    Private Shared ReadOnly Offer As String = Path.Combine(Environment.GetEnvironmentVariable("UPDATER_SERVER_ROOT"), "Instalacije", "PutninalogNET4WEB")
    Private Shared ReadOnly StandIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StandIn.exe")
    ''' <summary>
    ''' xUnit builds a new instance for each fact, so every test gets its own random folder and
    ''' registry values.
    ''' </summary>
    Private ReadOnly installed As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer only ticks while messages are pumped, either by a message box's modal
    ''' loop or by DoEvents, so boxes shown during a click are closed from inside that loop.
    ''' </summary>
    Private WithEvents closer As New Windows.Forms.Timer With {.Interval = 100}
    Private form As Updater.Form1

    Public Sub New()
        Directory.CreateDirectory(Offer)
        Directory.CreateDirectory(installed)
        File.WriteAllText(Path.Combine(Offer, "Verzija.txt"), "1.0.0.1")
        File.Copy(StandIn, Path.Combine(Offer, "PutniUpdateN4W.exe"), True)
        File.Copy(StandIn, Path.Combine(installed, "Putni nalog NET4WEB.exe"))
        ' Wipes everything a previous test registered, including Wow6432Node keys; because the
        ' registry is shared, test parallelization is disabled for the assembly.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE", False)
        Register("SOFTWARE\Drabera\PutniNalogNET4WEB", "1.0.0.0")
        ' Requests that use the default proxy go to the address in UPDATER_PROXY.
        WebRequest.DefaultWebProxy = New WebProxy(Environment.GetEnvironmentVariable("UPDATER_PROXY"))
        ' Lets work posted to the current context run on the test thread whenever WaitFor pumps
        ' messages.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Stop()
        If form IsNot Nothing Then form.Dispose()
        ' Registry entries are not removed here; the next constructor deletes them.
        Directory.Delete(installed, True)
    End Sub

    Private Sub Register(key As String, version As String)
        ' Each value sits in its own subkey, for example key\Path holding a value named Path.
        Registry.LocalMachine.CreateSubKey(key & "\Path").SetValue("Path", installed)
        Registry.LocalMachine.CreateSubKey(key & "\Version").SetValue("Version", version)
    End Sub

    Private Sub closer_Tick(sender As Object, e As EventArgs) Handles closer.Tick
        ' ToArray takes a snapshot because Close changes OpenForms during the loop; every other
        ' open form is assumed to declare a private msgbox_text field.
        For Each other As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToArray()
            messages.Add(other.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(other))
            other.Close()
        Next
    End Sub

    Private Function Open() As Updater.Form1
        form = New Updater.Form1()
        form.Show()
        ' Lets the form's load-time handlers run before the test inspects it.
        Application.DoEvents()
        Return form
    End Function

    Private Function Control(name As String) As Control
        ' Controls(name) searches only the form's direct children.
        Return form.Controls(name)
    End Function

    Private Sub Click(name As String)
        ' The handler runs synchronously, and the timer closes its boxes inside their modal loops,
        ' so messages is filled when this returns.
        CType(Control(name), Button).PerformClick()
    End Sub

    Private Shared Sub WaitFor(done As Func(Of Boolean))
        ' Polls for up to 30 seconds; the final assert checks once more, so a timeout fails the
        ' test.
        Dim limit As Date = Date.Now.AddSeconds(30)
        While Not done() AndAlso Date.Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(done())
    End Sub

    Private Function StandInsRan() As String()
        ' StandIn.exe writes one line per run here, as program name and arguments; the result is
        ' empty if nothing ran.
        Dim log As String = Path.Combine(installed, "stand-ins.log")
        Return If(File.Exists(log), File.ReadAllLines(log), New String() {})
    End Function

    <Fact>
    Public Sub StartOpensTheWindowWithTheInstalledFolder()
        Open()
        Assert.True(form.Visible)
        Assert.Equal(New Size(369, 167), form.BackgroundImage.Size)
        Assert.Equal(installed, form.GetType().GetField("strPath", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
    End Sub

    <Fact>
    Public Sub StartFallsBackToTheWow6432NodeKeys()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Drabera")
        Register("SOFTWARE\Wow6432Node\Drabera\PutniNalogNET4WEB", "1.0.0.1")
        Open()
        Assert.Equal(installed, form.GetType().GetField("strPath", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        Click("btnProvijeri")
        Assert.Equal({NotFound}, messages)
    End Sub

    <Fact>
    Public Sub CheckFindsTheNewerVersionAndEnablesTheLink()
        Open()
        Assert.False(Control("LinkLabel1").Enabled)
        Click("btnProvijeri")
        Assert.Equal({Found}, messages)
        Assert.Equal("Instaliraj nadogradnju", Control("btnProvijeri").Text)
        Assert.True(Control("LinkLabel1").Enabled)
        ' LinkLabel has no public click method, so the protected OnLinkClicked is invoked with the
        ' first link; one more message box is expected.
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control("LinkLabel1"), {New LinkLabelLinkClickedEventArgs(CType(Control("LinkLabel1"), LinkLabel).Links(0))})
        Assert.Equal(2, messages.Count)
    End Sub

    <Fact>
    Public Sub CheckOfTheSameVersionFindsNothing()
        File.WriteAllText(Path.Combine(Offer, "Verzija.txt"), "1.0.0.0")
        Open()
        Click("btnProvijeri")
        Assert.Equal({NotFound}, messages)
        Assert.Equal("Provijeri nadogradnju", Control("btnProvijeri").Text)
    End Sub

    <Fact>
    Public Sub CheckComparesTheVersionsPartByPart()
        ' Overwrites the version; parts 1,0,0,12 against 1,0,1,0 first differ at the third part, 0
        ' < 1, so the offer is newer.
        Register("SOFTWARE\Drabera\PutniNalogNET4WEB", "1.0.0.12")
        File.WriteAllText(Path.Combine(Offer, "Verzija.txt"), "1.0.1.0")
        Open()
        Click("btnProvijeri")
        Assert.Equal({Found}, messages)
    End Sub

    <Fact>
    Public Sub CheckReportsAnUnreachableServer()
        ' Points the default proxy at port 1 on loopback, where the test expects no server, so the
        ' check must fail.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:1/")
        Open()
        Click("btnProvijeri")
        Assert.Single(messages)
        Assert.DoesNotContain(Found, messages)
        Assert.Equal("", Control("lbOpis").Text)
        Assert.True(form.Enabled)
        Assert.Equal("Provijeri nadogradnju", Control("btnProvijeri").Text)
    End Sub

    <Fact>
    Public Sub InstallDownloadsRunsTheInstallerAndRestartsTheProgram()
        Open()
        Click("btnProvijeri")
        ' The second click on the renamed button starts the install, which finishes asynchronously
        ' and disposes the form.
        Click("btnProvijeri")
        WaitFor(Function() form.IsDisposed AndAlso StandInsRan().Length = 2)
        Assert.True(File.Exists(Path.Combine(installed, "PutniUpdateN4W.exe")))
        ' The installer runs silently before the program restarts with empty arguments, which is
        ' why the second entry ends in a space.
        Assert.Equal({"PutniUpdateN4W.exe /VERYSILENT", "Putni nalog NET4WEB.exe "}, StandInsRan())
        Assert.Equal({Found, "Nadogradnja je uspiješno završena."}, messages)
    End Sub

    <Fact>
    Public Sub InstallReportsAFailedDownload()
        ' Without the installer file on the server, the download must fail.
        File.Delete(Path.Combine(Offer, "PutniUpdateN4W.exe"))
        Open()
        Click("btnProvijeri")
        Click("btnProvijeri")
        WaitFor(Function() messages.Count = 2)
        Assert.StartsWith("Download nadogradnje nije završen: ", messages(1))
        Assert.Equal("Provijeri nadogradnju", Control("btnProvijeri").Text)
        Assert.True(Control("btnProvijeri").Enabled)
        Assert.Empty(StandInsRan())
    End Sub

    <Fact>
    Public Sub CancelClosesTheWindow()
        Open()
        Click("btnClose")
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ArgumentOneInstallsByItself()
        Dim registryFolder As String = Path.Combine(installed, "registry")
        For Each value As String() In {New String() {"Path", installed}, New String() {"Version", "1.0.0.0"}}
            ' Mono's file-based registry, rooted at MONO_REGISTRY_PATH, stores each key as a
            ' lowercase folder holding values.xml.
            Dim key As String = Path.Combine(registryFolder, "LocalMachine", "software", "drabera", "putninalognet4web", value(0).ToLower())
            Directory.CreateDirectory(key)
            File.WriteAllText(Path.Combine(key, "values.xml"), String.Format("<values><value name=""{0}"" type=""string"">{1}</value></values>", value(0), value(1)))
        Next
        Dim start As New ProcessStartInfo("mono", "Updater.exe 1") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        start.EnvironmentVariables("http_proxy") = Environment.GetEnvironmentVariable("UPDATER_PROXY")
        start.EnvironmentVariables("MONO_REGISTRY_PATH") = registryFolder
        Using updater As Process = Process.Start(start)
            WaitFor(Function() StandInsRan().Length = 1)
            ' Killed as soon as the installer run is logged; the assertion below then requires
            ' that the main program was not started.
            updater.Kill()
        End Using
        Assert.Equal({"PutniUpdateN4W.exe /VERYSILENT"}, StandInsRan())
    End Sub
End Class
