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
    Private ReadOnly savedConfig As Object = Registry.GetValue(Comm, "AutoRunCFG", Nothing)
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly configPath As String = Path.Combine(folder, "config.txt")
    Private ReadOnly deviceFiles As New List(Of String)

    Public Sub New()
        Environment.SetEnvironmentVariable("OEMINFO", "PA10A1")
        Directory.CreateDirectory(folder)
        File.WriteAllText(configPath, "HIDE:Disabled" & vbNewLine)
        Registry.SetValue(Comm, "AutoRunCFG", configPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name As String In deviceFiles
            File.Delete(name)
        Next
        If savedConfig Is Nothing Then
            Registry.LocalMachine.OpenSubKey("COMM", True).DeleteValue("AutoRunCFG")
        Else
            Registry.SetValue(Comm, "AutoRunCFG", savedConfig)
        End If
        Directory.Delete(folder, True)
    End Sub

    ' Puts an empty file into one of the device's folders for this test only.
    Private Sub PutOnDevice(ByVal name As String)
        File.WriteAllText(name, "")
        deviceFiles.Add(name)
    End Sub

    ' Starts Main with new controls and runs check once the form is shown; the form is closed after.
    Private Sub RunMain(ByVal check As Action, ByVal ParamArray args() As String)
        For Each control As PropertyInfo In GetType(Module1).GetProperties(BindingFlags.Static Or BindingFlags.NonPublic)
            control.SetValue(Nothing, Activator.CreateInstance(control.PropertyType))
        Next
        dirs = New String(10) {}
        dirsSpecified = False
        configtxt = Nothing
        doCarriers = False
        Dim failure As ExceptionDispatchInfo = Nothing
        AddHandler form1.Shown, Sub()
                                    Try
                                        check()
                                    Catch ex As Exception
                                        failure = ExceptionDispatchInfo.Capture(ex)
                                    End Try
                                    If Not form1.IsDisposed Then form1.Close()
                                End Sub
        Main(args)
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    Private Function Item(ByVal text As String) As ListViewItem
        Return listview1.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = text)
    End Function

    <Fact>
    Public Sub DeviceCheckReadsTheOemNameThroughCoredll()
        Dim oemName As String = Nothing
        RunMain(Sub() oemName = MyDevice.Device_OemInfo)
        Assert.StartsWith("PA10A1" & Chr(0), oemName)
        Environment.SetEnvironmentVariable("OEMINFO", Nothing)
        Assert.Equal("0", MyDevice.Device_OemInfo)
    End Sub

    <Fact>
    Public Sub InstallWritesTheConfigStartsAutorunAndRemovesTheStartupLink()
        PutOnDevice("/Windows/startup/tautoinstall.lnk")
        PutOnDevice("/Windows/t7.cab")
        Dim autorunLog As String = Path.Combine(appdir, "Autorun.log")
        Dim starts As Integer = If(File.Exists(autorunLog), File.ReadAllLines(autorunLog).Length, 0)
        RunMain(Sub()
                    Item("t7.cab").Checked = True
                    InstallMenu.PerformClick()
                End Sub)
        Assert.True(form1.IsDisposed)
        Assert.Contains("CAB: \Windows\t7.cab", File.ReadAllLines(configPath))
        Assert.Equal("RST: Reset", File.ReadAllLines(configPath).Last())
        Assert.False(File.Exists("/Windows/startup/tautoinstall.lnk"))
        Dim waited As Integer = 0
        Do Until File.Exists(autorunLog) AndAlso File.ReadAllLines(autorunLog).Length > starts Or waited > 50
            Threading.Thread.Sleep(100)
            waited += 1
        Loop
        Assert.Equal(starts + 1, File.ReadAllLines(autorunLog).Length)
    End Sub
End Class
