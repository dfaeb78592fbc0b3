'The online jobs of Verwaltung.exe against the update server stand-in that tests/run.sh started.

Public Module OnlineTests

	''' <summary>
	''' Writes the server URL before the form loads, then takes a non-empty text on
	''' btVerwaltungsUpdate as the sign that the server's answer has been handled.
	''' </summary>
	Sub OeffnenOnline()
		Online()
		Oeffnen()
		WartenBis(Function() Ctl(Of Button)("btVerwaltungsUpdate").Text <> "", "the answer of the server")
	End Sub

	'start.zip replaces the root Start.exe at once; no Programme/Start.exe waits for the closing
	Sub WartenAufStartExe()
		' Polls until the root Start.exe begins with "MZ", the header of a Windows executable, and
		' the downloaded start.zip is gone, so both the replacement and the cleanup are done.
		WartenBis(Function() File.ReadAllText(Stick & "Start.exe").StartsWith("MZ") And Not File.Exists(Stick & "Download/start.zip"), "start.zip unpacked into the root")
		Pruefe(Not File.Exists(Stick & "Programme/Start.exe"), "no Programme/Start.exe")
	End Sub

	Public Sub Test_Online_Automatisch()
		' Plain text in the root Start.exe, so the "MZ" check later proves it was replaced;
		' StartVersion.txt stays as laid out, and the recorded "_1.1" carries no option letters.
		File.WriteAllText(Stick & "Start.exe", "alte Start.exe")
		OeffnenOnline()
		WartenAufStartExe()
		Gleich("Verbindungsstatus: Verbunden", Ctl(Of Label)("lblVerbindung").Text, "connection")
		Pruefe(Ctl(Of Label)("lblNeu").Visible, "Neu shown")
		Gleich("20261201", Einstellung("LetzteAkualisierungInstallierbareProgramme.txt"), "date of the list")
		' Fetches the server's list directly, so both the settings copy and its .sic backup must
		' match it exactly.
		Dim mServerliste As String = New Net.WebClient().DownloadString(ServerURL & "/downloadbareprogramme.txt")
		Pruefe(mServerliste = File.ReadAllText(Stick & "Programme/PStart/Settings/downloadbareprogramme.txt") And mServerliste = File.ReadAllText(Stick & "Programme/PStart/Settings/downloadbareprogramme.txt.sic"), "list and .sic from the server")
		Dim mListe = Ctl(Of ListView)("lvDownloadAngebot")
		Gleich("BlueJ,Java,Notepad++,Xampp Test", Namen(mListe), "list")
		Pruefe(mListe.Items(1).ForeColor = Color.Red And mListe.Items(0).ForeColor = Color.Black, "Neu line red")
		Gleich("Start Vers. 1.1 installieren|Verwaltung Vers. 1.1 installieren", Ctl(Of Button)("btStartUpdate").Text & "|" & Ctl(Of Button)("btVerwaltungsUpdate").Text, "update buttons")
		Gleich("_1.1", Einstellung("StartVersion.txt"), "new Start version recorded")
		WartenAufMeldung("Es wurde die neue Version 1.1 des Programms Start.exe installiert")
	End Sub

	Public Sub Test_Online_Installieren()
		' "nf_" turns off automatic update (n) and sets fix mode (f), the letters Test_Optionen
		' sets; the fix mode reminder is expected as the first message.
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "nf_1.0")
		OeffnenOnline()
		Dim mListe = Ctl(Of ListView)("lvDownloadAngebot")
		' Rows 2 and 3 are Notepad++ and Xampp Test in the server's order; only Xampp Test's
		' download is expected to fail.
		mListe.Items(2).Checked = True
		mListe.Items(3).Checked = True
		Klicken("btDownloadInstal")
		WartenBis(Function() Meldungen.Any(Function(m) m = "Downloadfehler: XamppTest.zip konnte nicht heruntergeladen werden"), "the download error")
		' The re-enabled button marks the end of the batch; the failed download must not keep
		' Notepad++ from being installed.
		WartenBis(Function() File.Exists(Stick & "Programme/NotepadPP/installiert.txt") And Ctl(Of Button)("btDownloadInstal").Enabled, "the other program installed")
		'a second batch in the same session: the dependency is still found in its own row
		mListe.Items(0).Checked = True
		' With BlueJ checked alone, this click is expected only to tick Java in row 1 and warn, as
		' the fourth message, that BlueJ needs Java, installing nothing.
		Klicken("btDownloadInstal")
		Pruefe(mListe.Items(1).Checked And Meldungen.Count = 4 AndAlso Meldungen(3).Contains("Das Programm BlueJ setzt voraus, dass Java mit installiert ist!"), "dependency selected: " & String.Join("|", Meldungen))
		Pruefe(Meldungen(0).StartsWith("Fix-Modus ist eingestellt"), "fix mode reminder")
		Pruefe(Not Directory.Exists(Stick & "Programme/BlueJ"), "nothing installed yet")
		Klicken("btDownloadInstal")
		WartenBis(Function() Ctl(Of ListView)("lvInstalliert").Items.Count = 3 And Ctl(Of Button)("btDownloadInstal").Enabled, "BlueJ and Java installed")
		' Sorted before comparing, so the check does not rest on the row order of lvInstalliert.
		Gleich("BlueJ,Java,Notepad++", String.Join(",", Namen(Ctl(Of ListView)("lvInstalliert")).Split(","c).OrderBy(Function(n) n)), "installed list")
		Pruefe(File.ReadAllText(Stick & "Programme/BlueJ/installiert.txt").StartsWith("Programmierung**3**BlueJ**5.4.1**"), "installiert.txt")
		Pruefe(File.Exists(Stick & "Programme/Java/Java.txt") And File.Exists(Stick & "Icon/BlueJ.ico") And File.Exists(Stick & "Icon/Java.ico"), "unpacked, icons copied")
		Pruefe(Directory.GetFiles(Stick & "Download").Length = 0, "Download emptied")
	End Sub

	'the connection is lost after the window has opened: the server's name is gone, or its host (an address
	'of the documentation range, RFC 5737) no longer answers the ping
	Public Sub Test_Online_KeineVerbindung()
		OeffnenOnline()
		For Each mURL In {"http://host.invalid", "http://198.51.100.1"}
			' Replaces the private server URL by reflection after loading, so the connection is
			' lost only for the click.
			Fenster.GetType().GetField("mUpdateControlURL", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Fenster, mURL)
			Klicken("btDownloadInstal")
			Gleich("Verbindungsstatus: Getrennt", Ctl(Of Label)("lblVerbindung").Text, "connection to " & mURL)
			Gleich("Vorgang abgebrochen: Aktuell besteht keine Verbindung zum Downloadserver", Meldungen.Last(), "message")
			Ctl(Of Label)("lblVerbindung").Text = ""
		Next
		' Two messages in all, one per URL, so opening added none.
		Gleich(2, Meldungen.Count, "messages")
	End Sub

	Public Sub Test_Online_StartUpdate()
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "n_1.0")
		File.WriteAllText(Stick & "Start.exe", "alte Start.exe")
		OeffnenOnline()
		Gleich("Start Vers. 1.1 installieren", Ctl(Of Button)("btStartUpdate").Text, "offered")
		' With n set, the offered Start.exe is not fetched when the form opens.
		Pruefe(File.ReadAllText(Stick & "Start.exe") = "alte Start.exe", "not fetched without automatic update")
		' Two toggles leave the box as it was but rewrite StartVersion.txt, which must keep 1.0
		' and not take the offered 1.1.
		Ankreuzen("chkAutoUpdate")
		Ankreuzen("chkAutoUpdate")
		Gleich("n_1.0", Einstellung("StartVersion.txt"), "toggling records the installed version, not the offered one")
		' A click installs the offered version, with the n letter kept in "n_1.1".
		Klicken("btStartUpdate")
		WartenAufStartExe()
		Gleich("n_1.1", Einstellung("StartVersion.txt"), "new version recorded")
		Gleich("Die akuellste Start Vers. ist schon installiert", Ctl(Of Button)("btStartUpdate").Text, "button")
	End Sub

	Public Sub Test_Online_VerwaltungUpdate()
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "no_1.0")
		OeffnenOnline()
		' Expected only to prepare the update: VerwaltungVersion.txt gets x_1.0 for the next
		' Start.exe run (see Test_Start_OnlineVerwaltungVorgemerkt), and the o is dropped so Start
		' goes online.
		Klicken("btVerwaltungsUpdate")
		Gleich("x_1.0", Einstellung("VerwaltungVersion.txt"), "marked for the next start")
		Gleich("n_1.0", Einstellung("StartVersion.txt"), "Start switched online")
		Pruefe(Ctl(Of CheckBox)("chkOnline").Checked And Meldungen.Single().StartsWith("Update ist vorbereitet"), "box and message")
		Gleich("Die akuellste Verwaltung Vers. ist schon installiert", Ctl(Of Button)("btVerwaltungsUpdate").Text, "button")
	End Sub

End Module
