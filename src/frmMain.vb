Option Strict Off
Option Explicit On
''' <summary>
''' The whole run happens on the UI thread, so the DoEvents calls are what let the progress label
''' repaint between steps.
''' </summary>
Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Set only in cmdContinue_Click when the debugging box is checked, and it gates every
    ''' MyMsgBox prompt.
    ''' </summary>
    Private m_showErrorMessages As Boolean
	''' <summary>
	''' Holds the button result of the last prompt MyMsgBox actually displayed, converted from the
	''' MsgBoxResult number by CType.
	''' </summary>
	Private m_waitForResponse As System.Windows.Forms.DialogResult

    ''' <summary>
    ''' &amp;H literals that fit in 32 bits are Integer, so these hive values are negative;
    ''' DeleteKey compares its Integer hive argument against them directly.
    ''' </summary>
    Private Const HKEY_CLASSES_ROOT = &H80000000
    Private Const HKEY_CURRENT_USER = &H80000001
    Private Const HKEY_LOCAL_MACHINE = &H80000002
    Private Const KEY_ALL_ACCESS = &H3F

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' A failure while setting up the form is ignored, so the unattended path below still runs.
        On Error Resume Next

        m_showErrorMessages = False
        chkShowDebuggingInformationWanted.Checked = False

        Me.Text = "Elneto Software Prevent Add-Ins Disabling Tool"

        ' The argument's value is never inspected: any argument at all triggers the unattended
        ' run.
        If My.Application.CommandLineArgs.Count > 0 Then
            ' Hiding first means cmdContinue_Click skips its final Done box, which it shows only
            ' while Visible is True.
            Visible = False
            ' The checkbox was just cleared and m_showErrorMessages is False, so no MyMsgBox
            ' prompt can appear during this direct call.
            cmdContinue_Click(Me, New System.EventArgs())
        Else
            lblProgress.Text = "Ready"
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
        ' The first error raised here aborts every remaining step; nothing already written is
        ' rolled back.
        On Error GoTo ErrorZone

        ' Checking the box switches on every MyMsgBox prompt, including the per-step progress
        ' messages, not only errors.
        If chkShowDebuggingInformationWanted.Checked Then
            m_showErrorMessages = True
            MyMsgBox("Showing errors. Click Ok to continue.", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "Main.Click")
        End If

        lblProgress.Text = "Updating registry entries..."
        ' Repaints the label before the registry work blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        Dim hklmWanted As Boolean = True
        Dim foundKey As Boolean = False
        Dim fullKeyName As String

        Dim wow6432Node As String = ""

        ' Probe order is HKCU then HKLM on the native path, then, only in a 64-bit process
        ' (IntPtr.Size 8), HKCU then HKLM under WOW6432Node. The first hit sets both hklmWanted
        ' and the node prefix.
        fullKeyName = "Software\Microsoft\Office\Outlook\Addins\ElnetoSoftwareEngine.Connect"
        If KeyExists(fullKeyName, False) Then
            hklmWanted = False
            foundKey = True
        ElseIf KeyExists(fullKeyName, True) Then
            hklmWanted = True
            foundKey = True
        ElseIf IntPtr.Size = 8 Then
            fullKeyName = "Software\WOW6432Node\Microsoft\Office\Outlook\Addins\ElnetoSoftwareEngine.Connect"
            If KeyExists(fullKeyName, False) Then
                hklmWanted = False
                wow6432Node = "WOW6432Node\"
                foundKey = True
            ElseIf KeyExists(fullKeyName, True) Then
                hklmWanted = True
                wow6432Node = "WOW6432Node\"
                foundKey = True
            End If
        End If

        ' With no hit the default is HKLM, plus WOW6432Node in a 64-bit process. Example: a 64-bit
        ' run that finds nothing gives "WOW6432Node\" for HKLM and "" for HKCU; a hit in HKCU
        ' under WOW6432Node gives "WOW6432Node\" for both.
        If Not foundKey Then
            hklmWanted = True
            If IntPtr.Size = 8 Then
                wow6432Node = "WOW6432Node\"
            End If
        End If

        ' Every step below writes to both hives, HKLM first and then HKCU. HKCU takes the 32-bit
        ' node only where the add-in was found there, as the user's Office keys are not redirected.
        Dim userWow6432Node As String = If(hklmWanted, "", wow6432Node)
        ' hklmWanted does not pick a hive; it only decides whether the HKCU calls also get the
        ' 32-bit node.
        MyMsgBox("HKLM Wanted: " & hklmWanted & vbNewLine & "WOW6432Node: " & wow6432Node, MsgBoxStyle.OkOnly, "Main")

        ' Each helper reports its own errors and returns False instead of raising, and the results
        ' are ignored here, so a failing step does not stop the steps after it.
        AddToResiliencyAddInList("ElnetoSoftwareEngine.Connect", True, wow6432Node)
        AddToResiliencyAddInList("ElnetoSoftwareEngine.Connect", False, userWow6432Node)

        UpdateLoadBehavior(True, wow6432Node)
        UpdateLoadBehavior(False, userWow6432Node)

        ' These calls only touch the non-policy Microsoft\Office\<version>\Outlook\Resiliency
        ' keys, and a DisabledItems or CrashingAddinList key that has subkeys of its own is left
        ' in place.
        DeleteResiliencyKey("DisabledItems", True, wow6432Node)
        DeleteResiliencyKey("DisabledItems", False, userWow6432Node)

        DeleteResiliencyKey("CrashingAddinList", True, wow6432Node)
        DeleteResiliencyKey("CrashingAddinList", False, userWow6432Node)

        ' DoNotDisableAddinList gets DWORD 1 for the add-in name, but only for versions whose
        ' Outlook key already exists; there is no fallback creation here.
        AddResiliencyKeyValue("DoNotDisableAddinList", "ElnetoSoftwareEngine.Connect", 1, True, wow6432Node)
        AddResiliencyKeyValue("DoNotDisableAddinList", "ElnetoSoftwareEngine.Connect", 1, False, userWow6432Node)
        ' The value name contains a backslash, yet it stays one value name inside
        ' NotificationReminderAddinData, not a subkey path.
        AddResiliencyKeyValue("NotificationReminderAddinData", "ElnetoSoftwareEngine.Connect\dtype", 0, True, wow6432Node)
        AddResiliencyKeyValue("NotificationReminderAddinData", "ElnetoSoftwareEngine.Connect\dtype", 0, False, userWow6432Node)
        ' This hex literal has its top bit set, so as a VB Integer it is negative; SetValue still
        ' stores the same 32 bits as a DWORD.
        AddResiliencyKeyValue("NotificationReminderAddinData", "ElnetoSoftwareEngine.Connect", &H967A844D, True, wow6432Node)
        AddResiliencyKeyValue("NotificationReminderAddinData", "ElnetoSoftwareEngine.Connect", &H967A844D, False, userWow6432Node)

        lblProgress.Text = "Done"
        System.Windows.Forms.Application.DoEvents()

        If Visible Then
            MsgBox("Done.", MsgBoxStyle.OkOnly, "Elneto Software Prevent Add-Ins Disabling Tool")
        End If

        Me.Close()
        Exit Sub

ErrorZone:
        ' On this path the form is not closed and the label keeps showing the in-progress text.
        MyMsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, My.Application.Info.AssemblyName)
    End Sub

    ''' <summary>
    ''' Names are passed without the .exe extension, as GetProcessesByName expects. The individual
    ''' results are discarded and this function's own result is never assigned, so it returns False.
    ''' </summary>
    Public Function DetectAndExitOutlookProcesses() As Boolean
        On Error GoTo ErrorZone

        DetectAndExitProcess("outlook")
        DetectAndExitProcess("tutis")
        DetectAndExitProcess("printhelperex")
        DetectAndExitProcess("teoengine")
        DetectAndExitProcess("teo")
        DetectAndExitProcess("upgradeinstaller")

        Exit Function

ErrorZone:
        MyMsgBox("Error occurred. Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "DetectOutlook")
    End Function

	''' <summary>
	''' Kills every process with this name. Returns True if at least one was found. A Kill that
	''' throws is reported in ErrorZone, and the loop resumes with that process's Close.
	''' </summary>
	Private Function DetectAndExitProcess(ByVal processExeName As String) As Boolean
        On Error GoTo ErrorZone

        Dim returnValue As Boolean = False
		Dim index As Integer
		
		' An empty array comes back when nothing matches, so the loop is skipped and the result
		' stays False.
		Dim processes() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(processExeName)
		
		Dim process As System.Diagnostics.Process
		
		If Not processes Is Nothing Then
			' Runs from 1 to the array length and subtracts 1 when indexing, so three matches
			' visit elements 0, 1 and 2.
			For index = 1 To processes.GetLength(0)
				returnValue = True
				process = processes(index - 1)
				If Not process Is Nothing Then
					process.Kill()
					process.Close()
					process = Nothing
				End If
			Next index
		End If
		
		Return returnValue
		
ErrorZone: 
		MyMsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly + MsgBoxStyle.ApplicationModal, "DetectAndExitProcess")
		' If GetProcessesByName itself fails, execution resumes at the If with processes still
		' Nothing, skips the loop and returns False.
		Resume Next
		
	End Function

	''' <summary>
	''' Sets string value "2" under the policy Resiliency\AddinList for 16.0 and then 15.0 in the
	''' chosen hive and node. A version counts only when its AddinList key can be opened; if neither
	''' can, the 16.0 path is created and written. Returns True on success and False from ErrorZone.
	''' </summary>
	Private Function AddToResiliencyAddInList(ByVal elnetoSoftwareEngineKeyName As String, ByVal HKLMWanted As Boolean, ByVal WOW6432Node As String) As Boolean
		On Error GoTo ErrorZone
		
		Dim returnValue As Boolean = False
		Dim writeAccessWanted As Boolean
		Dim registryKey As Microsoft.Win32.RegistryKey
		Dim relativeKeyPath As String
        Dim foundBasedOnResiliency As Boolean = False

        ' The test is on the Outlook policy key, but the write needs AddinList beneath it: if that
        ' subkey is missing, OpenSubKey returns Nothing, nothing is written and
        ' foundBasedOnResiliency stays False for this version.
        If KeyExists("Software\" & WOW6432Node & "Policies\Microsoft\Office\16.0\Outlook", HKLMWanted) Then
            writeAccessWanted = True
            relativeKeyPath = "Software\" & WOW6432Node & "Policies\Microsoft\Office\16.0\Outlook\Resiliency\AddinList"

            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(relativeKeyPath, writeAccessWanted)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(relativeKeyPath, writeAccessWanted)
            End If

            If Not registryKey Is Nothing Then
                ' Passing a String stores a REG_SZ value, unlike the DWORD values
                ' AddResiliencyKeyValue writes.
                registryKey.SetValue(elnetoSoftwareEngineKeyName, "2")
                registryKey.Flush()
                registryKey.Close()
                registryKey.Dispose()
                registryKey = Nothing
                foundBasedOnResiliency = True
            End If
        End If

        If KeyExists("Software\" & WOW6432Node & "Policies\Microsoft\Office\15.0\Outlook", HKLMWanted) Then
            writeAccessWanted = True
            relativeKeyPath = "Software\" & WOW6432Node & "Policies\Microsoft\Office\15.0\Outlook\Resiliency\AddinList"

            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(relativeKeyPath, writeAccessWanted)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(relativeKeyPath, writeAccessWanted)
            End If

            If Not registryKey Is Nothing Then
                registryKey.SetValue(elnetoSoftwareEngineKeyName, "2")
                registryKey.Flush()
                registryKey.Close()
                registryKey.Dispose()
                registryKey = Nothing
                foundBasedOnResiliency = True
            End If
        End If

        MyMsgBox("Found resiliency add-in list: " & foundBasedOnResiliency, MsgBoxStyle.OkOnly, "AddToResiliencyAddInList")

        ' Example: a 15.0 policy key without AddinList means neither version wrote, so the 16.0
        ' AddinList path, Policies keys included, is created. CreateSubKey also opens a key that
        ' already exists. Without write rights to the hive it throws and ErrorZone returns False.
        If Not foundBasedOnResiliency Then
            writeAccessWanted = True
            relativeKeyPath = "Software\" & WOW6432Node & "Policies\Microsoft\Office\16.0\Outlook\Resiliency\AddinList"

            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(relativeKeyPath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(relativeKeyPath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

            If Not registryKey Is Nothing Then
                registryKey.SetValue(elnetoSoftwareEngineKeyName, "2")
                registryKey.Flush()
                registryKey.Close()
                registryKey.Dispose()
                registryKey = Nothing
            End If

            MyMsgBox("Created entry at " & relativeKeyPath, MsgBoxStyle.OkOnly, "AddToResiliencyAddInList")
        End If

        Return True

ErrorZone:
        MyMsgBox("Error occurred. Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "AddToResiliencyAddInList")
        Return returnValue

    End Function

    ''' <summary>
    ''' Ensures LoadBehavior is 3 under the add-in key in
    ''' Software\&lt;node&gt;Microsoft\Office\Outlook\Addins. loadBehavior starts at -1 to mark that
    ''' no existing key was opened. Example: an existing key holding 2 is read, rewritten to 3 and
    ''' creation is skipped; a missing key leaves -1 and triggers creation.
    ''' </summary>
    Private Function UpdateLoadBehavior(ByVal HKLMWanted As Boolean, ByVal WOW6432Node As String) As Boolean
        On Error GoTo ErrorZone

        Dim returnValue As Boolean = False
        Dim relativeParentKeyName As String
        Dim registryKey As Microsoft.Win32.RegistryKey
        Dim loadBehavior As Integer = -1

        relativeParentKeyName = "Software\" & WOW6432Node & "Microsoft\Office\Outlook\Addins\ElnetoSoftwareEngine.Connect"

        If KeyExists(relativeParentKeyName, HKLMWanted) Then
            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(relativeParentKeyName, True)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(relativeParentKeyName, True)
            End If

            If Not registryKey Is Nothing Then
                ' A missing LoadBehavior value reads as 0, which is rewritten to 3 and also clears
                ' the -1 marker; a stored value CInt cannot convert sends control to ErrorZone.
                loadBehavior = CInt(registryKey.GetValue("LoadBehavior", 0))
                If loadBehavior <> 3 Then
                    registryKey.SetValue("LoadBehavior", 3)
                End If

                registryKey.Close()
                registryKey.Dispose()
                registryKey = Nothing

                MyMsgBox("Updated load behavior at " & relativeParentKeyName, MsgBoxStyle.OkOnly, "UpdateLoadBehavior")
            End If
        End If

        If loadBehavior = -1 Then
            relativeParentKeyName = "Software\" & WOW6432Node & "Microsoft\Office\Outlook\Addins\ElnetoSoftwareEngine.Connect"

            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(relativeParentKeyName)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(relativeParentKeyName)
            End If
            ' The create branch also sets FriendlyName and Description, which the update branch
            ' above leaves untouched.
            registryKey.SetValue("FriendlyName", "Elneto Software Outlook Add-Ins Engine")
            registryKey.SetValue("Description", "Elneto Software Outlook Add-Ins")
            registryKey.SetValue("LoadBehavior", 3)
            registryKey.Close()
            registryKey.Dispose()

            registryKey = Nothing

            MyMsgBox("Created load behavior entry at " & relativeParentKeyName, MsgBoxStyle.OkOnly, "UpdateLoadBehavior")
        End If

        Return True

ErrorZone:
        MyMsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "UpdateLoadBehavior")
        Return returnValue
    End Function

	''' <summary>
	''' Deletes a key and its whole subtree in the hive given by one of the HKEY constants, any
	''' other value meaning HKCU. The Path helpers split on backslash: "Software\A\B" gives parent
	''' "Software\A" and subkey "B". Every failure, including a missing parent or subkey, is
	''' ignored.
	''' </summary>
	Private Sub DeleteKey(ByVal fullKeyName As String, ByVal hkeyWanted As Integer)
		'   Delete a registry key.
		'
		On Error Resume Next
			
		Dim parentName As String
		Dim subKeyName As String
		Dim writeAccessWanted As Boolean = True
		Dim registryKey As Microsoft.Win32.RegistryKey
		
		parentName = System.IO.Path.GetDirectoryName(fullKeyName)
		subKeyName = System.IO.Path.GetFileName(fullKeyName)
		
		If hkeyWanted = HKEY_CURRENT_USER Then
			registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(parentName, writeAccessWanted)
		ElseIf hkeyWanted = HKEY_LOCAL_MACHINE Then 
			registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(parentName, writeAccessWanted)
		ElseIf hkeyWanted = HKEY_CLASSES_ROOT Then 
			registryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(parentName, writeAccessWanted)
		Else
			registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(parentName, writeAccessWanted)
		End If
		
		If Not registryKey Is Nothing Then 
			' Err.Clear drops any error DeleteSubKeyTree raised so it does not linger in Err after
			' this routine.
			registryKey.DeleteSubKeyTree(subKeyName)
			Err.Clear()
			registryKey.Close()
			registryKey.Dispose()
		End If
		
		registryKey = Nothing
		Exit Sub
		
		MyMsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKCancel, "Elneto Software Prevent Add-Ins Disabling Tool")
	End Sub

    ''' <summary>
    ''' Deletes the named subkey under Software\&lt;node&gt;Microsoft\Office\15.0\Outlook\Resiliency
    ''' and then under 16.0, skipping versions whose Resiliency key is absent.
    ''' DeleteSpecificResiliencyKey returns True whenever it runs, so the result is True if either
    ''' Resiliency key was opened and False otherwise. The progress message appears even when the
    ''' named subkey did not exist.
    ''' </summary>
    Public Function DeleteResiliencyKey(ByVal keyName As String, ByVal HKLMWanted As Boolean, ByVal WOW6432Node As String) As Boolean
        On Error Resume Next

        Dim startingSearchKeyName As String = "Software\" & WOW6432Node & "Microsoft\Office\15.0\Outlook\Resiliency"
        Dim registryKey As Microsoft.Win32.RegistryKey
        Dim returnValue As Boolean

        If KeyExists(startingSearchKeyName, HKLMWanted) Then
            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(startingSearchKeyName, True)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(startingSearchKeyName, True)
            End If

            If Not registryKey Is Nothing Then
                returnValue = DeleteSpecificResiliencyKey(registryKey, keyName)
                registryKey.Dispose()
                registryKey = Nothing
                MyMsgBox("Deleted resiliency key " & keyName & " from " & startingSearchKeyName, MsgBoxStyle.OkOnly, "DeleteResiliencyKey")
            End If
        End If

        startingSearchKeyName = "Software\" & WOW6432Node & "Microsoft\Office\16.0\Outlook\Resiliency"
        If KeyExists(startingSearchKeyName, HKLMWanted) Then
            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(startingSearchKeyName, True)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(startingSearchKeyName, True)
            End If

            If Not registryKey Is Nothing Then
                returnValue = DeleteSpecificResiliencyKey(registryKey, keyName)
                registryKey.Dispose()
                registryKey = Nothing
                MyMsgBox("Deleted resiliency key " & keyName & " from " & startingSearchKeyName, MsgBoxStyle.OkOnly, "DeleteResiliencyKey")
            End If
        End If

        Return returnValue

        MyMsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "ResetAddIn.DeleteResiliencyKey")

    End Function

    ''' <summary>
    ''' Closes the key it is given, so the caller may only dispose it afterwards. DeleteSubKey
    ''' throws when the subkey is absent or has subkeys of its own; Resume Next swallows that,
    ''' leaves such a key in place, and True is still returned.
    ''' </summary>
    Private Function DeleteSpecificResiliencyKey(ByVal registryKey As Microsoft.Win32.RegistryKey, ByVal keyName As String) As Boolean
        On Error Resume Next

        Dim returnValue As Boolean = False
        Dim locationIndicator As Integer = 4

        registryKey.DeleteSubKey(keyName)
        registryKey.Flush()
        registryKey.Close()
        returnValue = True

        Return returnValue

        MyMsgBox("Error occurred at line " & locationIndicator & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "DeleteSpecificResiliencyKey")

    End Function

    ''' <summary>
    ''' Opens or creates Resiliency\&lt;keyname&gt; for 15.0 and 16.0 and stores value as a DWORD
    ''' under valueName, but only for versions whose
    ''' Software\&lt;node&gt;Microsoft\Office\&lt;version&gt;\Outlook key already exists. With
    ''' neither present nothing is written and True is still returned; only a thrown error yields
    ''' False.
    ''' </summary>
    Private Function AddResiliencyKeyValue(ByVal keyname As String, ByVal valueName As String, ByVal value As Integer, ByVal HKLMWanted As Boolean, ByVal WOW6432Node As String) As Boolean
        On Error GoTo ErrorZone

        Dim returnValue As Boolean = False
        Dim fullKeyName As String
        Dim registryKey As Microsoft.Win32.RegistryKey

        If KeyExists("Software\" & WOW6432Node & "Microsoft\Office\15.0\Outlook", HKLMWanted) Then
            fullKeyName = "Software\" & WOW6432Node & "Microsoft\Office\15.0\Outlook\Resiliency\" & keyname

            If HKLMWanted Then
                ' CreateSubKey builds Resiliency and keyname as needed, or opens them if present,
                ' and returns the key with write access.
                registryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(fullKeyName)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(fullKeyName)
            End If

            If Not registryKey Is Nothing Then
                registryKey.SetValue(valueName, value)
                registryKey.Flush()
                registryKey.Close()
                registryKey.Dispose()
                registryKey = Nothing
                MyMsgBox("Added resiliency key " & keyname & " to " & fullKeyName, MsgBoxStyle.OkOnly, "AddResiliencyKey")
            End If
        End If

        If KeyExists("Software\" & WOW6432Node & "Microsoft\Office\16.0\Outlook", HKLMWanted) Then
            fullKeyName = "Software\" & WOW6432Node & "Microsoft\Office\16.0\Outlook\Resiliency\" & keyname

            If HKLMWanted Then
                registryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(fullKeyName)
            Else
                registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(fullKeyName)
            End If

            If Not registryKey Is Nothing Then
                registryKey.SetValue(valueName, value)
                registryKey.Flush()
                registryKey.Close()
                registryKey.Dispose()
                registryKey = Nothing
                MyMsgBox("Added resiliency key " & keyname & " to " & fullKeyName, MsgBoxStyle.OkOnly, "AddResiliencyKey")
            End If
        End If

        Return True

ErrorZone:
        MyMsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "AddResiliencyKeyValue")
        Return returnValue
    End Function

    ''' <summary>
    ''' Opens read-only, so it can report True for a key that a later writable open is refused. Any
    ''' exception, such as denied access, reads as False, and Err.Clear leaves no error behind for
    ''' the caller's own error handling.
    ''' </summary>
    Private Function KeyExists(ByVal keyPath As String, ByVal HKLMWanted As Boolean) As Boolean
        On Error Resume Next

        Dim returnValue As Boolean = False
        Dim registryKey As Microsoft.Win32.RegistryKey

        If HKLMWanted Then
            registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyPath)
        Else
            registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath)
        End If

        If Not registryKey Is Nothing Then
            returnValue = True
            registryKey.Close()
            registryKey.Dispose()
            registryKey = Nothing
        End If

        Err.Clear()

        Return returnValue
    End Function

    ''' <summary>
    ''' When m_showErrorMessages is False the call does nothing and m_waitForResponse keeps its
    ''' previous value.
    ''' </summary>
    Private Sub MyMsgBox(ByVal msg As String, ByVal btns As MsgBoxStyle, ByVal title As String)
        If m_showErrorMessages Then
            m_waitForResponse = CType(MsgBox(msg, btns, title), System.Windows.Forms.DialogResult)
        End If
    End Sub
End Class
