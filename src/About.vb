' Fills the About form's labels on load, choosing the site text by a flag and showing the assembly
' version.
Imports System.Reflection
Public Class About

	Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Label1.Text = "by"
		Label5.Text = "Tested by"
		' Only this Boolean flag decides which of the two site strings is shown.
		If Handango Then
			Label7.Text = "www.Handango.com"
		Else
			Label7.Text = "www.vendor.example"
		End If
		Label8.Text = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
	End Sub
End Class
