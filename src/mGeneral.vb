Imports System.Text

''' <summary>
''' Global flags and paths, a soft-reset helper that calls the kernel through Coredll, and
''' owner-name helpers that read the owner record from the registry. Registration uses GetOwner for
''' its key check and reads vCompleto on load.
''' </summary>
Friend Module mGeneral
    Public vCompleto As Boolean
    Public Handango As Boolean
    Public _filepath As String
    Public _filename As String

#Region "Soft Reset"
    Public Declare Function KernelIoControl Lib "Coredll.dll" _
      (ByVal dwIoControlCode As Integer, ByVal lpInBuf As IntPtr, _
      ByVal nInBufSize As Integer, ByVal lpOutBuf As IntPtr, _
      ByVal nOutBufSize As Integer, ByRef lpBytesReturned As Integer) As Integer

    Public Const FILE_DEVICE_HAL = 257
    Public Const METHOD_BUFFERED = 0
    Public Const FILE_ANY_ACCESS = 0

    ''' <summary>
    ''' Packs the four fields into one IOCTL code; for the HAL device, function 15, buffered and any
    ''' access: 257&lt;&lt;16 = 16842752, plus 15&lt;&lt;2 = 60, giving 16842812.
    ''' </summary>
    Public Function CTL_CODE(ByVal DeviceType As Integer, _
    ByVal Func As Integer, ByVal Method As Integer, ByVal Access As Integer) As Integer
        CTL_CODE = (DeviceType << 16) Or (Access << 14) Or (Func << 2) Or Method
    End Function

    Public Function ResetPocketPC() As Integer
        Dim i As Integer = 0
        Dim controlCode As Integer = CTL_CODE(FILE_DEVICE_HAL, 15, METHOD_BUFFERED, FILE_ANY_ACCESS)
        ' No input or output buffers are passed, so only the control code matters to the call.
        Return KernelIoControl(controlCode, IntPtr.Zero, 0, IntPtr.Zero, 0, i)
    End Function
    Public Function SoftReset() As Integer
        Dim resp As DialogResult
        ' The default button is No, so pressing Enter cancels the reset.
        resp = MessageBox.Show("A Soft Reset will close all opened programs and restart your Pocket PC. " + _
                               "Are you sure you want to Soft Reset?", "Stop!", MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If resp = DialogResult.Yes Then
            ResetPocketPC()
        End If
    End Function
#End Region

#Region "RAPIDA"

#Region "CRACK"
    ''' <summary>
    ''' Reads the owner record as bytes and decodes the first 72 as UTF-16, giving 36 characters. If
    ''' the read or decode fails, it shows the message and exits.
    ''' </summary>
    Function GetOwner() As String
        Dim KeyHash As Integer, i As Integer, ch As String, s As String, _
            Cn As String = _
          "Please write your name at Start/Settings/Owner Information and run Tweaks2k2 again."
        Dim bytes As Byte() = Nothing
        Dim Owner As String

        Try
            bytes = Registry.GetBinary(Registry.RootKey.CurrentUser, "ControlPanel\Owner", "Owner")
        Catch ex As Exception
        End Try
        Dim OK As Boolean = True
        Try
            Owner = Encoding.Unicode.GetString(bytes, 0, 72)
        Catch ex As Exception
            OK = False
        End Try
        If OK Then
        Else
            MessageBox.Show(Cn, "Error Message!", MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Application.Exit()
            Exit Function
        End If


        ' Trailing backslashes are removed first and then surrounding spaces.
        Owner = Owner.TrimEnd(CType("\", Char))
        Owner = Trim(Owner)
        For i = 1 To 6

            ch = Mid(Owner, i, 1)
            Dim x As Integer = Asc(ch)
            ' Joins the decimal codes of the first six characters; "ABCDEF" gives "656667686970".
            s = Trim(s & Trim(CStr(x)))
        Next
        ' The first four digits plus 1000, so a value of exactly 1000 means those digits parsed to
        ' zero, which is treated like a missing name.
        KeyHash = Int(Mid(s, 1, 4)) + 1000
        If KeyHash = 1000 Then
            MessageBox.Show(Cn, "Error Message!", MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Application.Exit()
        End If
        GetOwner = Owner
        Return GetOwner
    End Function
    ''' <summary>
    ''' Builds a 12-character string from the same digit run as GetOwner. For "ABCDEF": 6566 + 1000
    ''' = 7566, then digits 5 to 12, "67686970", giving "756667686970".
    ''' </summary>
    Function CreateSerial() As String
        Dim KeyHash As Integer, i As Integer, ch As String, s As String, thisOwner As String
        thisOwner = GetOwner()
        If Len(thisOwner) > 0 Then
            For i = 1 To 6
                ch = Mid(thisOwner, i, 1)
                Dim x As Integer = Asc(ch)
                s = Trim(s & Trim(CStr(x)))
            Next
        End If
        KeyHash = Int(Mid(s, 1, 4)) + 1000
        s = KeyHash.ToString & Mid(s, 5, 8)
        CreateSerial = Mid(s, 1, 12)
    End Function

    Function DeviceName() As String
        ' The device host name comes from the DNS class.
        Return System.Net.Dns.GetHostName
    End Function
#End Region
#End Region
End Module
