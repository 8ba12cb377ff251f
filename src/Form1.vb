' Switches the hold behaviour of the device's application buttons on and off by editing the
' registry, and keeps backups so the change can be undone. Turning off copies the six TimeAP
' values under the LongPress key, plus the default and Flags values of six Shell\Keys subkeys,
' into HKCU\Software\LorvoZo\LooxButts, then overwrites the live values. Turning on copies the
' backups back. The string value Delays in the backup key records the current state and drives
' every decision; a missing value is read as On. Changes need a soft reset, which the form can
' start.
Imports OpenNETCF
Imports OpenNETCF.Win32

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim SysChanged As Boolean = False
    ''' <summary>
    ''' Backup and state key, opened once when the form is built; CreateSubKey creates LorvoZo and
    ''' LooxButts on first run.
    ''' </summary>
    Dim RegBU As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("LorvoZo").CreateSubKey("LooxButts")
    ''' <summary>
    ''' Live key holding the TimeAP1 to TimeAP6 delays that ButtonDelayOn and ButtonDelayOff read
    ''' and write.
    ''' </summary>
    Dim RegKeyHold As RegistryKey = _
Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey("Platform", True).OpenSubKey("Button", True).OpenSubKey("LongPress", True)

    ''' <summary>
    ''' ToggleButtonDelay runs first, and its result picks the matching Shell\Keys change, so both
    ''' halves always move in the same direction.
    ''' </summary>
    Private Sub btnToggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToggle.Click
        Dim ToggleResult As String = ToggleButtonDelay(RegKeyHold)
        Dim Regkeyaction As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("Microsoft").OpenSubKey("Shell").OpenSubKey("Keys", True)
        If ToggleResult = "TurnedOff" Then RemoveHoldButtons(Regkeyaction)
        If ToggleResult = "TurnedOn" Then RestoreHoldButtons(Regkeyaction)
        ' SysChanged is only set in memory, so the reset reminder lasts until the process ends.
        SysChanged = True
        UpdateStatusDisplay()
    End Sub

    ''' <summary>
    ''' Backs up each of the six subkeys before blanking it; doing the writes first would store the
    ''' blanked values and make the original actions unrecoverable.
    ''' </summary>
    Private Sub RemoveHoldButtons(ByVal regkeyaction As Win32.RegistryKey)
        BackupHoldButtonAction(regkeyaction, "40C7", "")
        BackupHoldButtonAction(regkeyaction, "40C8", "")
        BackupHoldButtonAction(regkeyaction, "40C9", "")
        BackupHoldButtonAction(regkeyaction, "40CA", "")
        BackupHoldButtonAction(regkeyaction, "40CB", "")
        BackupHoldButtonAction(regkeyaction, "40CC", "")
        BackupHoldButtonAction(regkeyaction, "40C7", "Flags")
        BackupHoldButtonAction(regkeyaction, "40C8", "Flags")
        BackupHoldButtonAction(regkeyaction, "40C9", "Flags")
        BackupHoldButtonAction(regkeyaction, "40CA", "Flags")
        BackupHoldButtonAction(regkeyaction, "40CB", "Flags")
        BackupHoldButtonAction(regkeyaction, "40CC", "Flags")
        ' Each subkey's default value becomes an empty string and its Flags becomes the integer 9.
        regkeyaction.OpenSubKey("40C7", True).SetValue("", "")
        regkeyaction.OpenSubKey("40C8", True).SetValue("", "")
        regkeyaction.OpenSubKey("40C9", True).SetValue("", "")
        regkeyaction.OpenSubKey("40CA", True).SetValue("", "")
        regkeyaction.OpenSubKey("40CB", True).SetValue("", "")
        regkeyaction.OpenSubKey("40CC", True).SetValue("", "")
        regkeyaction.OpenSubKey("40C7", True).SetValue("Flags", 9)
        regkeyaction.OpenSubKey("40C8", True).SetValue("Flags", 9)
        regkeyaction.OpenSubKey("40C9", True).SetValue("Flags", 9)
        regkeyaction.OpenSubKey("40CA", True).SetValue("Flags", 9)
        regkeyaction.OpenSubKey("40CB", True).SetValue("Flags", 9)
        regkeyaction.OpenSubKey("40CC", True).SetValue("Flags", 9)
        MsgBox("Hold Button functionality has been turned off. Please soft reset to apply changes.")
    End Sub
    ''' <summary>
    ''' Needs backups from an earlier RemoveHoldButtons. It writes the backup values back and leaves
    ''' the backup keys in place.
    ''' </summary>
    Private Sub RestoreHoldButtons(ByVal RegKeyAction As Win32.RegistryKey)
        RestoreHoldButtonAction(RegKeyAction, "40C7", "")
        RestoreHoldButtonAction(RegKeyAction, "40C8", "")
        RestoreHoldButtonAction(RegKeyAction, "40C9", "")
        RestoreHoldButtonAction(RegKeyAction, "40CA", "")
        RestoreHoldButtonAction(RegKeyAction, "40CB", "")
        RestoreHoldButtonAction(RegKeyAction, "40CC", "")
        RestoreHoldButtonAction(RegKeyAction, "40C7", "Flags")
        RestoreHoldButtonAction(RegKeyAction, "40C8", "Flags")
        RestoreHoldButtonAction(RegKeyAction, "40C9", "Flags")
        RestoreHoldButtonAction(RegKeyAction, "40CA", "Flags")
        RestoreHoldButtonAction(RegKeyAction, "40CB", "Flags")
        RestoreHoldButtonAction(RegKeyAction, "40CC", "Flags")
        MsgBox("Hold Button functionality has been restored. Please soft reset to apply changes.")
    End Sub
    ''' <summary>
    ''' Copies one value of Shell\Keys\&lt;SubKeyName&gt; into the backup subkey of the same name.
    ''' An empty ValueName means the key's default value.
    ''' </summary>
    Private Sub BackupHoldButtonAction(ByVal KeyReg As Win32.RegistryKey, ByVal SubKeyName As String, ByVal ValueName As String)
        ' Opened writable although only read here; RestoreHoldButtonAction writes through the same
        ' kind of handle.
        Dim BUActionKR As RegistryKey = KeyReg.OpenSubKey(SubKeyName, True)
        ' Backup subkey mirrors the live name. For example, the Flags of Shell\Keys\40C7 lands in
        ' ...\LooxButts\40C7\Flags.
        Dim RegBA As Win32.RegistryKey = Win32.Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("LorvoZo").CreateSubKey("LooxButts").CreateSubKey(SubKeyName)
        SaveReg(BUActionKR, RegBA, ValueName)
        BUActionKR.Close()
        RegBA.Close()
    End Sub
    Private Sub RestoreHoldButtonAction(ByVal KeyReg As Win32.RegistryKey, ByVal SubKeyName As String, ByVal ValueName As String)
        Dim BUActionKR As RegistryKey = KeyReg.OpenSubKey(SubKeyName, True)
        Dim RegBA As Win32.RegistryKey = Win32.Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("LorvoZo").CreateSubKey("LooxButts").CreateSubKey(SubKeyName)
        ' Same keys as BackupHoldButtonAction, with the SaveReg arguments swapped so data flows
        ' from the backup into the live key.
        SaveReg(RegBA, BUActionKR, ValueName)
        BUActionKR.Close()
        RegBA.Close()
    End Sub

    ''' <summary>
    ''' Returns "TurnedOn" or "TurnedOff", and callers compare these strings exactly. On first run
    ''' Delays is absent and defaults to "On", so the first toggle turns delays off.
    ''' </summary>
    Private Function ToggleButtonDelay(ByVal RegKey As Win32.RegistryKey) As String
        If CStr(RegBU.GetValue("Delays", "On")) = "Off" Then 'user wants them

            ButtonDelayOn(RegKey)
            Return "TurnedOn"
        Else
            'user wants to turn them off
            ButtonDelayOff(RegKey)
            Return "TurnedOff"
        End If

    End Function

    ''' <summary>
    ''' This local RegBU hides the field and reopens the same backup key path.
    ''' </summary>
    Private Sub ButtonDelayOn(ByVal RegKey As Win32.RegistryKey)
        'user wants the delays on... so restore the backed-up values from HKCU...

        Dim RegBU As Win32.RegistryKey = Win32.Registry.CurrentUser.OpenSubKey("Software", True).CreateSubKey("LorvoZo").CreateSubKey("LooxButts")

        'now get the values
        SaveReg(RegBU, RegKey, "TimeAP1")
        ' SaveReg(source, target): here the backup is the source, so the saved delays overwrite
        ' the live ones.
        SaveReg(RegBU, RegKey, "TimeAP2")
        SaveReg(RegBU, RegKey, "TimeAP3")
        SaveReg(RegBU, RegKey, "TimeAP4")
        SaveReg(RegBU, RegKey, "TimeAP5")
        SaveReg(RegBU, RegKey, "TimeAP6")

        ' The flag is written after the values, and ToggleButtonDelay reads it next time.
        RegBU.SetValue("Delays", "On")
    End Sub
    ''' <summary>
    ''' btnTurnOff_Click guards against calling this twice. A second call would copy the zeroed
    ''' delays into the backup and lose the originals.
    ''' </summary>
    Private Sub ButtonDelayOff(ByVal RegKey As Win32.RegistryKey)
        'user wants the delays off  so we must reset the RegBU 
        'with the current registry values, then set the current registry values to 0.

        SaveReg(RegKey, RegBU, "TimeAP1")
        SaveReg(RegKey, RegBU, "TimeAP2")
        SaveReg(RegKey, RegBU, "TimeAP3")
        SaveReg(RegKey, RegBU, "TimeAP4")
        SaveReg(RegKey, RegBU, "TimeAP5")
        SaveReg(RegKey, RegBU, "TimeAP6")

        ' Flag set to Off before zeroing, so the state reads Off once the backup is taken.
        RegBU.SetValue("Delays", "Off")

        ' Integer 0 replaces each delay; the old values now exist only in the backup key.
        RegKey.SetValue("TimeAP1", 0)
        RegKey.SetValue("TimeAP2", 0)
        RegKey.SetValue("TimeAP3", 0)
        RegKey.SetValue("TimeAP4", 0)
        RegKey.SetValue("TimeAP5", 0)
        RegKey.SetValue("TimeAP6", 0)

    End Sub

    ''' <summary>
    ''' Copies one named value from the first key to the second, with the argument order setting the
    ''' direction. An empty name copies the default value.
    ''' </summary>
    Private Sub SaveReg(ByVal RegToSave As RegistryKey, ByVal RegTarget As RegistryKey, ByVal ValueName As String)
        RegTarget.SetValue(ValueName, RegToSave.GetValue(ValueName))
    End Sub

    Private Sub SoftReset()
        ' Button2 (No) is the default, so an accidental confirm does not reset the device.
        If MessageBox.Show("Soft Reset PocketPC now?", "Confirm Reset", _
            MessageBoxButtons.YesNo, _
            MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            LBAHelper.Oop.ResetPocketPC()
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        SoftReset()
    End Sub

    ''' <summary>
    ''' Shows the stored state as soon as the form loads, before any change in this session.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateStatusDisplay()
    End Sub
    Private Sub UpdateStatusDisplay()
        ' Prints the raw Delays string, or "On" when it is missing.
        lblStatus1.Text = "Button Hold ability is currently turned " & CStr(RegBU.GetValue("Delays", "On"))
        If SysChanged = True Then lblStatus2.Text = "Awaiting Soft Reset..." Else lblStatus2.Text = ""
    End Sub

    ''' <summary>
    ''' Shows two message boxes one after the other: a description, then credits.
    ''' </summary>
    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        MessageBox.Show("Designed to turn on/off the native WM2003SE ability to hold " & _
            "the application buttons to activate a 2nd effect. This can cause problems with certain " & _
            "games and applications, so I have provided a way to turn this ability on and off as " & _
            "required.", "Loox720 ButtonHold Switcher")
        MessageBox.Show("Loox720ButtonHold v1.0a" & vbCrLf & vbCrLf & "Program by: Sam Porter " & _
                 "(sam@devmail.example) (c)2004." & vbCrLf & "Icon by: Ember at www.pdaforum.example" _
                 & vbCrLf & "Includes components by: www.opennetcf.org" & vbCrLf & "This application " & _
                 "is FREEWARE. Use at your own risk. No warrany of any kind is provided. Any damage or " & _
                 "cost incurred by using this tool is your own dumb fault.", "Loox720 ButtonHold Switcher")
    End Sub

    Private Sub btnTurnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTurnOff.Click
        Dim Regkeyaction As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("Microsoft").OpenSubKey("Shell").OpenSubKey("Keys", True)
        ' Refuses when already Off, which keeps the existing backups from being overwritten with
        ' blanked values.
        If CStr(RegBU.GetValue("Delays", "On")) = "Off" Then
            MessageBox.Show("Button Hold functionality is already turned off.", "Loox Button App")
        Else
            RemoveHoldButtons(Regkeyaction)
            ButtonDelayOff(RegKeyHold)
            SysChanged = True
            UpdateStatusDisplay()
        End If
    End Sub

    Private Sub btnTurnOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTurnOn.Click
        Dim Regkeyaction As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("Microsoft").OpenSubKey("Shell").OpenSubKey("Keys", True)
        ' Refuses when already On, so the restore only runs after a turn-off has filled the
        ' backups.
        If CStr(RegBU.GetValue("Delays", "On")) = "On" Then
            MessageBox.Show("Button Hold functionality is already turned on.", "Loox Button App")
        Else
            RestoreHoldButtons(Regkeyaction)
            ButtonDelayOn(RegKeyHold)
            SysChanged = True
            UpdateStatusDisplay()
        End If
    End Sub

    ''' <summary>
    ''' Called by Main before the form is shown. "-toggle" flips the state, reports it and calls
    ''' Application.Exit; "-togglereset" flips the state and resets without asking. Any other
    ''' argument, including an empty one, does nothing.
    ''' </summary>
    Public Sub GetArgs(ByVal arg As String)
        Select Case arg
            Case "-toggle"
                Dim ToggleResult As String = ToggleButtonDelay(RegKeyHold)
                Dim Regkeyaction As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("Microsoft").OpenSubKey("Shell").OpenSubKey("Keys", True)
                If ToggleResult = "TurnedOff" Then RemoveHoldButtons(Regkeyaction)
                If ToggleResult = "TurnedOn" Then RestoreHoldButtons(Regkeyaction)
                MessageBox.Show("Button Hold functionality has been changed.")
                Application.Exit()

            ' No message or confirmation here: the reset follows the registry writes directly.
            Case "-togglereset"
                Dim ToggleResult As String = ToggleButtonDelay(RegKeyHold)
                Dim Regkeyaction As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("Microsoft").OpenSubKey("Shell").OpenSubKey("Keys", True)
                If ToggleResult = "TurnedOff" Then RemoveHoldButtons(Regkeyaction)
                If ToggleResult = "TurnedOn" Then RestoreHoldButtons(Regkeyaction)
                LBAHelper.Oop.ResetPocketPC()

        End Select
    End Sub
End Class
