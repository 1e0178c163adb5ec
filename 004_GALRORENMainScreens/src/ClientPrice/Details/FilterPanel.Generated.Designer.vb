Namespace ClientPrice.Details
Partial Public Class FilterPanel

	''' <summary>
	''' Required method for Designer support - do not modify 
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.SuspendLayout()
		'
		'ClientPrice_Details_FilterPanel
		'
		Me.BackColor = System.Drawing.Color.White
		Me.Name = "Filters"
		Me.Size = New System.Drawing.Size(432, 432)
		Me.ResumeLayout(False)

	End Sub
	
End Class
End Namespace
