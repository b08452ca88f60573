Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents ButtonEx16 As System.Windows.Forms.Button
	Friend WithEvents ButtonEx17 As System.Windows.Forms.Button
	Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents Label3 As System.Windows.Forms.Label

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub

	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
		Me.MainMenu1 = New System.Windows.Forms.MainMenu
		Me.MenuItem1 = New System.Windows.Forms.MenuItem
		Me.MenuItem2 = New System.Windows.Forms.MenuItem
		Me.MenuItem3 = New System.Windows.Forms.MenuItem
		Me.MenuItem4 = New System.Windows.Forms.MenuItem
		Me.MenuItem5 = New System.Windows.Forms.MenuItem
		Me.MenuItem6 = New System.Windows.Forms.MenuItem
		Me.MenuItem7 = New System.Windows.Forms.MenuItem
		Me.MenuItem8 = New System.Windows.Forms.MenuItem
		Me.ComboBox2 = New System.Windows.Forms.ComboBox
		Me.ButtonEx16 = New System.Windows.Forms.Button
		Me.ButtonEx17 = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
		Me.MainMenu1.MenuItems.Add(Me.MenuItem5)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem2)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem4)
		Me.MenuItem1.Text = "Main"
		Me.MenuItem2.Text = "Soft Reset"
		Me.MenuItem3.Text = "-"
		Me.MenuItem4.Text = "Exit"
		Me.MenuItem5.MenuItems.Add(Me.MenuItem6)
		Me.MenuItem5.MenuItems.Add(Me.MenuItem7)
		Me.MenuItem5.MenuItems.Add(Me.MenuItem8)
		Me.MenuItem5.Text = "About"
		Me.MenuItem6.Text = "About"
		Me.MenuItem7.Text = "-"
		Me.MenuItem8.Text = "Registration"
		Me.ComboBox2.Location = New System.Drawing.Point(56, 88)
		Me.ComboBox2.Size = New System.Drawing.Size(136, 22)
		Me.ButtonEx16.Location = New System.Drawing.Point(24, 128)
		Me.ButtonEx16.Size = New System.Drawing.Size(88, 24)
		Me.ButtonEx16.Text = "Scan/Move"
		Me.ButtonEx17.Location = New System.Drawing.Point(136, 128)
		Me.ButtonEx17.Size = New System.Drawing.Size(88, 24)
		Me.ButtonEx17.Text = "Undo"
		Me.Label1.Location = New System.Drawing.Point(32, 168)
		Me.Label1.Size = New System.Drawing.Size(184, 48)
		Me.Label1.Text = "Attention: A Soft Reset must be done after Scan/Move or Undo."
		Me.Label2.Location = New System.Drawing.Point(24, 64)
		Me.Label2.Size = New System.Drawing.Size(192, 16)
		Me.Label2.Text = "Move Pocket Informant DLLs to:"
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.Size = New System.Drawing.Size(240, 38)
		Me.Label3.Location = New System.Drawing.Point(208, 232)
		Me.Label3.Size = New System.Drawing.Size(56, 8)
		Me.Label3.Text = "Label3"
		Me.Label3.Visible = False
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.PictureBox1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.ButtonEx17)
		Me.Controls.Add(Me.ButtonEx16)
		Me.Controls.Add(Me.ComboBox2)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.Menu = Me.MainMenu1
		Me.MinimizeBox = False
		Me.Text = "PItoMem"
	End Sub
End Class
