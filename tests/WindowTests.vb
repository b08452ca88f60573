''' <summary>Jobs 1-7: the main window and its dialogs, driven by their own controls.</summary>
Public Class WindowTests
    Inherits DeviceTest

    Private Const Demo As String = "This is a Demo"
    Private Const Notice As String = "Made by the creator of Tweaks2K2. The ultimate registry hacking Tool."
    ''' <summary>
    ''' Ends in a backslash because file names are appended to it directly and the same string is
    ''' expected as the new loader path entry.
    ''' </summary>
    Private Const CardFolder As String = "\" & Card & "\PI_DLLs\"
    Private Const HKCU As Registry.RootKey = Registry.RootKey.CurrentUser
    Private Const HKLM As Registry.RootKey = Registry.RootKey.LocalMachine

    ''' <summary>Runs a step and answers the message boxes it opens; gives their texts.</summary>
    Private Shared Function Answered(ByVal stepTaken As Action, ByVal ParamArray answers() As Object) As List(Of String)
        ' The timer starts before the step runs, so modal boxes opened by the step are answered
        ' from this thread's message loop; Using stops the timer even if the step throws.
        Using d As New Dialogs(answers)
            stepTaken()
            Return d.Texts
        End Using
    End Function

    ''' <summary>Opens the window as the program does, answering the demo's notices.</summary>
    Private Shared Function Open(ByRef texts As List(Of String)) As Form1
        Dim f As New Form1()
        ' The two "OK" answers cover the two start notices; when Load fails instead, its single
        ' error box takes the first "OK".
        texts = Answered(Sub()
                             Try
                                 f.Show()
                             Catch ex As NullReferenceException When f.IsDisposed
                                 ' Mono's Show trips over the menu of a window that Load closed by Application.Exit.
                             End Try
                         End Sub, "OK", "OK")
        Return f
    End Function

    ''' <summary>
    ''' Behind the card and registration locks: the registry as the first run with a card leaves
    ''' it, the window open with the buttons enabled and the given device selected.
    ''' </summary>
    Private Shared Function OpenWithCard(ByVal location As String, ByVal selected As String) As Form1
        ' These keys stand for a finished first run: the program's path list and saved location,
        ' and a loader system path holding only \Windows\.
        Registry.CreateKey(HKCU, "Software\PItoMem")
        Registry.SetStringMulti(HKCU, "Software\PItoMem", "SysPath", {"\Windows\"})
        Registry.SetString(HKCU, "Software\PItoMem", "SPLocation", location)
        Registry.CreateKey(HKLM, "Loader")
        Registry.SetStringMulti(HKLM, "Loader", "SystemPath", {"\Windows\"})
        Dim f As Form1 = Open(Nothing)
        ' The controls are enabled directly, skipping registration, because without a key the
        ' window starts with them disabled, as the first test shows.
        f.ComboBox2.Enabled = True
        f.ButtonEx16.Enabled = True
        f.ButtonEx17.Enabled = True
        f.ComboBox2.Text = selected
        Return f
    End Function

    <Fact>
    Public Sub StartWithoutKeyShowsDemoAndLocksTheWindow()
        Ui.Run(Sub()
                   Dim texts As List(Of String) = Nothing
                   Dim f As Form1 = Open(texts)
                   ' With no key stored, the two notices appear in this order before the window is
                   ' usable.
                   Assert.Equal({Demo, Notice}, texts)
                   Assert.Equal("Windows", f.ComboBox2.Text)
                   Assert.False(f.ComboBox2.Enabled)
                   Assert.False(f.ButtonEx16.Enabled Or f.ButtonEx17.Enabled)
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub StartWithAnotherOwnersKeyExits()
        Registry.CreateKey(HKCU, "Software\PItoMem")
        ' A stored key of 1 does not match the owner name set by the base class, so Load reports
        ' changed owner information and closes the window.
        Registry.SetInt(HKCU, "Software\PItoMem", "RKey", 1)
        Ui.Run(Sub()
                   Dim texts As List(Of String) = Nothing
                   Dim f As Form1 = Open(texts)
                   Assert.Equal({"Owner Information has changed at Start\Settings!"}, texts)
                   Assert.True(f.IsDisposed)
               End Sub)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub StartWithoutOwnerNameShowsTheErrorAndExits(ByVal blankName As Boolean)
        ' One case removes the owner key entirely, the other recreates it holding only null
        ' padding; both must lead to the same message and exit.
        Registry.DeleteKey(HKCU, "ControlPanel\Owner")
        If blankName Then SetOwner("")
        Ui.Run(Sub()
                   Dim texts As List(Of String) = Nothing
                   Dim f As Form1 = Open(texts)
                   Assert.Contains("Please write your name at Start/Settings/Owner Information and run Tweaks2k2 again.", texts)
                   Assert.True(f.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Public Sub ScanMoveMovesWritableDllsToTheCard()
        ' Only PITools.dll is writable; the read-only DLL must stay in \Windows, so the report
        ' counts just 2048 bytes, shown as 2 KBs.
        MakeDll("\Windows", "PITools.dll", 2048)
        MakeDll("\Windows", "PIResources.dll", 1024, isReadOnly:=True)
        Ui.Run(Sub()
                   Dim f As Form1 = OpenWithCard("Windows", Card)
                   ' "Yes" confirms the move and "OK" closes the report, which is therefore the
                   ' second text captured.
                   Dim texts As List(Of String) = Answered(AddressOf f.ButtonEx16.PerformClick, "Yes", "OK")
                   Assert.Equal("2 KBs have been moved to: " & CardFolder, texts(1))
                   Assert.True(File.Exists(CardFolder & "PITools.dll"))
                   Assert.False(File.Exists("\Windows\PITools.dll"))
                   Assert.True(File.Exists("\Windows\PIResources.dll"))
                   Assert.False(File.Exists(CardFolder & "PIResources.dll"))
                   ' After the move the card folder is appended to the loader's system path and
                   ' the card becomes the saved location.
                   Assert.Equal({"\Windows\", CardFolder}, Registry.GetStringMulti(HKLM, "Loader", "SystemPath"))
                   Assert.Equal(Card, Registry.GetString(HKCU, "Software\PItoMem", "SPLocation"))
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ScanMoveRefusesWindowsAndASecondCardAndReportsNoDlls()
        Ui.Run(Sub()
                   ' The saved location names another card while Windows is selected, so the first
                   ' click is refused for lacking a storage device.
                   Dim f As Form1 = OpenWithCard("OtherCard", "Windows")
                   Dim texts As List(Of String) = Answered(AddressOf f.ButtonEx16.PerformClick, "Yes", "OK")
                   Assert.Equal("Sorry, select Storage Device First.", texts(1))
                   ' Selecting this card while another card is saved counts as the trick already
                   ' applied, and the loader path must stay unchanged.
                   f.ComboBox2.Text = Card
                   texts = Answered(AddressOf f.ButtonEx16.PerformClick, "Yes", "OK")
                   Assert.StartsWith("Sorry, but you have applied this trick already", texts(1))
                   Assert.Equal({"\Windows\"}, Registry.GetStringMulti(HKLM, "Loader", "SystemPath"))
                   ' Resetting the saved location to Windows passes that check, and since this
                   ' test made no DLLs the scan finds nothing to move.
                   Registry.SetString(HKCU, "Software\PItoMem", "SPLocation", "Windows")
                   texts = Answered(AddressOf f.ButtonEx16.PerformClick, "Yes", "OK")
                   Assert.StartsWith("No files to be moved have been found.", texts(1))
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub UndoPutsTheDllsAndPathsBack()
        MakeDll("\Windows", "PITools.dll", 2048)
        MakeDll("\Windows", "PINewTask.dll", 1024)
        Ui.Run(Sub()
                   Dim f As Form1 = OpenWithCard("Windows", Card)
                   Answered(AddressOf f.ButtonEx16.PerformClick, "Yes", "OK")
                   ' PINewTask.dll is made again in \Windows after it moved, so undo meets a DLL
                   ' present in both places; the card copy must still be gone afterwards. Its name
                   ' is now listed twice for cleanup, which only deletes files that exist.
                   MakeDll("\Windows", "PINewTask.dll", 1024)
                   Dim texts As List(Of String) = Answered(AddressOf f.ButtonEx17.PerformClick, "Yes", "OK")
                   Assert.Equal("Done!, Please soft reset your device.", texts(1))
                   Assert.True(File.Exists("\Windows\PITools.dll"))
                   Assert.False(File.Exists(CardFolder & "PITools.dll"))
                   Assert.False(File.Exists(CardFolder & "PINewTask.dll"))
                   Assert.Equal({"\Windows\"}, Registry.GetStringMulti(HKLM, "Loader", "SystemPath"))
                   Assert.Equal("Windows", Registry.GetString(HKCU, "Software\PItoMem", "SPLocation"))
                   ' A second undo finds nothing to restore; the expected text keeps its trailing
                   ' space.
                   Assert.Equal({"Nothing to be undone! "}, Answered(AddressOf f.ButtonEx17.PerformClick, "OK"))
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub SoftResetReachesTheDeviceOnlyWhenConfirmed()
        Ui.Run(Sub()
                   Dim f As Form1 = Open(Nothing)
                   ' Standard output is captured around each click: answering "No" must write
                   ' nothing, while "Yes" must report the soft reset request.
                   Assert.Equal("", NativeOutput(Sub() Answered(AddressOf f.MenuItem2.PerformClick, "No")))
                   Assert.Contains("soft reset requested", NativeOutput(Sub() Answered(AddressOf f.MenuItem2.PerformClick, "Yes")))
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Ui.Run(Sub()
                   Dim f As Form1 = Open(Nothing)
                   ' Exit closes the window at once, with no confirmation box to answer.
                   f.MenuItem4.PerformClick()
                   Assert.True(f.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndTheVendor()
        Ui.Run(Sub()
                   Dim f As Form1 = Open(Nothing)
                   Dim version As String = Nothing, vendor As String = Nothing
                   ' The About box is no message box, so the action receives it, reads both labels
                   ' and closes it, letting the modal call return.
                   Answered(AddressOf f.MenuItem6.PerformClick, New Action(Of Form)(
                            Sub(dialog As Form)
                                Dim about As About = CType(dialog, About)
                                version = about.Label8.Text
                                vendor = about.Label7.Text
                                about.Close()
                            End Sub))
                   Assert.Equal(GetType(Form1).Assembly.GetName().Version.ToString(), version)
                   Assert.Equal("www.vendor.example", vendor)
                   f.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub RegistrationRefusesWrongKeysAndExitsOnTheEscapeKey()
        Ui.Run(Sub()
                   Dim f As Form1 = Open(Nothing)
                   Dim shown As New List(Of String)
                   ' The action drives the registration dialog while it is still modal, typing
                   ' each key, submitting it and recording the status label.
                   Answered(AddressOf f.MenuItem8.PerformClick, New Action(Of Form)(
                            Sub(dialog As Form)
                                Dim r As Registration = CType(dialog, Registration)
                                shown.Add(r.Label1.Text)
                                ' Only the first three entries must be refused; the fourth's label
                                ' is recorded but unchecked, and after it nothing is stored and
                                ' the main window is disposed.
                                For Each key As String In {"", "abc", "42", "12345"}
                                    r.TextBox1.Text = key
                                    r.ButtonEx1.PerformClick()
                                    shown.Add(r.Label4.Text)
                                Next
                            End Sub))
                   ' The dialog's first label starts with the owner name that the base class wrote
                   ' to the registry.
                   Assert.StartsWith("Registered to: " & Owner, shown(0))
                   Assert.Equal({"Invalid key.", "Invalid key.", "Invalid key."}, shown.GetRange(1, 3))
                   Assert.False(Registry.ExisteValor(HKCU, "Software\PItoMem", "RKey"))
                   Assert.False(Registry.ExisteValor(HKCU, "Software\Microsoft", "LongKSP"))
                   Assert.True(f.IsDisposed)
               End Sub)
    End Sub
End Class
