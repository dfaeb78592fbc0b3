'The jobs of Verwaltung.exe, through MainForm's own handlers as the form joins them.

Public Module VerwaltungTests

	Public Fenster As Object   'the Verwaltung window (its class is Friend: members are bound late)
	''' <summary>
	''' Three lines in the ** fields that Zerlegt shows: number, Rubrik, icon, name, version, date,
	''' folder, zip, dependency, Neu; BlueJ needs Java, and Java is Neu.
	''' </summary>
	Public Const Liste As String = "001**Programmierung**3**BlueJ**5.4.1**20240315**BlueJ**BlueJ.zip**Java**" & vbCrLf &
		"002**Programmierung**37**Java**17.0.2**20240110**Java**Java.zip****Neu" & vbCrLf &
		"003**Editoren**21**Notepad++**8.6.4**20241105**NotepadPP**NotepadPP.zip****" & vbCrLf

	Sub Oeffnen()
		' Created by reflection from the assembly that holds ColumnSorter, since MainForm is
		' Friend; a second of pumping lets its load work run.
		Fenster = Activator.CreateInstance(GetType(Verwaltung.ColumnSorter).Assembly.GetType("Verwaltung.MainForm"))
		Fenster.Show()
		Pumpen(1000)
	End Sub

	Function Ctl(Of T As Control)(ByVal Name As String) As T
		' Searches nested controls and takes the first match; a missing name throws.
		Return CType(CType(Fenster, Form).Controls.Find(Name, True)(0), T)
	End Function

	Sub Klicken(ByVal Name As String)
		' PerformClick runs the handler at once; work that finishes later needs WartenBis.
		Ctl(Of Button)(Name).PerformClick()
		Pumpen(300)
	End Sub

	'a click of the mouse on a check box: it toggles, then raises MouseUp
	Sub Ankreuzen(ByVal Name As String)
		Dim mBox = Ctl(Of CheckBox)(Name)
		' The state is changed first and MouseUp raised after, the order of a real click.
		mBox.Checked = Not mBox.Checked
		Ausloesen(mBox, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
		Pumpen(300)
	End Sub

	Function Namen(ByVal Liste As ListView) As String
		' Column 1 holds the program name.
		Return String.Join(",", Liste.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text))
	End Function

	Sub Installiert(ByVal Ordner As String, ByVal Rubrik As String, ByVal Name As String, ByVal Datum As String)
		' Writes Rubrik**5**name**1.0**date**folder and three empty fields; 5 is the icon number
		' the menu shows.
		Schreibe("Programme/" & Ordner & "/installiert.txt", Rubrik & "**5**" & Name & "**1.0**" & Datum & "**" & Ordner & "******")
	End Sub

	Sub Online()
		Schreibe("Programme/PStart/Settings/UpdateControlURL.txt", ServerURL)
	End Sub

	Public Sub Test_Oeffnen()
		' "ofk_": offline, fix mode, no news, automatic update on, as the boxes below must show.
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "ofk_1.0")
		Schreibe("Programme/PStart/Settings/aktuellesEigeneDateienVerzeichnis.txt", Stick & "EigeneDateien")
		' The list file holds only "sortiert" while the .sic copy holds the full list; opening
		' must put the .sic content back.
		Schreibe("Programme/PStart/Settings/downloadbareprogramme.txt.sic", Liste)
		Schreibe("Programme/PStart/Settings/downloadbareprogramme.txt", "sortiert")
		' A sleeping process poses as the old menu launcher; its id is saved, and opening is
		' expected to end it.
		Dim mAlterMenueProzess = Process.Start("sleep", "120")
		Schreibe("Programme/PStart/Settings/StartProzessID.txt", mAlterMenueProzess.Id & vbCrLf)
		Oeffnen()
		Gleich("Informatikstick Verwaltung Version 1.0", Fenster.Text, "title")
		Pruefe(Ctl(Of CheckBox)("chkAutoUpdate").Checked And Not Ctl(Of CheckBox)("chkOnline").Checked And Not Ctl(Of CheckBox)("chkFlexibel").Checked And Ctl(Of CheckBox)("chkKeineNews").Checked, "option boxes from ofk_")
		Pruefe(Not Ctl(Of CheckBox)("chkStartEigen").Checked, "StartEigen box")
		Gleich(Stick & "EigeneDateien", Ctl(Of Label)("lblPfadEigeneDateien").Text, "EigeneDateien path")
		Pruefe(mAlterMenueProzess.WaitForExit(3000), "the old menu process is ended")
		Gleich(Liste, File.ReadAllText(Stick & "Programme/PStart/Settings/downloadbareprogramme.txt"), "list restored from .sic")
		' Without Online() the form is expected disconnected, with the install button off.
		Gleich("Verbindungsstatus: Getrennt", Ctl(Of Label)("lblVerbindung").Text, "connection")
		Pruefe(Not Ctl(Of Button)("btDownloadInstal").Enabled, "install button disabled offline")
		Pruefe(Meldungen.Count = 0, "no box: " & String.Join("|", Meldungen))
	End Sub

	Public Sub Test_EigeneDateienFehlt()
		' A folder that does not exist: one warning, then the stick's own EigeneDateien is shown
		' and saved.
		Schreibe("Programme/PStart/Settings/aktuellesEigeneDateienVerzeichnis.txt", "/gibt/es/nicht/EigeneDateien")
		Oeffnen()
		Pruefe(Meldungen.Count = 1 AndAlso Meldungen(0).Contains("/gibt/es/nicht/EigeneDateien kann derzeit nicht zugegriffen werden"), "warning: " & String.Join("|", Meldungen))
		Gleich(Stick & "EigeneDateien", Ctl(Of Label)("lblPfadEigeneDateien").Text, "fallback path")
		Gleich(Stick & "EigeneDateien", Einstellung("aktuellesEigeneDateienVerzeichnis.txt"), "fallback saved")
	End Sub

	Public Sub Test_ListeVerfuegbar()
		Schreibe("Programme/PStart/Settings/downloadbareprogramme.txt", Liste)
		Oeffnen()
		Dim mListe = Ctl(Of ListView)("lvDownloadAngebot")
		Gleich("BlueJ,Java,Notepad++", Namen(mListe), "names")
		' The date 20240315 is shown as 15.03.2024.
		Gleich("5.4.1|Programmierung|15.03.2024", String.Join("|", mListe.Items(0).SubItems(2).Text, mListe.Items(0).SubItems(3).Text, mListe.Items(0).SubItems(4).Text), "version, Rubrik, date")
		Gleich("Liste der auf dem Downloadserver verfügbaren 3 Programme", Ctl(Of Label)("lbVerfuegbareProgramme").Text, "count")
		' Java is Neu but stays black while lblNeu is hidden; once it is shown, a click on column
		' 0 redraws the list and colors Java red.
		Pruefe(mListe.Items(1).ForeColor = Color.Black, "Neu not marked while Neu is hidden")
		Ctl(Of Label)("lblNeu").Visible = True
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(0))
		Pruefe(mListe.Items(1).ForeColor = Color.Red And mListe.Items(0).ForeColor = Color.Black, "Neu line red")
	End Sub

	Public Sub Test_Sortieren()
		Schreibe("Programme/PStart/Settings/downloadbareprogramme.txt", Liste)
		Oeffnen()
		Dim mListe = Ctl(Of ListView)("lvDownloadAngebot")
		' Clicking the same header again flips arrow and order; the date column starts descending,
		' the others ascending.
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(3))
		Gleich("Rubrik ↑|Editoren", mListe.Columns(3).Text & "|" & mListe.Items(0).SubItems(3).Text, "Rubrik up")
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(3))
		Gleich("Rubrik ↓|Java,BlueJ,Notepad++", mListe.Columns(3).Text & "|" & Namen(mListe), "Rubrik down, then newest first")
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(1))
		' The Rubrik header loses its arrow once another column sorts.
		Gleich("Programmname ↑|Rubrik|BlueJ,Java,Notepad++", mListe.Columns(1).Text & "|" & mListe.Columns(3).Text & "|" & Namen(mListe), "name up")
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(1))
		Gleich("Notepad++,Java,BlueJ", Namen(mListe), "name down")
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(4))
		' 20241105, 20240315, 20240110: newest first.
		Gleich("bereitgest. ab ↓|Notepad++,BlueJ,Java", mListe.Columns(4).Text & "|" & Namen(mListe), "date down")
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(4))
		Gleich("bereitgest. ab ↑|Java,BlueJ,Notepad++", mListe.Columns(4).Text & "|" & Namen(mListe), "date up")
		Ausloesen(mListe, "OnColumnClick", New ColumnClickEventArgs(0))
		' Column 0 restores the file's order and removes the arrow.
		Gleich("bereitgest. ab|BlueJ,Java,Notepad++", mListe.Columns(4).Text & "|" & Namen(mListe), "anfordern: original order")
	End Sub

	Public Sub Test_ListeInstalliert()
		Oeffnen()
		Dim mListe = Ctl(Of ListView)("lvInstalliert")
		' With nothing installed the list holds one row whose name column carries this notice.
		Gleich("derzeit sind noch keine Programme installiert", Namen(mListe), "none installed")
		Installiert("BlueJ", "Programmierung", "BlueJ", "20240101101010")
		Installiert("NotepadPP", "Editoren", "Notepad++", "20240202101010")
		' Called late bound to refresh after installiert.txt files were added.
		Fenster.InstallierteProgrammeAnzeigen()
		' 20240202101010 is newer than 20240101101010, so Notepad++ comes first.
		Gleich("Notepad++,BlueJ", Namen(mListe), "installed, newest first")
		Gleich("Editoren|02.02.2024", mListe.Items(0).SubItems(3).Text & "|" & mListe.Items(0).SubItems(4).Text, "Rubrik, date")
		Gleich("Liste der auf dem Stick bisher installierten 2 Programme", Ctl(Of Label)("lbInstallierteProgramme").Text, "count")
	End Sub

	Public Sub Test_Entfernen()
		Installiert("BlueJ", "Programmierung", "BlueJ", "20240101101010")
		Installiert("Java", "Programmierung", "Java", "20240202101010")
		Oeffnen()
		Dim mListe = Ctl(Of ListView)("lvInstalliert")
		mListe.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text = "Java").Checked = True
		' Only the checked row's folder is deleted, and the list is refreshed.
		Klicken("btMarkierteProgrammeEntfernen")
		Pruefe(Not Directory.Exists(Stick & "Programme/Java") And Directory.Exists(Stick & "Programme/BlueJ"), "Java removed, BlueJ kept")
		Gleich("BlueJ", Namen(mListe), "list refreshed")
	End Sub

	Public Sub Test_Optionen()
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "_1.0")
		Oeffnen()
		' Each click toggles one letter, o offline, f fix mode, k no news, n no automatic update:
		' "_1.0" grows to o, of, ofk, nofk, then drops o to nfk, the letters kept in the order n,
		' o, f, k.
		Ankreuzen("chkOnline")
		Gleich("o_1.0", Einstellung("StartVersion.txt"), "offline")
		Ankreuzen("chkFlexibel")
		Gleich("of_1.0", Einstellung("StartVersion.txt"), "fix mode")
		Ankreuzen("chkKeineNews")
		Gleich("ofk_1.0", Einstellung("StartVersion.txt"), "no news")
		Ankreuzen("chkAutoUpdate")
		Gleich("nofk_1.0", Einstellung("StartVersion.txt"), "no automatic update (offline, before any server answer)")
		Ankreuzen("chkOnline")
		Gleich("nfk_1.0", Einstellung("StartVersion.txt"), "online again")
		' Switching to offline and to fix mode each shows its explanation.
		Pruefe(Meldungen.Any(Function(m) m.StartsWith("Was bedeutet >>Start im Offline Modus")) And Meldungen.Any(Function(m) m.StartsWith("Was bedeutet >>Start im Fix Modus")), "explanations: " & String.Join("|", Meldungen))
	End Sub

	Public Sub Test_StartEigen()
		Oeffnen()
		Ankreuzen("chkStartEigen")
		' Without StartEigen.xml the box springs back and StartEigen.txt is not written.
		Pruefe(Not Ctl(Of CheckBox)("chkStartEigen").Checked And Not File.Exists(Stick & "Programme/PStart/Settings/StartEigen.txt"), "without StartEigen.xml nothing is set")
		Pruefe(Meldungen.Last().StartsWith("Eigene Start-Menü Einstellungen noch nicht gesichert"), "warning")
		Schreibe("Programme/PStart/StartEigen.xml", "<menu/>")
		' With the XML present, checking writes StartEigen.txt and unchecking deletes it;
		' Start.exe reads this file (Test_Start_EigenesMenue).
		Ankreuzen("chkStartEigen")
		Pruefe(File.Exists(Stick & "Programme/PStart/Settings/StartEigen.txt"), "StartEigen.txt written")
		Ankreuzen("chkStartEigen")
		Pruefe(Not File.Exists(Stick & "Programme/PStart/Settings/StartEigen.txt"), "StartEigen.txt deleted")
	End Sub

	Public Sub Test_EigeneDateienPfad()
		Schreibe("Programme/PStart/Settings/aktuellesEigeneDateienVerzeichnis.txt", Stick & "EigeneDateien")
		Schreibe("EigeneDateien/Unterordner/Datei.txt", "meine Datei")
		Directory.CreateDirectory(Stick & "Ziel")
		Oeffnen()
		' The folder dialog gets Ziel from the queue; the folder is copied with its subfolders
		' into Ziel\EigeneDateien, and that path is saved.
		Antwort(Stick & "Ziel")
		Klicken("btEigeneDateienPfadAendern")
		Gleich("meine Datei", File.ReadAllText(Stick & "Ziel/EigeneDateien/Unterordner/Datei.txt"), "copied by xcopy")
		Gleich(Stick & "Ziel\EigeneDateien", Einstellung("aktuellesEigeneDateienVerzeichnis.txt"), "new path saved")
		Pruefe(Meldungen.Single().Contains("KOPIERT"), "notice")
		' Ziel\EigeneDateien now exists: the overwrite question is answered No, and the saved path
		' stays.
		Antwort(Stick & "Ziel", DialogResult.No)
		Klicken("btEigeneDateienPfadAendern")
		Pruefe(Meldungen.Last().Contains("Ziel\EigeneDateien existiert schon"), "overwrite question")
		Gleich(Stick & "Ziel\EigeneDateien", Einstellung("aktuellesEigeneDateienVerzeichnis.txt"), "kept without copy")
	End Sub

	Public Sub Test_Beenden()
		' A new Start.exe waits in Programme; ending the program also ends the child, so the swap
		' is checked in Danach_Beenden.
		File.WriteAllText(Stick & "Programme/Start.exe", "neue Start.exe")
		Oeffnen()
		Klicken("btProgrammende")
	End Sub

	Public Sub Danach_Beenden(ByVal Stick As String, ByVal Ausgabe As String)
		' Runs in the parent after the child ended; FERTIG would mean Programmende did not end the
		' program.
		Pruefe(Not Ausgabe.Contains("FERTIG"), "the program ends")
		Gleich("neue Start.exe", File.ReadAllText(Stick & "Start.exe"), "Start.exe swapped")
		Pruefe(Not File.Exists(Stick & "Programme/Start.exe"), "Programme/Start.exe moved")
	End Sub

	Public Sub Test_SchliessenUndHotline()
		' "n_": automatic update off, so closing must not move Programme/Start.exe into the root;
		' offline, no Start update is offered.
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "n_1.0")
		File.WriteAllText(Stick & "Programme/Start.exe", "neue Start.exe")
		Oeffnen()
		Pruefe(Not Ctl(Of Button)("btStartUpdate").Enabled, "no Start update offered without connection")
		Klicken("btHotline")
		Fenster.Close()
		Pumpen(300)
		Pruefe(File.ReadAllText(Stick & "Start.exe") <> "neue Start.exe" And File.Exists(Stick & "Programme/Start.exe"), "no swap without automatic update")
	End Sub

	'a line of the list of programs that was cut off: a real click on a column header sorts the list and fails showing it
	Public Sub Test_Fehlermeldung()
		Schreibe("Programme/PStart/Settings/downloadbareprogramme.txt", Liste)
		Oeffnen()
		' The cut line is added after loading, so only the sort on the click reads it.
		File.AppendAllText(Stick & "Programme/PStart/Settings/downloadbareprogramme.txt", "004**Editoren**21**Vim")
		Dim mListe = Ctl(Of ListView)("lvDownloadAngebot")
		' A point on the header of column 1, right of column 0 and 8 pixels down, turned into
		' screen coordinates for xdotool.
		Dim mKopf = mListe.PointToScreen(New Point(mListe.Columns(0).Width + 20, 8))
		Process.Start("xdotool", "mousemove " & mKopf.X & " " & mKopf.Y & " click 1")
		' Runs the message loop so the real click is handled; the expected error box ends the
		' program, and no FERTIG is printed.
		Application.Run(CType(Fenster, Form))
	End Sub

	Public Sub Danach_Fehlermeldung(ByVal Stick As String, ByVal Ausgabe As String)
		' The box's text reaches the output through the MELDUNG line Antworten prints.
		Pruefe(Ausgabe.Contains("MELDUNG Programm VERWALTUNG 1.0 Abbruch - Fehlermeldung: Senden Sie bitte diese Fehlermeldung per eMail an"), "error report: " & Right(Ausgabe, 400))
		Pruefe(Not Ausgabe.Contains("FERTIG"), "the program ends")
	End Sub

End Module
