'Runs each test on its own copy of the stick that tests/run.sh laid out with the README's command:
'   parent:  StickTests.exe <template stick> <update server URL> <repo>
'   child:   <stick>\Programme\PStart\StickTests.exe child <test>   (started by the parent, one test each)
'A test Sub "Test_X" runs in the child; an optional "Danach_X(stick, output)" checks in the parent after
'the child has ended (for jobs that end the program). Prints "N passed, N failed".

Module Runner

	Public Stick As String          'the stick of this test, ending in "/"
	Public ServerURL As String
	''' <summary>
	''' Every message box the timer answered, as "caption: text".
	''' </summary>
	Public Meldungen As New List(Of String)
	Private mAntworten As New Queue(Of Object)
	Private mTimer As Timer

	''' <summary>
	''' Parent arguments are the template stick, the server URL, the repo and an optional filter
	''' matched as part of the test name; the exit code is 1 also when no test ran.
	''' </summary>
	Function Main(ByVal args() As String) As Integer
		If args(0) = "child" Then Return Kind(args(1))
		Dim mBestanden, mFehler As Integer
		For Each mTest In GetType(Runner).Assembly.GetTypes().SelectMany(Function(t) t.GetMethods()).Where(Function(m) m.Name.StartsWith("Test_"))
			If args.Length > 3 AndAlso Not mTest.Name.Contains(args(3)) Then Continue For
			Dim mFehlertext As String = Elternteil(mTest, args(0), args(1), args(2))
			If mFehlertext = "" Then mBestanden += 1 : Console.WriteLine("PASS " & mTest.Name) Else mFehler += 1 : Console.WriteLine("FAIL " & mTest.Name & ": " & mFehlertext)
		Next
		Console.WriteLine(mBestanden & " passed, " & mFehler & " failed")
		Return If(mFehler = 0 And mBestanden > 0, 0, 1)
	End Function

	Function Elternteil(ByVal Test As MethodInfo, ByVal Vorlage As String, ByVal URL As String, ByVal Repo As String) As String
		' The process id and test name keep stick folders apart.
		Dim mStick As String = Path.Combine(Path.GetTempPath(), "sticktest-" & Process.GetCurrentProcess().Id & "-" & Test.Name) & "/"
		' "/." copies the template's contents, hidden files included, into the new folder.
		Warten("cp", "-a " & Q(Vorlage & "/.") & " " & Q(mStick))
		' The runner copies itself into Programme/PStart, so the child's StartupPath is there and
		' Kind finds the stick two levels up.
		File.Copy(GetType(Runner).Assembly.Location, mStick & "Programme/PStart/StickTests.exe")
		' exec lets mono replace the shell, so the waited process is the test itself; all output
		' goes to test.log.
		Dim mKind As New ProcessStartInfo("sh", "-c 'exec mono " & Q(mStick & "Programme/PStart/StickTests.exe") & " child " & Test.Name & " > " & Q(mStick & "test.log") & " 2>&1'") With {.UseShellExecute = False, .WorkingDirectory = mStick}
		mKind.EnvironmentVariables("MONO_IOMAP") = "all"
		mKind.EnvironmentVariables("MONO_PATH") = mStick & "Programme/PStart"
		' stubs/bin comes first, so its commands are found before the system's.
		mKind.EnvironmentVariables("PATH") = Repo & "/stubs/bin:" & Environment.GetEnvironmentVariable("PATH")
		mKind.EnvironmentVariables("STICK_SERVER_URL") = URL
		Dim mProzess = Process.Start(mKind)
		Dim mBeendet As Boolean = mProzess.WaitForExit(120000)
		If Not mBeendet Then mProzess.Kill()
		Dim mAusgabe As String = File.ReadAllText(mStick & "test.log")
		Dim mErgebnis As String = If(mBeendet, "", "timeout")
		Dim mDanach = Test.DeclaringType.GetMethod(Test.Name.Replace("Test_", "Danach_"))
		' The text after "FEHLER " (7 characters) is the failure Kind reported.
		If mErgebnis = "" And mAusgabe.Contains("FEHLER ") Then mErgebnis = mAusgabe.Substring(mAusgabe.IndexOf("FEHLER ") + 7).Trim
		' Without a Danach check, no FERTIG means the child ended before the test returned.
		If mErgebnis = "" And mDanach Is Nothing And Not mAusgabe.Contains("FERTIG") Then mErgebnis = "child ended early: " & Right(mAusgabe, 600)
		If mErgebnis = "" And mDanach IsNot Nothing Then
			Try
				mDanach.Invoke(Nothing, New Object() {mStick, mAusgabe})
			Catch ex As TargetInvocationException
				' The exception thrown inside the invoked Danach method is unwrapped to its
				' message.
				mErgebnis = ex.InnerException.Message
			End Try
		End If
		Aufraeumen(mStick)
		Return mErgebnis
	End Function

	'ends the processes that this test started (each names its own stick) and deletes the stick
	Sub Aufraeumen(ByVal Stick As String)
		For Each mOrdner In Directory.GetDirectories("/proc")
			Try
				Dim mPid As Integer
				' /proc entries with numeric names are processes; any whose command line, with
				' backslashes turned to slashes, names this stick is killed, and errors such as a
				' process already gone are ignored.
				If Integer.TryParse(Path.GetFileName(mOrdner), mPid) AndAlso File.ReadAllText(mOrdner & "/cmdline").Replace("\", "/").Contains(Stick) Then Process.GetProcessById(mPid).Kill()
			Catch ex As Exception
			End Try
		Next
		' Gives killed processes a moment before their folder is deleted.
		Threading.Thread.Sleep(300)
		Directory.Delete(Stick, True)
	End Sub

	Function Kind(ByVal Name As String) As Integer
		Stick = Path.GetFullPath(Path.Combine(Application.StartupPath, "../..")) & "/"
		ServerURL = Environment.GetEnvironmentVariable("STICK_SERVER_URL")
		' Polls for modal boxes every 200 ms; as a Forms timer it also ticks inside a box's own
		' message loop.
		mTimer = New Timer With {.Interval = 200}
		AddHandler mTimer.Tick, AddressOf Antworten
		mTimer.Start()
		Try
			GetType(Runner).Assembly.GetTypes().SelectMany(Function(t) t.GetMethods()).First(Function(m) m.Name = Name).Invoke(Nothing, Nothing)
			Console.WriteLine("FERTIG")
		Catch ex As TargetInvocationException
			' Reports the message and the first stack line containing "Tests", which points into
			' the test files.
			Console.WriteLine("FEHLER " & ex.InnerException.Message & " " & ex.InnerException.StackTrace.Split(vbLf(0)).FirstOrDefault(Function(z) z.Contains("Tests")))
		End Try
		Console.Out.Flush()
		' The exit code is 0 in every case, since the parent judges the output; Exit also ends a
		' child whose forms are still open.
		Environment.Exit(0)
		Return 0
	End Function

	'answers the modal boxes in the order given (a DialogResult, or a folder path for the folder dialog)
	Sub Antwort(ByVal ParamArray Antworten() As Object)
		For Each mAntwort In Antworten
			mAntworten.Enqueue(mAntwort)
		Next
	End Sub

	Private Sub Antworten(ByVal sender As Object, ByVal e As EventArgs)
		' A copy of the list, since closing a box changes OpenForms.
		For Each mForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
			Dim mTyp As String = mForm.GetType().FullName
			' The private msgbox_text of the message box form holds its text; with no queued
			' answer the box gets OK.
			If mTyp.EndsWith("MessageBoxForm") Then
				Dim mText = mForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mForm)
				Meldungen.Add(mForm.Text & ": " & mText)
				Console.WriteLine("MELDUNG " & mForm.Text & ": " & mText)
				mForm.DialogResult = If(mAntworten.Count > 0, mAntworten.Dequeue(), DialogResult.OK)
			ElseIf mTyp.EndsWith("DialogForm") Then
				' The folder dialog takes its path from the queue, so Antwort must queue one
				' before the dialog opens.
				Dim mDialog = Feld(Of FolderBrowserDialog)(Fenster, "meinFolderBrowserDialog")
				mDialog.SelectedPath = mAntworten.Dequeue()
				mForm.DialogResult = DialogResult.OK
			End If
		Next
	End Sub

	Sub Pumpen(ByVal Millisekunden As Integer)
		Dim mEnde = DateTime.Now.AddMilliseconds(Millisekunden)
		While DateTime.Now < mEnde
			' DoEvents keeps forms, handlers and the answering timer running while the test waits.
			Application.DoEvents()
			Threading.Thread.Sleep(20)
		End While
	End Sub

	Sub WartenBis(ByVal Bedingung As Func(Of Boolean), ByVal Was As String, Optional ByVal Sekunden As Integer = 30)
		Dim mEnde = DateTime.Now.AddSeconds(Sekunden)
		While Not Bedingung()
			' Checks about every 100 ms and throws after the given seconds, 30 by default.
			If DateTime.Now > mEnde Then Throw New Exception("waited in vain for " & Was)
			Pumpen(100)
		End While
	End Sub

	Sub Pruefe(ByVal Bedingung As Boolean, ByVal Was As String)
		If Not Bedingung Then Throw New Exception(Was)
	End Sub

	Sub Gleich(ByVal Erwartet As Object, ByVal Ist As Object, ByVal Was As String)
		' Object.Equals also needs equal types: an Integer 1 does not equal a Long 1.
		If Not Object.Equals(Erwartet, Ist) Then Throw New Exception(Was & ": expected <" & CStr(Erwartet) & "> but was <" & CStr(Ist) & ">")
	End Sub

	Function Feld(Of T)(ByVal Objekt As Object, ByVal Name As String) As T
		Return CType(Objekt.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Objekt), T)
	End Function

	'raises a protected On... event method of a control, as a click of the user does
	Sub Ausloesen(ByVal Steuerelement As Control, ByVal Methode As String, ByVal Argument As EventArgs)
		Steuerelement.GetType().GetMethod(Methode, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Steuerelement, New Object() {Argument})
	End Sub

	Function Einstellung(ByVal Name As String) As String
		' Trimmed, so a trailing line break in the file does not count.
		Return File.ReadAllText(Stick & "Programme/PStart/Settings/" & Name).Trim
	End Function

	Sub Schreibe(ByVal Datei As String, ByVal Text As String)
		Directory.CreateDirectory(Path.GetDirectoryName(Stick & Datei))
		File.WriteAllText(Stick & Datei, Text)
	End Sub

	Function Warten(ByVal Programm As String, ByVal Argumente As String) As Integer
		Dim mProzess = Process.Start(New ProcessStartInfo(Programm, Argumente) With {.UseShellExecute = False})
		If Not mProzess.WaitForExit(60000) Then mProzess.Kill() : Throw New Exception(Programm & " did not end")
		Return mProzess.ExitCode
	End Function

	Function Q(ByVal Text As String) As String
		Return Chr(34) & Text & Chr(34)
	End Function

End Module
