Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs Main as the program does, with the device's OEM name set to PA10A1 and the
' Autorun config named in the registry, so that no prompt comes up.
Public Class Module1Tests
    Implements IDisposable

    Private Const Comm As String = "HKEY_LOCAL_MACHINE\COMM"
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the registry value
    ''' before New overwrites it; xUnit builds a new instance for each test, and Dispose puts the
    ''' value back after every test.
    ''' </summary>
    Private ReadOnly savedConfig As Object = Registry.GetValue(Comm, "AutoRunCFG", Nothing)
    ''' <summary>
    ''' A fresh random temp folder for each test keeps one test's config.txt and command-line
    ''' folders apart from another's.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly configPath As String = Path.Combine(folder, "config.txt")
    ''' <summary>
    ''' Only paths recorded here and in deviceFolders are removed in Dispose, so files and folders
    ''' that already existed on the drive are left alone.
    ''' </summary>
    Private ReadOnly deviceFiles As New List(Of String)
    Private ReadOnly deviceFolders As New List(Of String)

    Public Sub New()
        Environment.SetEnvironmentVariable("OEMINFO", "PA10A1")
        Directory.CreateDirectory(folder)
        ' HIDE:Disabled is the config's starting line, which several tests expect to survive an
        ' install.
        File.WriteAllText(configPath, "HIDE:Disabled" & vbNewLine)
        Registry.SetValue(Comm, "AutoRunCFG", configPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' With no earlier value, the value is deleted rather than set to Nothing. The constructor
        ' always wrote it, so DeleteValue finds it.
        If savedConfig Is Nothing Then
            Registry.LocalMachine.OpenSubKey("COMM", True).DeleteValue("AutoRunCFG")
        Else
            Registry.SetValue(Comm, "AutoRunCFG", savedConfig)
        End If
        For Each name As String In deviceFiles
            File.Delete(name)
        Next
        ' Directory.Delete without recursion fails on a non-empty folder, so the longest paths,
        ' which are the deepest, go first: "/Storage Card/Boot" (18 characters) is deleted before
        ' "/Storage Card" (13).
        For Each name As String In deviceFolders.OrderByDescending(Function(f) f.Length)
            Directory.Delete(name)
        Next
        ' The recursive delete also removes config.txt and the d1 and d2 folders made by the
        ' command-line test.
        Directory.Delete(folder, True)
    End Sub

    ' Puts an empty file into one of the device's folders for this test only.
    Private Sub PutOnDevice(ByVal name As String)
        ' This walks up from the file's folder and records each missing ancestor until one exists.
        ' For "/Storage Card/Boot/boot.cab" with no card folder, it records "/Storage Card/Boot"
        ' and "/Storage Card", then stops at the root.
        Dim folderOnDevice As String = Path.GetDirectoryName(name)
        Do Until Directory.Exists(folderOnDevice)
            deviceFolders.Add(folderOnDevice)
            folderOnDevice = Path.GetDirectoryName(folderOnDevice)
        Loop
        ' CreateDirectory makes every missing level in one call; the loop above only records them.
        Directory.CreateDirectory(Path.GetDirectoryName(name))
        File.WriteAllText(name, "")
        deviceFiles.Add(name)
    End Sub

    ' Starts Main with new controls and runs check once the form is shown; the form is closed after.
    Private Sub RunMain(ByVal check As Action, ByVal ParamArray args() As String)
        ' Every static non-public property of Module1 gets a new object of its declared type, made
        ' through its public parameterless constructor, so no test reuses a control disposed when
        ' an earlier form closed.
        For Each control As PropertyInfo In GetType(Module1).GetProperties(BindingFlags.Static Or BindingFlags.NonPublic)
            control.SetValue(Nothing, Activator.CreateInstance(control.PropertyType))
        Next
        ' These module fields are set back to start values so nothing from an earlier test's run
        ' leaks in. dirs gets upper bound 10, that is 11 empty entries.
        dirs = New String(10) {}
        dirsSpecified = False
        configtxt = Nothing
        doCarriers = False
        ' An exception thrown inside Shown would come up through Main's message loop. It is
        ' captured here and rethrown after Main returns, and ExceptionDispatchInfo keeps its
        ' original stack trace.
        Dim failure As ExceptionDispatchInfo = Nothing
        ' The handler goes on the form just created above, and Shown fires on its first display.
        ' Closing the form is what lets Main return.
        AddHandler form1.Shown, Sub()
                                    Try
                                        check()
                                    Catch ex As Exception
                                        failure = ExceptionDispatchInfo.Capture(ex)
                                    End Try
                                    ' Install already disposes the form, so Close is skipped then.
                                    If Not form1.IsDisposed Then form1.Close()
                                End Sub
        Main(args)
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ' The lines in Autorun.log, one for each start of the Autorun.exe stand-in.
    Private Function AutorunStarts() As Integer
        Dim autorunLog As String = Path.Combine(appdir, "Autorun.log")
        ' A missing log counts as zero starts.
        Return If(File.Exists(autorunLog), File.ReadAllLines(autorunLog).Length, 0)
    End Function

    ' Autorun.exe writes its line a little after Install returns; waits for it, so that no test
    ' counts the line of another one's start.
    Private Sub WaitForAutorun(ByVal starts As Integer)
        Dim waited As Integer = 0
        ' Polls every 100 ms for at most 51 rounds, about 5 seconds. Then it gives up and leaves
        ' the count to the caller's assertion.
        Do Until AutorunStarts() > starts Or waited > 50
            Threading.Thread.Sleep(100)
            waited += 1
        Loop
    End Sub

    Private Function Item(ByVal text As String) As ListViewItem
        ' Single throws on none or on more than one match, so each lookup also asserts the name is
        ' listed exactly once.
        Return listview1.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = text)
    End Function

    <Fact>
    Public Sub DeviceCheckReadsTheOemNameThroughCoredll()
        Dim oemName As String = Nothing
        RunMain(Sub() oemName = MyDevice.Device_OemInfo)
        ' The name read back is expected to have a NUL right after PA10A1. The variable is cleared
        ' only after Main has closed, and the same property then gives "0".
        Assert.StartsWith("PA10A1" & Chr(0), oemName)
        Environment.SetEnvironmentVariable("OEMINFO", Nothing)
        Assert.Equal("0", MyDevice.Device_OemInfo)
    End Sub

    <Fact>
    Public Sub InstallWritesTheConfigStartsAutorunAndRemovesTheStartupLink()
        PutOnDevice("/Windows/startup/tautoinstall.lnk")
        PutOnDevice("/Windows/a.cab")
        PutOnDevice("/Storage Card/card.cab")
        Dim starts As Integer = AutorunStarts()
        RunMain(Sub()
                    Item("a.cab").Checked = True
                    Item("card.cab").Checked = True
                    InstallMenu.PerformClick()
                End Sub)
        Assert.True(form1.IsDisposed)
        ' Expected order: the kept HIDE line, the \Windows cab as a CAB line, then the card's cab
        ' as a copy in two steps (CPY1 from the card, CPY2 to \Windows) followed by its CAB line,
        ' and RST: Reset last.
        Assert.Equal({"HIDE:Disabled", "CAB: \Windows\a.cab",
                      "CPY1:\Storage Card\card.cab", "CPY2:\Windows\card.cab", "CAB: \Windows\card.cab",
                      "RST: Reset"}, File.ReadAllLines(configPath))
        Assert.False(File.Exists("/Windows/startup/tautoinstall.lnk"))
        WaitForAutorun(starts)
        Assert.Equal(starts + 1, AutorunStarts())
    End Sub

    ''' <summary>
    ''' The card folder must not exist at start, so the red StorageNotFound item heads the list.
    ''' Selecting it while the folder is still absent leaves it in place. Once the cabs exist,
    ''' selecting it rescans and removes it.
    ''' </summary>
    <Fact>
    Public Sub DeviceFoldersAreListedAndTheMissingCardItemRescans()
        Assert.False(Directory.Exists("/Storage Card"))
        Dim cabs() As String = {"/Windows/a.cab", "/Storage Card/Boot/boot.cab", "/Storage Card/card.cab",
                                "/Extended_ROM/rom.cab", "/Extended_ROM2/rom2.cab", "/Extended ROM/rom3.cab"}
        RunMain(Sub()
                    Assert.Same(StorageNotFound, listview1.Items(0))
                    Assert.Equal(Color.Red, StorageNotFound.ForeColor)
                    StorageNotFound.Selected = True
                    Assert.Same(StorageNotFound, listview1.Items(0))
                    For Each cab As String In cabs
                        PutOnDevice(cab)
                    Next
                    StorageNotFound.Selected = True
                    Assert.DoesNotContain(StorageNotFound, listview1.Items.Cast(Of ListViewItem))
                    For Each cab As String In cabs
                        ' The second column shows the folder with backslashes and a trailing one:
                        ' "/Storage Card/Boot/boot.cab" gives "\Storage Card\Boot\". All three
                        ' Extended ROM spellings are covered.
                        Assert.Equal(Path.GetDirectoryName(cab).Replace("/", "\") & "\", Item(Path.GetFileName(cab)).SubItems(1).Text)
                    Next
                End Sub)
    End Sub

    <Fact>
    Public Sub CabsOfAllFoldersGivenOnTheCommandLineAreListed()
        Dim one As String = Path.Combine(folder, "d1")
        Dim two As String = Path.Combine(folder, "d2")
        Directory.CreateDirectory(one)
        Directory.CreateDirectory(two)
        File.WriteAllText(Path.Combine(one, "one.cab"), "")
        File.WriteAllText(Path.Combine(two, "two.cab"), "")
        RunMain(Sub()
                    Assert.Equal(one, Item("one.cab").SubItems(1).Text)
                    Assert.Equal(two, Item("two.cab").SubItems(1).Text)
                    Assert.Equal(2, listview1.Items.Count)
                End Sub, one, """" & two & """")
    End Sub

    <Fact>
    Public Sub ConfigCabLinesBecomeItemsAndOnlyOtherLinesAreKept()
        ' CAB lines with a path become items, and RST and EXEC lines with a path are dropped.
        ' Lines without a path, whatever their kind, stay in configtxt in their order.
        File.WriteAllLines(configPath, {"CAB: \Windows\old.cab", "RST: Reset", "EXEC: \Windows\tautoinstall.exe", "HIDE:Disabled",
                                        "CAB:nopath.cab", "EXEC:nopath.exe"})
        RunMain(Sub()
                    Assert.Equal(Color.SkyBlue, Item("old.cab").BackColor)
                    Assert.Equal("\Windows\old.cab", Item("old.cab").Tag)
                    Assert.Equal("HIDE:Disabled" & vbNewLine & "CAB:nopath.cab" & vbNewLine & "EXEC:nopath.exe" & vbNewLine, configtxt)
                End Sub)
    End Sub

    <Fact>
    Public Sub TheChosenCarrierIsInstalledFirst()
        PutOnDevice("/Windows/x.cpack")
        PutOnDevice("/Windows/y.cpack")
        Dim starts As Integer = AutorunStarts()
        RunMain(Sub()
                    Assert.Equal("Choose Your Carrier", carrierlist.Items(0))
                    ' Item 0 is the prompt. The cpack names, without extension, follow; they are
                    ' sorted here, so their listing order is not asserted.
                    Assert.Equal({"x", "y"}, carrierlist.Items.Cast(Of String).Skip(1).OrderBy(Function(name) name))
                    carrierlist.SelectedItem = "y"
                    InstallMenu.PerformClick()
                End Sub)
        WaitForAutorun(starts)
        ' Only the chosen carrier is written, as a CAB line after the kept HIDE line; x.cpack is
        ' not installed.
        Assert.Equal({"HIDE:Disabled", "CAB: \Windows\y.cpack", "RST: Reset"}, File.ReadAllLines(configPath))
    End Sub

    <Fact>
    Public Sub OptionsSelectAllNoneAndRefreshKeepConfigLinesOnce()
        PutOnDevice("/Windows/a.cab")
        PutOnDevice("/Windows/b.cab")
        Dim starts As Integer = AutorunStarts()
        RunMain(Sub()
                    CheckAll.PerformClick()
                    Assert.All(listview1.Items.Cast(Of ListViewItem), Sub(i) Assert.True(i.Checked))
                    unCheckAll.PerformClick()
                    Assert.All(listview1.Items.Cast(Of ListViewItem), Sub(i) Assert.False(i.Checked))
                    refreshMenu.PerformClick()
                    ' Refresh must rebuild the list without doubling items that were already
                    ' there.
                    Assert.Equal(1, listview1.Items.Cast(Of ListViewItem).Count(Function(i) i.Text = "a.cab"))
                    ' With no storage card, Select All ticks its red item too.
                    Assert.Same(StorageNotFound, listview1.Items(0))
                    CheckAll.PerformClick()
                    InstallMenu.PerformClick()
                End Sub)
        WaitForAutorun(starts)
        ' Lines are sorted ordinally because their order is not asserted here. C, H and R sort in
        ' that order, and HIDE:Disabled must appear once despite the refresh.
        Assert.Equal({"CAB: \Windows\a.cab", "CAB: \Windows\b.cab", "HIDE:Disabled", "RST: Reset"},
                     File.ReadAllLines(configPath).OrderBy(Function(line) line, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub RefreshKeepsTheLinesOfANewConfig()
        File.WriteAllText(configPath, "")
        Dim starts As Integer = AutorunStarts()
        RunMain(Sub()
                    ' As Yes to the new config prompt leaves it: an empty file, its lines in configtxt.
                    configtxt = "HIDE:Disabled" & vbNewLine & "LOCK:Disabled" & vbNewLine
                    refreshMenu.PerformClick()
                    InstallMenu.PerformClick()
                End Sub)
        WaitForAutorun(starts)
        ' After the refresh, the lines put in configtxt are written ahead of RST: Reset.
        Assert.Equal({"HIDE:Disabled", "LOCK:Disabled", "RST: Reset"}, File.ReadAllLines(configPath))
    End Sub
End Class
