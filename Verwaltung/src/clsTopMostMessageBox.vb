'Meldungsfenster, das vor allen anderen Fenstern bleibt

Public Class clsTopMostMessageBox

	Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
		' Owner for the box: a TopMost 1x1 form, kept off the taskbar and placed far off-screen,
		' so only the box itself is seen.
		Dim mTopForm As New Form
		mTopForm.TopMost = True
		mTopForm.ShowInTaskbar = False
		mTopForm.StartPosition = FormStartPosition.Manual
		mTopForm.Location = New Point(-32000, -32000)
		mTopForm.Size = New Size(1, 1)
		mTopForm.Show()
		mTopForm.Focus()
		Try
			Return MessageBox.Show(mTopForm, text, caption, buttons, icon)
		Finally
			' Runs whether the box returns or throws.
			mTopForm.Dispose()
		End Try
	End Function

End Class
