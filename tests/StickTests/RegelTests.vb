'The rules the jobs rest on: the ** fields of a program line, Start.exe's connection check and the order of ColumnSorter.

Public Module RegelTests

	''' <summary>
	''' Feeds one line to the form's own parser: sets the private mTextZeile, calls
	''' TextzeileZerlegen late bound, then reads the fifteen private fields it fills and joins them
	''' with ";".
	''' </summary>
	Function Zerlegt(ByVal Zeile As String) As String
		Fenster.GetType().GetField("mTextZeile", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Fenster, Zeile)
		Fenster.TextzeileZerlegen()
		Return String.Join(";", {"mNr", "mRubrik", "mIconnummerInteger", "mProgrammname", "mVersion", "mAktualisierungsdatum", "mProgrammOrdner", "mProgrammZipDatei", "mAbhaengigVon", "mAbhaengigVon1", "mAbhaengigVon2", "mAbhaengigMehrfach1", "mAbhaengigMehrfach2", "mAbhaengigMehrfach3", "mNeu"}.Select(Function(n) CStr(Fenster.GetType().GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Fenster))))
	End Function

	Public Sub Test_Regel_Textzeile()
		Oeffnen()
		Gleich("007;Sprachen;12;Python;3.12;20240101;Python;Python.zip;;;;;;;Neu", Zerlegt("007**Sprachen**12**Python**3.12**20240101**Python**Python.zip****Neu"), "plain line")
		' A folder pair "/Java/JDK/" is expected split into mAbhaengigVon1 and 2, a "|A|B|C|" list
		' into mAbhaengigMehrfach1 to 3; fields missing at the end stay empty.
		Gleich("001;R;3;N;1;20240101;O;O.zip;/Java/JDK/;Java;JDK;;;;", Zerlegt("001**R**3**N**1**20240101**O**O.zip**/Java/JDK/**"), "one of two folders")
		Gleich("001;R;3;N;1;20240101;O;O.zip;|A|B|C|;;;A;B;C;", Zerlegt("001**R**3**N**1**20240101**O**O.zip**|A|B|C|**"), "several folders")
		Gleich("000;R;5;N;1.0;20240101101010;O;;;;;;;;", Zerlegt("000**R**5**N**1.0**20240101101010**O******"), "an installiert.txt line")
	End Sub

	'Start.exe's connection check: a host that does not answer the ping (RFC 5737 documentation address) is no connection
	Public Sub Test_Regel_Verbindung()
		' Loads the stick's real Start.exe as an assembly and sets its private URL, so
		' TestWebConnection is checked on its own: 1 for the server, 0 for a host that does not
		' answer.
		Dim mStart As Object = Activator.CreateInstance(Assembly.LoadFrom(Stick & "Start.exe").GetType("Start.MainForm"))
		Dim mURL = mStart.GetType().GetField("mUpdateControlURL", BindingFlags.NonPublic Or BindingFlags.Instance)
		mURL.SetValue(mStart, ServerURL)
		Gleich(1, mStart.TestWebConnection(), "the update server")
		mURL.SetValue(mStart, "http://198.51.100.1")
		Gleich(0, mStart.TestWebConnection(), "a host that does not answer")
	End Sub

	Public Sub Test_Regel_ColumnSorter()
		Dim mZeilen() As String = {"1**R**0**Bert**1**20240101", "2**R**0**Anna**1**20230101", "3**R**0**Anna**1**20250101", "4**R**0"}
		' Field indexes count from 0 after splitting on "**", and a minus sorts that field
		' descending: {3,-5} gives 4 (no field 3, so empty), then Anna 2025 (3) before Anna 2023
		' (2), then Bert (1).
		Array.Sort(mZeilen, New Verwaltung.ColumnSorter(New Integer() {3, -5}))
		Gleich("4,3,2,1", String.Join(",", mZeilen.Select(Function(z) z.Substring(0, 1))), "by name, then newest first; a missing field counts as empty")
		' {-3,5}: Bert first, Anna oldest first, the empty name last.
		Array.Sort(mZeilen, New Verwaltung.ColumnSorter(New Integer() {-3, 5}))
		Gleich("1,2,3,4", String.Join(",", mZeilen.Select(Function(z) z.Substring(0, 1))), "by name descending, then oldest first")
	End Sub

End Module
