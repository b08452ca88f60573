' Moves a fixed set of DLLs out of \Windows into a PI_DLLs folder on a chosen storage card, and
' appends that folder to the loader's SystemPath multi-string so the files can still be found
' there. Undo writes back the saved SystemPath and moves the files back. On load the form lists
' candidate cards and stores a backup of SystemPath plus the current location (SPLocation) under
' Software\PItoMem. It then runs registration checks that set vCompleto; without it the card
' controls stay disabled. Moving and undoing share the counters that movefiles updates.
Imports System.IO

''' <summary>
''' Description of Form1.
''' </summary>
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Both apply and undo loop over this list, so adding a name here covers both directions.
	''' </summary>
	Private filestomove() As String = {"PITools.dll", "PIResources.dll", "PINewTask.dll", "PINewContact.dll", "PINewAppt.dll", "PINewAlarmNote.dll", "PINewJournal.dll"}
	
	''' <summary>
	''' Set by movefiles when at least one file left \Windows in the current run; it chooses which
	''' summary message is shown.
	''' </summary>
	Dim movido As Boolean
	''' <summary>
	''' Running byte total of the moved files, divided by 1024 for the message.
	''' </summary>
	Dim qtymovida As Long
	''' <summary>
	''' Reset before each file; it stays False when that file was not moved out of \Windows.
	''' </summary>
	Dim indmov As Boolean
	''' <summary>
	''' The main entry point for the application.
	''' </summary>
	Shared Sub Main()
		Application.Run(New Form1())
	End Sub
	
	''' <summary>
	''' Constructor.
	''' </summary>
	Public Sub New()
		MyBase.New
		'
		' The Me.InitializeComponent call is required for Windows Forms designer support.
		'
		InitializeComponent
	End Sub
	
	Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim res As String = ""
		Dim cardFound As Boolean = False
		Handango = False

		Dim theDir As New System.IO.DirectoryInfo("\")
		For Each entry As FileSystemInfo In theDir.GetFileSystemInfos
			' Keeps root folders that have both the Directory and Temporary bits, and skips any
			' whose name contains "NETWORK".
			Const cardAttributes As FileAttributes = FileAttributes.Directory Or FileAttributes.Temporary
			If cardAttributes = (entry.Attributes And cardAttributes) _
			  AndAlso InStr(entry.Name.ToUpper, "NETWORK") = 0 Then
				ComboBox2.Items.Add(entry.Name)
				cardFound = True
			End If
		Next
		' "Windows" is always offered and means the files are in internal memory, not moved.
		ComboBox2.Items.Add("Windows")
		' With no card found, the choice is locked to Windows and both the apply and undo buttons
		' are disabled.
		If Not cardFound Then
			ComboBox2.Text = "Windows"
			ComboBox2.Enabled = False
			ButtonEx16.Enabled = False
			ButtonEx17.Enabled = False
		Else
			Dim sysPath() As String
			Try
				sysPath = Registry.GetStringMulti(Registry.RootKey.CurrentUser, "Software\PItoMem", "SysPath")
				res = sysPath(0)
			Catch ex As Exception
				res = ""
			End Try
			' This branch runs only when no usable backup exists, so the backup holds the loader
			' path before any card folder was appended. If the live value is also unusable,
			' "\Windows\" is written as the default.
			If InStr(res, "\") = 0 Then
				res = ""
				Try
					sysPath = Registry.GetStringMulti(Registry.RootKey.LocalMachine, "Loader", "SystemPath")
					res = sysPath(0)
				Catch ex As Exception
					res = ""
				End Try
				If InStr(res, "\") = 0 Then
					Dim v(0) As String : v(0) = "\Windows\"
					Try
						Registry.CreateKey(Registry.RootKey.LocalMachine, "Loader")
					Catch ex As Exception
					End Try
					Registry.SetStringMulti(Registry.RootKey.LocalMachine, "Loader", "SystemPath", v)
					sysPath = Registry.GetStringMulti(Registry.RootKey.LocalMachine, "Loader", "SystemPath")
				End If
				Try
					Registry.CreateKey(Registry.RootKey.CurrentUser, "Software\PItoMem")
				Catch ex As Exception
				End Try
				Registry.SetStringMulti(Registry.RootKey.CurrentUser, "Software\PItoMem", "SysPath", sysPath)
				Registry.SetString(Registry.RootKey.CurrentUser, "Software\PItoMem", "SPLocation", "Windows")
			End If
			' Showing SPLocation makes the combo reflect where the DLLs currently are.
			res = Registry.GetString(Registry.RootKey.CurrentUser, "Software\PItoMem", "SPLocation")
			ComboBox2.Text = res
		End If
		' checknew may exit the application; otherwise it ends in checkreg, which sets the
		' vCompleto flag read just below.
		checknew()

		If Not vCompleto Then
			ComboBox2.Text = "Windows"
			ComboBox2.Enabled = False
			ButtonEx16.Enabled = False
			ButtonEx17.Enabled = False
		End If
	End Sub
	
	Private Sub ButtonEx16_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonEx16.Click
		Dim fileName As String
		Dim qstr As String = "Please be sure that you have closed Pocket Informant." & vbCr & vbCr & "Continue?"
		' The default button is No, so just pressing Enter cancels.
		Dim answer As DialogResult = MessageBox.Show(qstr, "Stop!", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
		If answer = DialogResult.No Then Exit Sub

		If InStr(ComboBox2.Text, "Windows") Then
			MsgBox("Sorry, select Storage Device First.")
			Exit Sub
		End If
		' Once the trick is applied to one card, applying it to a different card is refused;
		' re-applying to the same card is allowed.
		Dim reg As String = Registry.GetString(Registry.RootKey.CurrentUser, "Software\PItoMem", "SPLocation")
		If InStr(reg, "Windows") = 0 Then
			If StrComp(Trim(reg), Trim(ComboBox2.Text)) <> 0 Then
				MsgBox("Sorry, but you have applied this trick already" & vbCr & "Select the same storage device or Undo it and apply it again.")
				Exit Sub
			End If
		End If

		Dim savedPath() As String
		Dim searchPath() As String
		' The new path is built from the backup, not from the live loader value, so applying it
		' again does not stack entries. Example: backup {"\Windows\"} with card "Storage Card"
		' gives {"\Windows\", "\Storage Card\PI_DLLs\"}.
		savedPath = Registry.GetStringMulti(Registry.RootKey.CurrentUser, "Software\PItoMem", "SysPath")
		Registry.SetString(Registry.RootKey.CurrentUser, "Software\PItoMem", "SPLocation", Trim(ComboBox2.Text))
		' ReDim to Length gives Length+1 slots; the extra last slot takes the card folder.
		ReDim searchPath(savedPath.Length)
		Dim i As Integer
		For i = 0 To savedPath.Length - 1 Step 1
			searchPath(i) = savedPath(i)
		Next
		searchPath(savedPath.Length) = "\" & Trim(ComboBox2.Text) & "\PI_DLLs\"
		Registry.SetStringMulti(Registry.RootKey.LocalMachine, "Loader", "SystemPath", searchPath)

		Try
			' Errors such as an existing folder are ignored.
			System.IO.Directory.CreateDirectory("\" & Trim(ComboBox2.Text) & "\PI_DLLs\")
		Catch ex As Exception
		End Try
		Cursor.Current = Cursors.WaitCursor
		qtymovida = 0
		movido = False
		For Each fileName In filestomove
			indmov = False
			movefiles("\Windows\" & fileName, "\" & Trim(ComboBox2.Text) & "\PI_DLLs\" & fileName)
			' When a file was not moved but is still in \Windows, any copy on the card is removed,
			' so only the \Windows copy remains.
			If Not indmov Then
				Try
					If IO.File.Exists("\Windows\" & fileName) Then
						DeleteFile("\" & Trim(ComboBox2.Text) & "\PI_DLLs\" & fileName)
					End If
				Catch ex As Exception
				End Try
			End If
		Next
		Cursor.Current = Cursors.Default
		If movido Then
			' Example: 153600 bytes gives 150 KBs.
			MsgBox(Math.Round(qtymovida / 1024, 2).ToString & " KBs have been moved to: \" & Trim(ComboBox2.Text) & "\PI_DLLs\")
		Else
			MsgBox("No files to be moved have been found." & vbCr & "You can try to move manually some of the dlls in \Windows to \" & Trim(ComboBox2.Text) & "\PI_DLLs\")
		End If
	End Sub
	
	Private Sub ButtonEx17_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonEx17.Click
		If InStr(ComboBox2.Text, "Windows") = 0 Then
			Dim qstr As String = "Please be sure that you have closed Pocket Informant." & vbCr & vbCr & "Continue?"
			Dim answer As DialogResult = MessageBox.Show(qstr, "Stop!", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
			If answer = DialogResult.No Then Exit Sub

			Dim syskv() As String = Registry.GetStringMulti(Registry.RootKey.CurrentUser, "Software\PItoMem", "SysPath")
			Dim storage As String = "\" & Registry.GetString(Registry.RootKey.CurrentUser, "Software\PItoMem", "SPLocation") & "\PI_DLLs"
			Registry.SetString(Registry.RootKey.CurrentUser, "Software\PItoMem", "SPLocation", "Windows")
			' Writing back the backup removes the card folder from the loader search path before
			' the files are moved back.
			Registry.SetStringMulti(Registry.RootKey.LocalMachine, "Loader", "SystemPath", syskv)
			movido = False
			Dim fileName As String
			Cursor.Current = Cursors.WaitCursor
			qtymovida = 0
			For Each fileName In filestomove
				' The counters stay untouched here, because movefiles counts a move only when the
				' source path contains "Windows".
				movefiles(storage & "\" & fileName, "\Windows\" & fileName)
				' When both copies exist, the move back did not happen, so the card copy is
				' deleted; if the file is in use, the user is told.
				If (IO.File.Exists("\Windows\" & fileName) And IO.File.Exists(storage & "\" & fileName)) Then
					Try
						DeleteFile(storage & "\" & fileName)
					Catch ex As Exception
						MsgBox("File " & fileName & " in use." _
						  & "The program was unable to delete this file from " & storage & "\")
					End Try
				End If
			Next
			Cursor.Current = Cursors.Default
			ComboBox2.Text = "Windows"
			ComboBox2.Refresh()
			MsgBox("Done!, Please soft reset your device.")
		Else
			MsgBox("Nothing to be undone! ")
		End If
	End Sub
	
	''' <summary>
	''' Moves one file, first clearing an existing destination when allowed; it updates the shared
	''' counters only for moves out of a \Windows path.
	''' </summary>
	Sub movefiles(ByVal Origen As String, ByVal Destino As String)
		Dim Encontrado As FileInfo = New FileInfo(Origen)

		' An existing destination is deleted first only when the destination is not under Windows
		' and the source exists, so File.Move does not fail; \Windows copies are never
		' overwritten.
		If (IO.File.Exists(Destino)) And (InStr(Destino, "Windows") = 0) Then
			If IO.File.Exists(Origen) Then
				Try
					DeleteFile(Destino)
				Catch ex As Exception
				End Try
			End If
		End If

		' A read-only source is left where it is and is not counted.
		If ((Encontrado.Attributes And FileAttributes.ReadOnly) = 0) Then
			If IO.File.Exists(Origen) Then
				Try
					IO.File.Move(Origen, Destino)
				Catch ex As Exception
					' A failed move returns with indmov still False.
					Exit Sub
				End Try
			End If
			' It counts a file only when the source is gone afterwards and the source path
			' contains "Windows".
			If Not IO.File.Exists(Origen) And Not InStr(Origen, "Windows") = 0 Then
				Dim movedFile As New FileInfo(Destino)
				qtymovida = qtymovida + movedFile.Length
				movido = True
				indmov = True
			End If
		End If
	End Sub
	
	''' <summary>
	''' The read-only bit is cleared first so the delete can proceed; exceptions from the delete
	''' reach the caller, which catches them.
	''' </summary>
	Function DeleteFile(ByVal filename As String)
		Dim afile As New FileInfo(filename)

		If ((afile.Attributes And FileAttributes.ReadOnly) <> 0) Then
			' Subtracting is only safe here because the bit was just checked to be set.
			afile.Attributes = afile.Attributes - FileAttributes.ReadOnly
		End If

		IO.File.Delete(filename)
	End Function
	
	Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem2.Click
		SoftReset()
	End Sub
	Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
		Me.Close()
	End Sub
	
	Private Sub MenuItem8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem8.Click
		Dim VentanaR As New Registration
		Dim title As String = "PItoMem"
		Me.Text = ""
		VentanaR.Text = title
		VentanaR.ShowDialog()
		VentanaR.Close()
		Me.Text = title
	End Sub
	

	''' <summary>
	''' A missing or zero RKey shows the demo notice, and a key that differs from RPNGen closes the
	''' application; the other paths continue to checkrest.
	''' </summary>
	Private Function checknew()
		Dim rkey As Integer = 0
		Try
			rkey = Registry.GetInt(Registry.RootKey.CurrentUser, "Software\PItoMem", "RKey")
		Catch ex As Exception
		End Try
		If (rkey = 0) Then
			MsgBox("This is a Demo")
			checkrest()
		ElseIf rkey <> RPNGen() Then
			MsgBox("Owner Information has changed at Start\Settings!")
			Application.Exit()
		Else
			checkrest()
		End If
	End Function
	
	
	
	''' <summary>
	''' Both branches call checkreg; a zero or missing LongKSP only adds a message first.
	''' </summary>
	Public Function checkrest()
		Dim regKEY2 As Integer = 0
		Try
			regKEY2 = Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Microsoft", "LongKSP")
		Catch ex As Exception
			regKEY2 = 0
		End Try
		If (regKEY2 = 0) Then
			MsgBox("Made by the creator of Tweaks2K2. The ultimate registry hacking Tool.")
			checkreg()
		Else
			checkreg()
		End If
	End Function
	
	
	Public Function checkreg()
		Dim regKEY2 As Integer = 0
		Dim rkey As Integer = 0

		Try
			regKEY2 = Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Microsoft", "LongKSP")
		Catch ex As Exception
		End Try
		Try
			rkey = Registry.GetInt(Registry.RootKey.CurrentUser, "Software\PItoMem", "RKey")
		Catch ex As Exception
		End Try
		' vCompleto is True only when RKey equals the key computed from the owner name and LongKSP
		' equals 1.
		If (Val(rkey.ToString) = RPNGen()) And (Val(regKEY2.ToString) = 1) Then
			vCompleto = True
		Else
			vCompleto = False
		End If
	End Function
	
	Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem6.Click
		Dim ventA As New About
		Dim title As String = "PItoMem"
		Me.Text = ""
		ventA.Text = title
		ventA.ShowDialog()
		ventA.Close()
		Me.Text = title
	End Sub

	''' <summary>
	''' Computes a key from the owner name, which it also shows in Label3. Trailing spaces are
	''' trimmed, and names over 10 characters are cut to their first 5 and last 5 characters. The
	''' character at position i is weighted by 37-2i, so "AB" gives 65*37 + 66*35 = 4715.
	''' </summary>
	Private Function RPNGen() As Long
		Dim ant As Double = 0
		Dim OVal As Integer
		Label3.Text = GetOwner()
		Dim n2 As String = Label3.Text
		Dim cKEY As Long
		Dim cTemp As String = n2.TrimEnd(" "c)
		If Len(cTemp) > 10 Then cTemp = Strings.Left(cTemp, 5) & Strings.Right(cTemp, 5)
		For i As Integer = 0 To Len(cTemp) - 1 Step 1
			OVal = Asc(Mid(cTemp, i + 1, 1))
			ant = ant + (OVal * (37 - (i * 2)))
		Next i
		cKEY = ant
		Return cKEY
	End Function
End Class
