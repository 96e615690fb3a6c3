''' <summary>
''' Holds shared string constants: the tool's display name, registry paths for the per-user program
''' settings tree and for the Outlook add-in tree in both its native and WOW6432Node views, and
''' add-in key names to pair with those paths.
''' </summary>
Module Globals
	Public Const m_friendlyName As String = "Elneto Software Prevent Add-Ins Disabling Tool"
	Public Const m_elnetoSoftwareTree As String = "Software\VB and VBA Program Settings"
	Public Const m_outlookAddInsTree As String = "Software\Microsoft\Office\Outlook\AddIns"
	Public Const m_wow6432NodeOutlookAddInsTree As String = "Software\Wow6432Node\Microsoft\Office\Outlook\AddIns"
	Public Const m_elnetoSoftwareOriginalKeyName As String = "ElnetoSoftware.Connect"
	Public Const m_elnetoSoftwareEngineKeyName As String = "ElnetoSoftwareEngine.Connect"
	Public Const m_startFromKey As String = "Software\VB and VBA Program Settings"
	Public Const m_elnetoSoftwareKeyName As String = "ElnetoSoftware"
End Module
