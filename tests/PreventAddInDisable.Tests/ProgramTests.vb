''' <summary>
''' Runs the built program under Mono as an installer or a user starts it. Every test's HKCU and
''' HKLM are Mono's registry stores in a fresh scratch folder, named before the program starts.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    Private Const EngineKeyName As String = "ElnetoSoftwareEngine.Connect"
    ''' <summary>
    ''' Each test instance creates its own random folder under the temp path as soon as it is
    ''' constructed, so the stores of different tests never meet; xUnit builds a new instance for
    ''' each test.
    ''' </summary>
    Private ReadOnly m_scratch As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' This is not ReadOnly because the machine-hive failure test points it at a plain file before
    ''' the program starts.
    ''' </summary>
    Private m_machineStore As String = Path.Combine(m_scratch, "machine")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so it removes both registry stores along with anything a test
        ' copied in.
        Directory.Delete(m_scratch, True)
    End Sub

    Private Function Start(ByVal arguments As String) As Process
        ' The assembly's CodeBase is a file URI, so LocalPath turns it into a path, which is then
        ' quoted in case it contains spaces.
        Dim info As New ProcessStartInfo("mono", """" & New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath & """ " & arguments)
        ' Environment variables can only be set when the shell is not used to start the process.
        info.UseShellExecute = False
        ' Mono keeps the user's registry under HOME/.mono/registry, so this keeps HKCU inside the
        ' scratch folder (see KeyFolder).
        info.EnvironmentVariables("HOME") = m_scratch
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = m_machineStore
        Return Process.Start(info)
    End Function

    Private Shared Sub AssertEnds(ByVal program As Process, ByVal what As String)
        ' A hung program is killed so it does not outlive the test, and the test still fails on
        ' the next assert; the exit code is checked only after the program has ended.
        Dim ended As Boolean = program.WaitForExit(60000)
        If Not ended Then program.Kill()
        Assert.True(ended, what & " did not end")
        Assert.Equal(0, program.ExitCode)
    End Sub

    Private Sub RunHidden()
        Using program As Process = Start("/silent")
            AssertEnds(program, "the hidden run")
        End Using
    End Sub

    ''' <summary>
    ''' Mono keeps each key as a folder with a lower-case name, and its values in values.xml.
    ''' </summary>
    Private Function KeyFolder(ByVal hklm As Boolean, ByVal keyPath As String) As String
        Dim store As String = If(hklm, Path.Combine(m_machineStore, "LocalMachine"), Path.Combine(m_scratch, ".mono", "registry", "CurrentUser"))
        ' Lower-casing and swapping separators turn a nested key into nested folders, so
        ' "Software\Microsoft" becomes software/microsoft; a trailing backslash is harmless.
        Return Path.Combine(store, keyPath.ToLowerInvariant().Replace("\"c, Path.DirectorySeparatorChar))
    End Function

    ''' <summary>
    ''' Gives the value as type:data, for example "int:3", or Nothing when it is missing.
    ''' </summary>
    Private Function GetValue(ByVal hklm As Boolean, ByVal keyPath As String, ByVal name As String) As String
        Dim values As String = Path.Combine(KeyFolder(hklm, keyPath), "values.xml")
        If File.Exists(values) Then
            ' The first value element whose name attribute matches wins, so <value
            ' name="LoadBehavior" type="int">2</value> gives "int:2"; a missing file or no match
            ' falls through to Nothing.
            For Each value As XElement In XDocument.Load(values).Root.Elements("value")
                If value.@name = name Then Return value.@type & ":" & value.Value
            Next
        End If
        Return Nothing
    End Function

    Private Sub AssertEntriesUnder(ByVal hklm As Boolean, ByVal softwareKey As String)
        ' The softwareKey ends in a backslash, so "Software\WOW6432Node\" joins straight onto
        ' "Policies\...".
        Assert.Equal("string:2", GetValue(hklm, softwareKey & "Policies\Microsoft\Office\16.0\Outlook\Resiliency\AddinList", EngineKeyName))
        Dim addInKey As String = softwareKey & "Microsoft\Office\Outlook\Addins\" & EngineKeyName
        Assert.Equal("int:3", GetValue(hklm, addInKey, "LoadBehavior"))
        Assert.Equal("string:Elneto Software Outlook Add-Ins Engine", GetValue(hklm, addInKey, "FriendlyName"))
        Assert.Equal("string:Elneto Software Outlook Add-Ins", GetValue(hklm, addInKey, "Description"))
    End Sub

    <Fact>
    Public Sub HiddenRunWithNoRegistrationFoundWritesBothHives()
        Dim userResiliency As String = "Software\Microsoft\Office\16.0\Outlook\Resiliency\"
        ' DisabledItems is created beforehand so that its absence afterwards shows the program
        ' deleted it.
        Directory.CreateDirectory(KeyFolder(False, userResiliency & "DisabledItems"))

        RunHidden()

        AssertEntriesUnder(True, "Software\WOW6432Node\")
        ' The user's Office keys are not redirected, so HKCU gets no 32-bit node.
        AssertEntriesUnder(False, "Software\")
        Assert.False(Directory.Exists(KeyFolder(False, "Software\WOW6432Node")))
        Assert.False(Directory.Exists(KeyFolder(False, userResiliency & "DisabledItems")))
        Assert.Equal("int:1", GetValue(False, userResiliency & "DoNotDisableAddinList", EngineKeyName))
    End Sub

    <Fact>
    Public Sub HiddenRunUsesTheRegistrationItFindsAndResetsResiliency()
        Dim addInKey As String = "Software\Microsoft\Office\Outlook\Addins\" & EngineKeyName
        ' The seeded registration has LoadBehavior 2 and no FriendlyName. After the run,
        ' LoadBehavior 3 with FriendlyName still missing shows the found key was updated rather
        ' than fully rewritten.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(KeyFolder(False, addInKey)).FullName, "values.xml"), "<values><value name=""LoadBehavior"" type=""int"">2</value></values>")
        For Each version As String In {"15.0", "16.0"}
            Directory.CreateDirectory(KeyFolder(False, "Software\Microsoft\Office\" & version & "\Outlook\Resiliency\DisabledItems"))
            Directory.CreateDirectory(KeyFolder(False, "Software\Microsoft\Office\" & version & "\Outlook\Resiliency\CrashingAddinList"))
        Next
        ' Only the 15.0 policy key exists, and the final two asserts expect the program to write
        ' there and not create a 16.0 one.
        Directory.CreateDirectory(KeyFolder(False, "Software\Policies\Microsoft\Office\15.0\Outlook\Resiliency\AddinList"))

        RunHidden()

        ' When the registration is found in HKCU, neither hive gains a 32-bit node.
        Assert.False(Directory.Exists(KeyFolder(False, "Software\WOW6432Node")))
        Assert.False(Directory.Exists(KeyFolder(True, "Software\WOW6432Node")))
        Assert.Equal("int:3", GetValue(False, addInKey, "LoadBehavior"))
        Assert.Null(GetValue(False, addInKey, "FriendlyName"))
        For Each version As String In {"15.0", "16.0"}
            Dim resiliency As String = "Software\Microsoft\Office\" & version & "\Outlook\Resiliency\"
            Assert.False(Directory.Exists(KeyFolder(False, resiliency & "DisabledItems")))
            Assert.False(Directory.Exists(KeyFolder(False, resiliency & "CrashingAddinList")))
            Assert.Equal("int:1", GetValue(False, resiliency & "DoNotDisableAddinList", EngineKeyName))
            ' "EngineKeyName\dtype" is the name of a value, not a subkey, because it goes to
            ' GetValue as the name.
            Assert.Equal("int:0", GetValue(False, resiliency & "NotificationReminderAddinData", EngineKeyName & "\dtype"))
            ' A hex literal with its top bit set is a negative Integer in Visual Basic, so the
            ' expected text holds that signed number.
            Assert.Equal("int:" & &H967A844D, GetValue(False, resiliency & "NotificationReminderAddinData", EngineKeyName))
        Next
        Assert.Equal("string:2", GetValue(False, "Software\Policies\Microsoft\Office\15.0\Outlook\Resiliency\AddinList", EngineKeyName))
        Assert.False(Directory.Exists(KeyFolder(False, "Software\Policies\Microsoft\Office\16.0")))
    End Sub

    <Fact>
    Public Sub HiddenRunStillWritesTheUserHiveWhenTheMachineHiveFails()
        ' A plain file where the machine store should be leaves Mono unable to create HKLM
        ' folders, yet the run must still exit with 0.
        m_machineStore = Path.Combine(m_scratch, "plain-file")
        File.WriteAllText(m_machineStore, "")

        RunHidden()

        AssertEntriesUnder(False, "Software\")
    End Sub

    <Fact>
    Public Sub CancelClosesTheWindowAndWritesNothing()
        Using program As Process = Start("")
            ' Cancel is 95 by 26 at (256, 106) on the form.
            Using click As Process = Process.Start("xdotool", "search --sync --onlyvisible --name Prevent mousemove --window %1 300 119 click 1")
                click.WaitForExit(60000)
            End Using
            AssertEnds(program, "the window")
        End Using

        ' Neither registry store exists, so Cancel wrote to no hive at all.
        Assert.False(Directory.Exists(Path.Combine(m_scratch, ".mono", "registry")))
        Assert.False(Directory.Exists(m_machineStore))
    End Sub

    <Fact>
    Public Sub DetectAndExitOutlookProcessesEndsAProcessOfOneOfItsNames()
        Dim teo As String = Path.Combine(m_scratch, "teo")
        ' The copy of sleep runs under the name teo, which this test expects the method to end.
        File.Copy("/bin/sleep", teo)
        Using running As Process = Process.Start(teo, "60")
            Using form As New frmMain()
                form.DetectAndExitOutlookProcesses()
            End Using
            ' sleep would run for 60 seconds, so an exit within 10 shows it was ended.
            Assert.True(running.WaitForExit(10000))
        End Using
    End Sub
End Class
