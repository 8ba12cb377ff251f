Imports LooxButtonApp

' The tests share one registry, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each of the program's tasks, through the form's own buttons or the program's arguments, on device
''' values that the constructor seeds anew through the registry API before every test.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Shell\Keys subkey names for buttons 1 to 6, indexed 0 to 5 by the constructor and Values.
    ''' </summary>
    Private Shared ReadOnly ButtonKeys As String() = {"40C7", "40C8", "40C9", "40CA", "40CB", "40CC"}
    ''' <summary>
    ''' Every timer started by Answer or ExitEndsTheForm, kept so Dispose can release it after the
    ''' test.
    ''' </summary>
    Private ReadOnly Timers As New List(Of Timer)
    Private ReadOnly Form As Form1
    ''' <summary>
    ''' Live values taken after seeding and before the form exists, so tests can check that
    ''' restoring or toggling twice brings each value back.
    ''' </summary>
    Private ReadOnly Original As String

    ''' <summary>
    ''' Seeds button i with delay 100*i, target \Windows\appi.exe and flags i; for example, button 3
    ''' shows as "300,\Windows\app3.exe,3" in Live(). Then it clears the backup tree and the coredll
    ''' log, so every test starts with Button Hold on and no reset logged.
    ''' </summary>
    Public Sub New()
        For i As Integer = 1 To 6
            LongPress().SetValue("TimeAP" & i, 100 * i)
            ShellKey(ButtonKeys(i - 1)).SetValue("", "\Windows\app" & i & ".exe")
            ShellKey(ButtonKeys(i - 1)).SetValue("Flags", i)
        Next
        ' With throwOnMissing False, deleting an absent tree is harmless; no stored "Delays" value
        ' then remains, which ShowsStateReadFromDelays expects to read as On.
        Registry.CurrentUser.DeleteSubKeyTree("Software\LorvoZo", False)
        If IO.File.Exists(CoredllLog) Then IO.File.Delete(CoredllLog)
        Original = Live()
        ' The form is built last, after the registry has been seeded.
        Form = New Form1
    End Sub

    ''' <summary>
    ''' Timers go first so that no tick fires against forms being disposed; then every open form is
    ''' disposed, including dialogs and the window Main ran.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Timers.ForEach(Sub(t) t.Dispose())
        Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) f.Dispose())
        Form.Dispose()
    End Sub

    ''' <summary>
    ''' Log path taken from the environment; Requests reads it as one line per coredll call, such as
    ''' "coredll: KernelIoControl 0x101003C".
    ''' </summary>
    Private Shared ReadOnly CoredllLog As String = Environment.GetEnvironmentVariable("COREDLL_LOG")

    Private Shared Function LongPress() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\Platform\Button\LongPress")
    End Function

    Private Shared Function ShellKey(ByVal name As String) As RegistryKey
        Return Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Shell\Keys\" & name)
    End Function

    ''' <summary>
    ''' Holds the "Delays" state and the backed-up values, laid out like the live places so that
    ''' Values can read both.
    ''' </summary>
    Private Shared Function Backup() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\LorvoZo\LooxButts")
    End Function

    ''' <summary>
    ''' Every value that holding a button depends on, read from the given LongPress and Shell\Keys
    ''' places, in one line.
    ''' </summary>
    Private Shared Function Values(ByVal delays As RegistryKey, ByVal keys As Func(Of String, RegistryKey)) As String
        ' Each button gives "delay,target,flags", and a missing value formats as empty; the six
        ' parts are joined with semicolons.
        Return String.Join(";", Enumerable.Range(1, 6).Select(Function(i) String.Format("{0},{1},{2}", _
            delays.GetValue("TimeAP" & i), keys(ButtonKeys(i - 1)).GetValue(""), keys(ButtonKeys(i - 1)).GetValue("Flags"))))
    End Function

    Private Shared Function Live() As String
        Return Values(LongPress(), AddressOf ShellKey)
    End Function

    Private Shared Function BackedUp() As String
        ' Delays sit as TimeAPi values on the backup key itself, and each Shell\Keys name becomes
        ' a subkey of it.
        Return Values(Backup(), Function(name) Backup().CreateSubKey(name))
    End Function

    Private Shared Function Blanked() As String
        ' The per-button values the tests expect in the live places after Button Hold is turned
        ' off.
        Return String.Join(";", Enumerable.Repeat("0,,9", 6))
    End Function

    Private Shared Function Requests() As String()
        ' A missing log means no coredll call has happened since the constructor deleted it.
        If Not IO.File.Exists(CoredllLog) Then Return New String() {}
        Return IO.File.ReadAllLines(CoredllLog)
    End Function

    ''' <summary>
    ''' Answers every modal dialog that opens from now on with the button of the given text, and
    ''' returns the messages they showed. Under Mono a Forms timer ticks inside a dialog's loop.
    ''' </summary>
    Private Function Answer(ByVal choice As String) As List(Of String)
        Dim shown As New List(Of String)
        ' The last dialog clicked, so that later ticks don't click it again while it is still
        ' closing.
        Dim answered As Form = Nothing
        ' Polls every 50 ms; the returned list fills as dialogs appear, so callers read it after
        ' each click.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, _
            Sub()
                For Each dialog As Form In Application.OpenForms
                    If dialog.Modal AndAlso dialog IsNot answered Then
                        answered = dialog
                        ' The message text is read through reflection from the private msgbox_text
                        ' field of the dialog form.
                        shown.Add(CStr(dialog.GetType().GetField("msgbox_text", _
                            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)))
                        ' First throws if the dialog has no button with the chosen text, and that
                        ' fails the test.
                        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = choice).PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        ' Only the newest timer answers, so a later Answer call switches the choice, for example
        ' from No to Yes.
        Timers.ForEach(Sub(earlier) earlier.Stop())
        Timers.Add(t)
        t.Start()
        Return shown
    End Function

    Private Sub Click(ByVal text As String)
        ' Single fails the test if the caption is missing or appears twice.
        Form.Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Sub

    ''' <summary>
    ''' The window's two lines, top first.
    ''' </summary>
    Private Shared Function Lines(ByVal shown As Form1) As String()
        Return shown.Controls.OfType(Of Label)().OrderBy(Function(l) l.Top).Select(Function(l) l.Text).ToArray()
    End Function

    <Fact>
    Public Sub ShowsStateReadFromDelays()
        ' Nothing leaves the value unset, which must read as On; "On" and "Off" must each show as
        ' stored.
        For Each stored As String In {Nothing, "On", "Off"}
            If stored IsNot Nothing Then Backup().SetValue("Delays", stored)
            Using shown As New Form1
                shown.Show()
                Assert.Equal("Button Hold ability is currently turned " & If(stored, "On"), Lines(shown).First())
            End Using
        Next
    End Sub

    <Fact>
    Public Sub TurnOffBacksUpThenBlanks_AndRefusesWhenAlreadyOff()
        Form.Show()
        Dim shown As List(Of String) = Answer("OK")
        Click("Turn Button Hold *OFF*")
        Assert.Contains("soft reset", shown.Single())
        Assert.Equal(Blanked(), Live())
        ' The backup keeps the seeded values while the live places are blanked.
        Assert.Equal(Original, BackedUp())
        Assert.Equal("Off", Backup().GetValue("Delays"))
        Assert.Equal({"Button Hold ability is currently turned Off", "Awaiting Soft Reset..."}, Lines(Form))

        ' A repeat turn-off is refused and leaves the backup alone, so the blanked values never
        ' overwrite it.
        Click("Turn Button Hold *OFF*")
        Assert.Equal("Button Hold functionality is already turned off.", shown.Last())
        Assert.Equal(Original, BackedUp())
    End Sub

    <Fact>
    Public Sub TurnOnRestores_AndRefusesWhenAlreadyOn()
        Form.Show()
        Dim shown As List(Of String) = Answer("OK")
        Click("Turn Button Hold *ON*")
        ' Turning on while already on shows one refusal and changes nothing.
        Assert.Equal("Button Hold functionality is already turned on.", shown.Single())
        Assert.Equal(Original, Live())

        ' Turning off and then on restores the live values from the backup.
        Click("Turn Button Hold *OFF*")
        Click("Turn Button Hold *ON*")
        Assert.Contains("restored", shown.Last())
        Assert.Equal(Original, Live())
        Assert.Equal("On", Backup().GetValue("Delays"))
        Assert.Equal("Button Hold ability is currently turned On", Lines(Form).First())
    End Sub

    <Fact>
    Public Sub ToggleFlipsAndTwiceBringsAllBack()
        Form.Show()
        ' The toggle's dialogs are answered, but their texts are not checked.
        Answer("OK")
        Click("Toggle Button Hold Functionality")
        Assert.Equal(Blanked(), Live())
        Assert.Equal("Button Hold ability is currently turned Off", Lines(Form).First())
        Click("Toggle Button Hold Functionality")
        Assert.Equal(Original, Live())
        Assert.Equal("On", Backup().GetValue("Delays"))
    End Sub

    <Fact>
    Public Sub SoftResetAsksAndResetsOnlyOnYes()
        Form.Show()
        ' With "No", the question shows and nothing reaches coredll.
        Dim shown As List(Of String) = Answer("No")
        Click("Soft Reset")
        Assert.Equal("Soft Reset PocketPC now?", shown.Single())
        Assert.Empty(Requests())

        Answer("Yes")
        Click("Soft Reset")
        Assert.Equal({"coredll: KernelIoControl 0x101003C"}, Requests())
    End Sub

    <Fact>
    Public Sub AboutShowsWhatItDoesThenCredits()
        Form.Show()
        Dim shown As List(Of String) = Answer("OK")
        Click("About")
        ' About shows two message boxes, one after the other.
        Assert.Equal(2, shown.Count)
        Assert.StartsWith("Designed to turn on/off", shown(0))
        Assert.Contains("Program by: Sam Porter", shown(1))
    End Sub

    <Fact>
    Public Sub ExitEndsTheForm()
        ' Application.Run blocks until the form closes, so the Exit click must come from a timer
        ' that ticks inside that loop.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub() Click("Exit")
        Timers.Add(t)
        t.Start()
        Application.Run(Form)
        Assert.False(Form.Visible)
    End Sub

    <Fact>
    Public Sub ToggleArgumentFlipsSaysSoAndEnds()
        ' Answer is armed before Main, because the dialogs open inside Main's own loop.
        Dim shown As List(Of String) = Answer("OK")
        clsMain.Main({"-toggle"}) ' returns only once the program has ended
        Assert.Equal(Blanked(), Live())
        Assert.Equal("Off", Backup().GetValue("Delays"))
        Assert.Equal("Button Hold functionality has been changed.", shown.Last())
    End Sub

    <Fact>
    Public Sub ToggleResetArgumentFlipsAndResetsWithoutAsking()
        Dim shown As List(Of String) = Answer("OK")
        ' The -togglereset argument must blank, log one reset and never ask the soft-reset
        ' question.
        Form.GetArgs("-togglereset")
        Assert.Equal(Blanked(), Live())
        Assert.Equal({"coredll: KernelIoControl 0x101003C"}, Requests())
        Assert.DoesNotContain("Soft Reset PocketPC now?", shown)
    End Sub

End Class
