'Stand-in for the message window Programme\PStart\Ereignisanzeige.exe: shows the message given
'on its command line and notes it, with its process id, in Ereignisanzeige.log beside it.

Public Class EreignisForm
	Inherits Form

	Public Sub New()
		Dim mText As String = String.Join(" ", Environment.GetCommandLineArgs().Skip(1))
		IO.File.AppendAllText(IO.Path.Combine(Application.StartupPath, "Ereignisanzeige.log"), Process.GetCurrentProcess().Id & vbTab & mText & vbLf)
		Controls.Add(New Label With {.Text = mText, .Dock = DockStyle.Fill})
		Text = "Ereignisanzeige"
		Size = New Drawing.Size(500, 200)
	End Sub

End Class
