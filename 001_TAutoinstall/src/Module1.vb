Imports System.Reflection
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Module Module1
    Public configfile As String = ""
    Public dirs(10) As String      'writable directories
    Public dirsSpecified As Boolean = False
    Public configtxt As String
    Public autorun As String
    Public doCarriers As Boolean = False 'Do carrier chooser or not.
    Public exited As Boolean
    ''' <summary>
    ''' The program's folder as a plain path, from the CodeBase URI; Autorun.exe and a new
    ''' config.txt are looked up relative to it.
    ''' </summary>
    Public appdir As String = System.IO.Path.GetDirectoryName(New Uri([Assembly].GetExecutingAssembly().GetName().CodeBase).LocalPath)

    Friend WithEvents form1 As New Form
    Friend WithEvents listview1 As New ListView
    Friend WithEvents label1 As New Label
    Friend WithEvents menu1 As New MainMenu
    Friend WithEvents OptionsMenu As New MenuItem
    Friend WithEvents CheckAll As New MenuItem
    Friend WithEvents unCheckAll As New MenuItem
    Friend WithEvents ExitMenu As New MenuItem
    Friend WithEvents InstallMenu As New MenuItem
    Friend WithEvents refreshMenu As New MenuItem
    Friend WithEvents carrierlist As New ComboBox
    Friend WithEvents StorageNotFound As New ListViewItem

    <DllImport("coredll", EntryPoint:="Sleep", ExactSpelling:=True, CharSet:=CharSet.Ansi, setLastError:=True)> _
    Private Sub sapiSleep(ByVal dwMilliseconds As Integer)
    End Sub

    ''' <summary>
    ''' Values of zero or less return at once without calling the native Sleep.
    ''' </summary>
    Public Sub sSleep(ByVal lngMilliSec As Long)
        'this had to be done because DllImport can't workto a sub in a namespace
        If lngMilliSec > 0 Then
            sapiSleep(lngMilliSec)
        End If
    End Sub

    Sub Main(ByVal cmdArgs() As String)
        Try
            If cmdArgs.Length > 0 Then
                ' Each argument is taken as a directory to scan; quote characters are removed
                ' later in loadlist.
                dirs = cmdArgs
                dirsSpecified = True
            End If

            'set up main form
            form1.Text = "Northwind Autoinstall"

            'this is the listview that lists the cabs
            listview1.Name = "listview1"

            'determines look of the listview
            listview1.View = View.Details

            'give the ability to click on column headers
            listview1.HeaderStyle = ColumnHeaderStyle.Clickable

            'add the first column header
            Dim colNew As ColumnHeader = New ColumnHeader
            colNew.Text = "Cab"
            colNew.Width = 150

            'add the second column header
            Dim colNew2 As ColumnHeader = New ColumnHeader
            colNew2.Text = "Folder"
            colNew2.Width = 300

            'set position and size
            listview1.Top = 20
            listview1.Width = form1.Width
            ' 46 pixels are left below the list.
            listview1.Height = form1.Height - 46
            listview1.CheckBoxes = True

            listview1.Columns.Add(colNew)
            listview1.Columns.Add(colNew2)
            label1.Text = " Select cabs to install:"
            label1.Width = form1.Width

            form1.Controls.Add(label1)
            form1.Controls.Add(listview1)

            'create the menu that appears along the top
            Call createMenu()
            form1.ControlBox = False
            ' SystemParametersInfo fills a fixed 129-byte buffer, so the decoded string carries
            ' padding characters; Chr(0), Chr(8) and the U+FFFD that the odd last byte decodes to
            ' are stripped so Select Case can match exact OEM names.
            Dim myOInfo As String = MyDevice.Device_OemInfo.Replace(Chr(0), "").Replace(Chr(8), "").Replace(ChrW(&HFFFD), "")
            Select Case myOInfo
                Case "TITA100"
                    ' Blocks the UI thread for 5000 ms before the form is shown.
                    sSleep(5000)
                Case "PA10A1"

                Case Else
                    ' Any OEM string not listed above lands here, including "0", which
                    ' Device_OemInfo returns when the query fails.
                    Registry.SetValue("HKEY_LOCAL_MACHINE\Security\Policies\Policies", "0000101a", 1)
                    MsgBox("You have an untested device." & vbNewLine & "(" & myOInfo & ")")
            End Select
            Application.Run(form1)
        Catch ex As Exception
            MsgBox("TAutoinstall couldn't initialize." & vbNewLine & ex.Message)
        End Try
    End Sub

    'This one runs when the form is loaded
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles form1.Load
        ' Empty when the value is missing; readConfig then offers to create a config file.
        configfile = Registry.GetValue("HKEY_LOCAL_MACHINE\COMM\", "AutoRunCFG", "")

        ' A .cpack file in \Windows\ turns on the carrier chooser; label and list move down to
        ' make room for the combo box.
        If IO.Directory.GetFiles("\Windows\", "*.cpack").Length > 0 Then
            doCarriers = True
            'We have cpacks! must be a tmate.

            carrierlist.DropDownStyle = ComboBoxStyle.DropDownList
            carrierlist.Width = 240
            carrierlist.Items.Add("Choose Your Carrier")
            For Each cpack As String In IO.Directory.GetFiles("\Windows\", "*.cpack")
                carrierlist.Items.Add(IO.Path.GetFileNameWithoutExtension(cpack))
            Next
            carrierlist.SelectedItem = "Choose Your Carrier"
            carrierlist.Top = 0
            label1.Top = 21
            form1.Controls.Add(carrierlist)
            listview1.Top = 40
        End If

        'Show the listview
        loadlist()

    End Sub

    'Set up the listview with cabs
    Public Sub loadlist()
        'we are here if dirsSpecified = false

        If Not dirsSpecified Then


            'Add cabs in the Windows directory
            Try
                ' Each folder has its own Try so a missing folder skips only that folder.
                For Each fi As String In IO.Directory.GetFiles("\Windows\", "*.cab")
                    Dim item As ListViewItem = New ListViewItem
                    item.Text = IO.Path.GetFileName(fi)
                    item.SubItems.Add("\Windows\")
                    item.Tag = fi
                    listview1.Items.Add(item)
                Next
            Catch
            End Try

            'Add cabs in the Storage card Boot directory
            Try
                For Each fi As String In IO.Directory.GetFiles("\Storage Card\Boot\", "*.cab")
                    Dim item As ListViewItem = New ListViewItem
                    item.Text = IO.Path.GetFileName(fi)
                    item.SubItems.Add("\Storage Card\Boot\")
                    item.Tag = fi
                    listview1.Items.Add(item)
                Next
            Catch
            End Try

            Try
                For Each fi As String In IO.Directory.GetFiles("\Storage Card\", "*.cab")
                    Dim item As ListViewItem = New ListViewItem
                    item.Text = IO.Path.GetFileName(fi)
                    item.SubItems.Add("\Storage Card\")
                    item.Tag = fi
                    listview1.Items.Add(item)
                Next
            Catch
                ' Only a missing storage card adds a marker item, inserted at index 0 so it is
                ' seen first.
                StorageNotFound.Text = "SD Not Found. Click to retry."
                StorageNotFound.ForeColor = Color.Red
                listview1.Items.Insert(0, StorageNotFound)
            End Try

            'Add Extended ROM cabs
            Try
                For Each fi As String In IO.Directory.GetFiles("\Extended_ROM\", "*.cab")
                    Dim item As ListViewItem = New ListViewItem
                    item.Text = IO.Path.GetFileName(fi)
                    item.SubItems.Add("\Extended_ROM\")
                    item.Tag = fi
                    listview1.Items.Add(item)
                Next
            Catch
            End Try

            Try
                For Each fi As String In IO.Directory.GetFiles("\Extended_ROM2\", "*.cab")
                    Dim item As ListViewItem = New ListViewItem
                    item.Text = IO.Path.GetFileName(fi)
                    item.SubItems.Add("\Extended_ROM2\")
                    item.Tag = fi
                    listview1.Items.Add(item)
                Next
            Catch
            End Try

            Try
                For Each fi As String In IO.Directory.GetFiles("\Extended ROM\", "*.cab")
                    Dim item As ListViewItem = New ListViewItem
                    item.Text = IO.Path.GetFileName(fi)
                    item.SubItems.Add("\Extended ROM\")
                    item.Tag = fi
                    listview1.Items.Add(item)
                Next
            Catch
            End Try

            ' Runs after scanning so CAB entries from the config file appear after the cabs found
            ' on disk.
            readConfig()
        Else
            'we are here if dirsSpecified is true and dirs is populated

            'call readcabs to read cabs and then readConfig
            For Each dir As String In dirs
                readcabs(dir.Replace("""", ""))
            Next

            readConfig()

        End If


    End Sub

    'Click on listview item in case it is the "Not Found"
    Public Sub listviewitemclick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listview1.SelectedIndexChanged
        'if we clicked on the "SD Not Found. Click to retry." item
        If listview1.SelectedIndices.Count > 0 AndAlso listview1.Items.Item(listview1.SelectedIndices(0)) Is StorageNotFound Then
            ' loadlist only appends, so the list is cleared first; this also removes the shared
            ' marker item so it can be inserted again, unselected so that the next click on it
            ' selects it anew.
            StorageNotFound.Selected = False
            listview1.Items.Clear()
            loadlist()
        End If
    End Sub

    'read the cabs of a directory given on the command line
    Public Sub readcabs(ByVal dir As String)
        'add the cabs of this directory
        Try
            ' A directory that can't be listed is skipped silently.
            For Each fi As String In IO.Directory.GetFiles(dir, "*.cab")
                Dim item As ListViewItem = New ListViewItem
                item.Text = IO.Path.GetFileName(fi)
                item.SubItems.Add(dir)
                item.Tag = fi
                listview1.Items.Add(item)
            Next
        Catch
        End Try
    End Sub

    'here we go ahead and read the config file, and add it to configtxt
    'readConfig is called from loadlist
    Public Sub readConfig(Optional ByVal newconfig As Boolean = False)

        'if no config file is known, we offer to make a new one
        'if we don't create a new config file, then just exit now

        Dim readit As IO.StreamReader = Nothing
        Try
            ' Registry.GetValue gives Nothing when the COMM key is absent, and Nothing = "" is
            ' True in VB, so a missing key also reaches this prompt.
            If configfile = "" Then 'read from the registry in Form1_Load. must be populated
                Select Case MsgBox("Config file not specified in the registry." & vbNewLine & "Create a new one in the current directory?" & vbNewLine & "Choose 'No' to cancel autoinstall.", MsgBoxStyle.YesNo)
                    ' MsgBox returns MsgBoxResult, whose Yes and No values equal DialogResult.Yes
                    ' and .No, so these cases match.
                    Case DialogResult.Yes
                        configfile = appdir & "\config.txt"
                        ' Creates an empty file only; configtxt stays in memory and is written to
                        ' the file when Install is chosen.
                        Dim filedesc As IO.FileStream = IO.File.Create(configfile)
                        configtxt = "HIDE:Disabled" & vbNewLine
                        configtxt = configtxt & "LOCK:Disabled" & vbNewLine
                        filedesc.Close()
                        Registry.SetValue("HKEY_LOCAL_MACHINE\COMM", "AutoRunCFG", configfile)
                    Case DialogResult.No
                        form1.Close()
                        Exit Sub
                End Select
            Else 'there IS a config file, so we'll go ahead read it
                ' Rebuilds configtxt from the file: CAB lines become highlighted list items
                ' instead of text, RST reset lines and EXEC lines for tautoinstall.exe are
                ' dropped, and every other line is kept in order. Install appends a single RST:
                ' Reset at the end. A file still empty is a new one whose lines wait in configtxt.
                readit = New IO.StreamReader(configfile)
                If Not readit.EndOfStream Then configtxt = ""
                While Not readit.EndOfStream
                    Dim q As String = readit.ReadLine
                    If Not q Is Nothing Then
                        If q.StartsWith("CAB:") And q.Contains("\") Then
                            Dim item As ListViewItem = New ListViewItem
                            ' The path starts at the first backslash, e.g. "CAB: \Windows\a.cab"
                            ' gives Text "a.cab" and Tag "\Windows\a.cab". A CAB: line with no
                            ' backslash has no path and is kept as it is, like other lines.
                            item.Text = IO.Path.GetFileName(q.Substring(q.IndexOf("\")).Trim)
                            item.Tag = q.Substring(q.IndexOf("\")).Trim
                            item.BackColor = Color.SkyBlue
                            listview1.Items.Add(item)
                        ElseIf q.ToLower.Trim = "rst: reset" Or q.ToLower.Trim = "rst:reset" Then
                            'do nothing
                        ElseIf q.StartsWith("EXEC:") Then
                            If q.ToLower.EndsWith("tautoinstall.exe") Then
                                'do nothing
                            Else
                                configtxt = configtxt & q & vbNewLine
                            End If
                        Else
                            configtxt = configtxt & q & vbNewLine
                        End If
                    End If
                End While
                readit.Close()
            End If
        Catch ex As Exception
            'if we get to this doorway, then the config file could not be read.
            If Not readit Is Nothing Then readit.Close()

            Select Case MsgBox("Config file (" & configfile & ") for autorun.exe was not found." & vbNewLine & "Create a new config file where it should be?" & vbNewLine & "Choose 'No' to exit autoinstall.", MsgBoxStyle.YesNo)
                    'DialogResults.Yes or .No
                Case DialogResult.Yes
                    'RESULTS ARE .YES
                    Dim filedesc As IO.FileStream = IO.File.Create(configfile)
                    configtxt = "HIDE:Disabled" & vbNewLine
                    configtxt = configtxt & "LOCK:Disabled" & vbNewLine
                    filedesc.Close()
                Case DialogResult.No
                    form1.Close()
            End Select
        End Try

    End Sub

    'creates the main menu on form1
    Public Sub createMenu()
        'create the InstallMenu and exit menu,
        'add them to the main menu
        'add the main menu to form1
        InstallMenu.Text = "Install"
        OptionsMenu.Text = "Options"
        unCheckAll.Text = "Select None"
        CheckAll.Text = "Select All"
        refreshMenu.Text = "Refresh List"
        ExitMenu.Text = "Exit"
        OptionsMenu.MenuItems.Add(CheckAll)
        OptionsMenu.MenuItems.Add(unCheckAll)
        OptionsMenu.MenuItems.Add(refreshMenu)
        OptionsMenu.MenuItems.Add(ExitMenu)
        menu1.MenuItems.Add(OptionsMenu)
        menu1.MenuItems.Add(InstallMenu)
        form1.Menu = menu1
    End Sub

    Private Sub InstallMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InstallMenu.Click
        ' Autorun.exe must sit beside this program. Answering Yes in the else branch does nothing,
        ' leaving the form open so Install can be tried again.
        If IO.File.Exists(appdir & "\Autorun.exe") Then

            'set ostring to it
            Dim ostring As String = ""
            If doCarriers = True Then
                ' The placeholder entry blocks Install until a real carrier is picked; the
                ' carrier's cpack CAB line is written before any checked cabs.
                If carrierlist.SelectedItem <> "Choose Your Carrier" Then
                    ostring = ostring & "CAB: \Windows\" & carrierlist.SelectedItem.ToString & ".cpack" & vbNewLine
                Else
                    MsgBox("You must choose your carrier from the list")
                    Exit Sub
                End If
            End If

            For Each i As ListViewItem In listview1.Items
                ' The red marker item of a missing storage card is no cab.
                If i.Checked And Not i Is StorageNotFound Then
                    ' Mono lists "\Windows\/a.cab" where the device lists "\Windows\a.cab".
                    Dim fullname As String = CStr(i.Tag).Replace("\/", "\")
                    Dim filename As String = IO.Path.GetFileName(fullname)

                    ' Removing the file name leaves the folder, compared case-insensitively. A cab
                    ' outside \Windows\ gets a copy pair, e.g. "\Storage Card\a.cab" gives
                    ' CPY1:\Storage Card\a.cab, CPY2:\Windows\a.cab, then CAB: \Windows\a.cab.
                    If fullname.Replace(IO.Path.GetFileName(fullname), "").ToLower <> "\windows\" Then
                        ostring = ostring & "CPY1:" & fullname & vbNewLine
                        ostring = ostring & "CPY2:\Windows\" & filename & vbNewLine
                    End If
                    ostring = ostring & "CAB: \Windows\" & filename & vbNewLine

                    ' DoEvents repaints so each processed item turns green during the loop.
                    i.BackColor = Color.LightGreen
                    Application.DoEvents()
                End If
            Next

            ' Written without a newline; WriteLine below ends the file with one.
            ostring = ostring & "RST: Reset"

            'we add ostring to our configfile
            configtxt = configtxt & ostring

            'write all to configfile
            Dim writeit As New IO.StreamWriter(configfile)
            ' Overwrites the whole config file with configtxt.
            writeit.WriteLine(configtxt)
            writeit.Flush()
            writeit.Close()

            'execute Autorun
            If doCarriers = True Then
                Process.Start(appdir & "\Autorun.exe", "")
            Else
                Process.Start(appdir & "\Autorun.exe", "")
            End If

            'Delete our autorun shortcut so that we don't risk a bootloop!
            Dim filePath As String = "\windows\startup\tautoinstall.lnk"

            If IO.File.Exists(filePath) Then
                Dim fi As New IO.FileInfo(filePath)
                Try
                    ' Attributes are reset first so read-only, hidden or system flags don't block
                    ' deletion; a failed delete is ignored.
                    fi.Attributes = IO.FileAttributes.Normal
                    IO.File.Delete(filePath)
                Catch
                    'do nothing
                End Try
            End If

            'close the program
            form1.Close()
        Else
            Select Case MsgBox(appdir & "\Autorun.exe was not found." & vbNewLine & "Would you like to correct this and try installing again?", MsgBoxStyle.YesNo)
                Case DialogResult.Yes

                Case DialogResult.No
                    form1.Close()
            End Select


        End If
    End Sub

    Private Sub CheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAll.Click
        For Each i As ListViewItem In listview1.Items
            i.Checked = True
        Next
    End Sub

    Private Sub unCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles unCheckAll.Click
        For Each i As ListViewItem In listview1.Items
            i.Checked = False
        Next
    End Sub

    Private Sub ExitMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitMenu.Click
        Dim feedback As DialogResult = MsgBox("It is recommended that you click 'Install' even if no cabs are selected." & vbNewLine & "Exit anyway?", MsgBoxStyle.YesNo, "Exit?")
        Select Case feedback
            Case DialogResult.Yes
                form1.Close()
        End Select
    End Sub

    'refresh the list of cabs
    Private Sub refreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refreshMenu.Click
        listview1.Items.Clear()
        loadlist()
    End Sub

    'Identify what device we're in.
    Class MyDevice
        Private Const SPI_GETOEMINFO As Integer = 258

        <DllImport("coredll", EntryPoint:="SystemParametersInfo")> _
        Private Shared Function SystemParametersInfo(ByVal uiAction As Integer, _
            ByVal uiParam As Integer, ByVal pvParam() As Byte, ByVal fWinIni As Integer) As Boolean
        End Function

        Public Shared ReadOnly Property Device_OemInfo() As String

            Get

                ' VB array bounds are inclusive, so this is 129 bytes; the first four then hold
                ' the length 129 before the call.
                Dim bytPv() As Byte = New Byte(128) {}

                'Get the length of the bytPv array

                Dim intByteLength As Integer = bytPv.Length

                'Get the defined length of the information to

                '   be retrieved from the SystemParametersInfo

                '   function

                BitConverter.GetBytes(intByteLength).CopyTo(bytPv, 0)

                'Set the booloperationsuccessful flag based on

                '   the success of calling the SystemParamtersInfo

                '   function

                Dim booloperationsuccessful As Boolean

                Try

                    booloperationsuccessful = SystemParametersInfo(SPI_GETOEMINFO, intByteLength, bytPv, 0)

                Catch ex As Exception

                    booloperationsuccessful = False

                    ' Rethrown as a plain Exception; Main's outer Catch turns it into the
                    ' "couldn't initialize" message.
                    Throw New Exception(ex.ToString)

                End Try

                'Define the string of information to be returned

                Dim strinfo As String

                'Determine whether the call to the method was successful

                If booloperationsuccessful Then

                    ' Decodes the whole buffer, not just the returned text, which is why callers
                    ' strip padding characters.
                    strinfo = System.Text.Encoding.Unicode.GetString(bytPv, 0, intByteLength)

                    Return strinfo

                Else

                    Return "0"

                End If

            End Get

        End Property

    End Class

End Module
