'Stand-in for the menu launcher Programme\PStart\Start.exe: started with START or StartEigen,
'it shows the <title> and the entries of START.xml or StartEigen.xml beside it until it is closed.

Public Class MenueForm
	Inherits Form

	Public Sub New()
		Dim mName As String = If(Environment.GetCommandLineArgs().Length > 1, Environment.GetCommandLineArgs()(1), "START")
		Dim mListe As New ListBox With {.Dock = DockStyle.Fill}
		Controls.Add(mListe)
		Dim mMenue = XElement.Load(IO.Path.Combine(Application.StartupPath, mName & ".xml"))
		Text = mMenue.<panel>.<title>.Value
		Controls.Add(New Label With {.Text = Text, .Dock = DockStyle.Top})
		For Each mEintrag In mMenue.Descendants("entry")
			mListe.Items.Add(mEintrag.Parent.@name & ": " & mEintrag.@name & "   " & mEintrag.@path & "   (Icon " & mEintrag.@icon & ")")
		Next
		Size = New Drawing.Size(700, 400)
	End Sub

End Class
