Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The device as each test finds it: an empty registry in a temp folder of the coredll
''' stand-in, with the owner set. Device paths made under the root are removed afterwards.
''' </summary>
Public MustInherit Class DeviceTest
    Implements IDisposable

    Protected Const Owner As String = "Jane Doe"
    Protected Const Card As String = "PItoMemTestCard"
    Private ReadOnly registryFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly dlls As New List(Of String)
    Private madeWindows As Boolean

    Protected Sub New()
        Environment.SetEnvironmentVariable("COREDLL_REGISTRY", registryFolder)
        SetOwner(Owner)
    End Sub

    Protected Shared Sub SetOwner(ByVal name As String)
        Registry.CreateKey(Registry.RootKey.CurrentUser, "ControlPanel\Owner")
        Registry.SetBinary(Registry.RootKey.CurrentUser, "ControlPanel\Owner", "Owner", Text.Encoding.Unicode.GetBytes(name.PadRight(36, ControlChars.NullChar)))
    End Sub

    ''' <summary>Makes a DLL of the given size in a device folder; its name is removed from \Windows afterwards.</summary>
    Protected Sub MakeDll(ByVal folder As String, ByVal name As String, ByVal size As Integer, Optional ByVal isReadOnly As Boolean = False)
        If Not Directory.Exists(folder) Then
            madeWindows = madeWindows Or folder = "\Windows"
            Directory.CreateDirectory(folder)
        End If
        File.WriteAllBytes(folder & "\" & name, New Byte(size - 1) {})
        If isReadOnly Then File.SetAttributes(folder & "\" & name, FileAttributes.ReadOnly)
        dlls.Add(name)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name As String In dlls
            If File.Exists("\Windows\" & name) Then
                File.SetAttributes("\Windows\" & name, FileAttributes.Normal)
                File.Delete("\Windows\" & name)
            End If
        Next
        If Directory.Exists("\" & Card) Then Directory.Delete("\" & Card, True)
        If madeWindows Then Directory.Delete("\Windows")
        If Directory.Exists(registryFolder) Then Directory.Delete(registryFolder, True)
    End Sub
End Class

''' <summary>
''' Answers the modal dialogs that a step opens, from a WinForms timer on the test's UI thread:
''' a message box's text is kept and the button named by the next answer is clicked; any other
''' dialog is handed to the next answer, an action. With no answer left, the dialog is closed.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of Object)
    Private ReadOnly seen As New HashSet(Of Form)
    Private WithEvents timer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ByVal ParamArray answers() As Object)
        Me.answers = New Queue(Of Object)(answers)
        timer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not f.Modal OrElse seen.Contains(f) Then Continue For
            seen.Add(f)
            Dim reply As Object = If(answers.Count > 0, answers.Dequeue(), Nothing)
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Texts.Add(CStr(text.GetValue(f)))
                Dim button As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = CStr(reply))
                If button Is Nothing Then f.Close() Else button.PerformClick()
            ElseIf TypeOf reply Is Action(Of Form) Then
                CType(reply, Action(Of Form))(f)
            Else
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class

Public Module Ui
    ''' <summary>Runs a test's steps on a UI thread of their own, as the program's main thread.</summary>
    Public Sub Run(ByVal steps As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    steps()
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(TimeSpan.FromSeconds(60)) Then Throw New TimeoutException("The UI steps did not end.")
        If failure IsNot Nothing Then Throw New Exception("UI step failed", failure)
    End Sub

    ''' <summary>What the process writes to its standard output (where the stand-in reports) during a step.</summary>
    Public Function NativeOutput(ByVal steps As Action) As String
        Dim file As String = Path.GetTempFileName()
        Dim saved As Integer = dup(1)
        Dim fd As Integer = open(file, 1 Or 512)
        dup2(fd, 1)
        Try
            steps()
        Finally
            dup2(saved, 1)
            close(fd)
            close(saved)
        End Try
        NativeOutput = IO.File.ReadAllText(file)
        IO.File.Delete(file)
    End Function

    <DllImport("libc")> Private Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function close(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc", CharSet:=CharSet.Ansi)> Private Function open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
End Module
