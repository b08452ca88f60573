''' <summary>
''' Registration form that checks a typed numeric key against a number derived from the device owner
''' name. On load it clears the inputs, sets the captions and shows "Registered" when vCompleto is
''' set. On click, RPNGen reads the owner through GetOwner, trims and shortens the name, and
''' computes a weighted sum of its character codes. A matching key writes two registry values and
''' exits the application; otherwise it shows "Invalid key."
''' </summary>
Public Class Registration

    Private Sub Registration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TextBox1.Text = ""
        Call ChangeLetreros()
        Me.Label4.Text = ""
        If vCompleto = True Then
            Me.ButtonEx1.Text = "Registered"
        End If

    End Sub

#Region "Rapida"
    Private Function RPNGen() As Long
        Dim Total As Double = 0, i As Integer, strOwner As String

        Dim R As Integer
        Me.Label3.Text = GetOwner()
        Dim strHO As String = Me.Label3.Text
        ' Names longer than 10 characters keep only their first and last five, so at most ten
        ' characters are weighted.
        strOwner = strHO.TrimEnd(CType(" ", Char))
        If Len(strOwner) > 10 Then
            strOwner = Microsoft.VisualBasic.Left(strOwner, 5) & Microsoft.VisualBasic.Right(strOwner, 5)
        End If
        For i = 0 To Len(strOwner) - 1
            R = Asc(Mid(strOwner, i + 1, 1))
            ' Character i gets weight 37 - 2i; for "Ann": 65*37 + 110*35 + 110*33 = 9885.
            Total += R * (37 - (i * 2))
        Next
        RPNGen = CLng(Total)
    End Function
#End Region

    Function ChangeLetreros()
        Me.Label1.Text = "Registered to: " & GetOwner()
        Me.Label2.Text = "Key:"
        Me.ButtonEx1.Text = "Register"
    End Function

    Private Sub ButtonEx1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonEx1.Click
        Dim convertido As String = CreateSerial()
        ' Blank or non-numeric input becomes "0" so that Int below does not throw on the text.
        If Len(Me.TextBox1.Text.Trim) = 0 Then Me.TextBox1.Text = "0"
        If IsNumeric(Me.TextBox1.Text.Clone) = False Then
            Me.TextBox1.Text = "0"
        End If
        If Int(Me.TextBox1.Text) = 12345 Then
            Application.Exit()
        End If

        ' RPNGen is called again here and in the registry write, and each call rereads the owner
        ' and rewrites Label3.
        If Int(Me.TextBox1.Text) = RPNGen() Then
            Me.Label4.Text = "Thanks for Buying PItoMem!"
            Registry.SetInt(Registry.RootKey.CurrentUser, "Software\Microsoft", "LongKSP", 1)
            Registry.SetInt(Registry.RootKey.CurrentUser, "Software\PItoMem", "RKey", RPNGen())
            MessageBox.Show("To complete the " & Chr(13) & _
                        "process the application" & Chr(13) & _
                        "will be closed.", "Thanks!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

            Application.Exit()
        Else
            Me.Label4.Text = "Invalid key."
        End If
        ' The box is cleared after a wrong key; Application.Exit only starts closing, so this line
        ' also runs after a match.
        Me.TextBox1.Text = ""
    End Sub
End Class
