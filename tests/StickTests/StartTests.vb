'The jobs of Start.exe: the real program runs on the test's stick; the test reads what it wrote.

Public Module StartTests

	Sub StarteStart()
		' Waits for Start.exe to end (Warten allows 60 seconds) and expects exit code 0.
		Gleich(0, Warten("mono", Q(Stick & "Start.exe")), "exit code of Start.exe")
	End Sub

	Function Befehlszeile(ByVal Pid As String) As String
		' /proc separates and ends the arguments with NUL; turned into spaces, the line ends in a
		' space, hence checks such as EndsWith("START ").
		Return File.ReadAllText("/proc/" & Pid.Trim & "/cmdline").Replace(vbNullChar, " ")
	End Function

	'the message window stand-in notes what it shows in Ereignisanzeige.log
	Sub WartenAufMeldung(ByVal Text As String)
		Dim mDatei As String = Stick & "Programme/PStart/Ereignisanzeige.log"
		WartenBis(Function() File.Exists(mDatei) AndAlso File.ReadAllText(mDatei).Contains(Text), "the message " & Text)
	End Sub

	Function Menue() As XElement
		Return XElement.Load(Stick & "Programme/PStart/START.xml")
	End Function

	Public Sub Test_Start_OfflineFix()
		' "of_": offline and fix mode, so the shipped START.xml must stay byte for byte.
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "of_1.0")
		Installiert("BlueJ", "Programmierung", "BlueJ", "20240101101010")
		Dim mMenue As String = File.ReadAllText(Stick & "Programme/PStart/START.xml")
		StarteStart()
		' StartProzessID.txt holds the launcher's process id; its command line shows the path with
		' backslashes and the START argument.
		Pruefe(Befehlszeile(Einstellung("StartProzessID.txt")).EndsWith("Programme\PStart\Start.exe START "), "launcher started with START, its id saved")
		Gleich(mMenue, File.ReadAllText(Stick & "Programme/PStart/START.xml"), "fix mode leaves the shipped menu")
		Gleich("of_1.0", Einstellung("StartVersion.txt"), "settings kept")
	End Sub

	Public Sub Test_Start_OfflineFlexibel()
		' "o_": offline but flexible, so the menu is rebuilt from the installiert.txt files;
		' OhneInstallation has none and must get no entry.
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "o_1.0")
		Installiert("BlueJ", "Programmierung", "BlueJ", "20240101101010")
		Installiert("NotepadPP", "Editoren", "Notepad++", "20240202101010")
		Directory.CreateDirectory(Stick & "Programme/OhneInstallation")
		StarteStart()
		Dim mMenue = Menue()
		Pruefe(mMenue.<panel>.<title>.Value.StartsWith("Informatikstick  1.0  IP: "), "title: " & mMenue.<panel>.<title>.Value)
		Gleich("Editoren:Notepad++|Programmierung:BlueJ", String.Join("|", mMenue.Descendants("entry").Select(Function(e) e.Parent.@name & ":" & e.@name).OrderBy(Function(t) t)), "entries under their Rubrik")
		Dim mBlueJ = mMenue.Descendants("entry").First(Function(e) e.@name = "BlueJ")
		' Icon 5 and the folder come from the line Installiert wrote; the path is made absolute on
		' this stick.
		Gleich(Stick & "Programme\BlueJ|5", mBlueJ.@path & "|" & mBlueJ.@icon, "path on this stick and icon")
		Pruefe(Befehlszeile(Einstellung("StartProzessID.txt")).EndsWith("Start.exe START "), "launcher started")
	End Sub

	Public Sub Test_Start_EigenesMenue()
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "o_1.0")
		' An existing StartEigen.txt selects StartEigen.xml as the menu.
		Schreibe("Programme/PStart/Settings/StartEigen.txt", "")
		Schreibe("Programme/PStart/StartEigen.xml", "<menu><panel><entry name=""Eigen""/><title>alt</title></panel><group name=""X""/></menu>")
		Dim mMenue As String = File.ReadAllText(Stick & "Programme/PStart/START.xml")
		StarteStart()
		' Run twice, so a title already marked must not get a second "Eigenes Menü"; the rest of
		' the XML is kept and ü is written as &#xFC;.
		StarteStart()
		Dim mText As String = File.ReadAllText(Stick & "Programme/PStart/StartEigen.xml")
		Pruefe(mText.StartsWith("<menu><panel><entry name=""Eigen""/><title>Informatikstick  1.0  IP: ") And mText.EndsWith("   Eigenes Men&#xFC;</title></panel><group name=""X""/></menu>"), "title of the own menu: " & mText)
		Gleich(1, mText.Split(New String() {"Eigenes Men"}, StringSplitOptions.None).Length - 1, "marked once")
		Pruefe(Befehlszeile(Einstellung("StartProzessID.txt")).EndsWith("Start.exe StartEigen "), "launcher started with StartEigen")
		Gleich(mMenue, File.ReadAllText(Stick & "Programme/PStart/START.xml"), "START.xml unchanged")
	End Sub

	Public Sub Test_Start_Online()
		Online()
		' StartVersion.txt stays as laid out; allgemein.zip, Verwaltung 1.1 and Start 1.1 are all
		' expected to be installed in this one run.
		StarteStart()
		Gleich("1.1", Einstellung("AllgemeinVersion.txt"), "allgemein version")
		Pruefe(File.Exists(Stick & "Hilfe_und_Dokumentation/Hinweise.txt"), "allgemein.zip unpacked into the stick")
		Gleich("_1.1", Einstellung("VerwaltungVersion.txt"), "Verwaltung version")
		' Searches every process for one running this stick's Verwaltung.exe.
		Pruefe(Directory.GetDirectories("/proc").Any(Function(d) File.Exists(d & "/cmdline") AndAlso Befehlszeile(Path.GetFileName(d)).Contains(Stick & "Programme\PStart\Verwaltung.exe")), "Verwaltung.exe started")
		WartenAufMeldung("Es wurden neue Dateien dem Informatikstick hinzugefügt Es wurde die neue Version 1.1 des Programms Verwaltung.exe installiert Es sind neue Programme bzw. Updates installierbar.")
		WartenAufMeldung("Es wurde die neue Version 1.1 des Programms Start.exe installiert")
		Pruefe(Directory.GetFiles(Stick & "Download").Length = 0, "Download emptied")
	End Sub

	'Verwaltung's offline "installieren" left x_: the update is installed although automatic updates are off,
	'Start goes back offline keeping k, nothing else newer is installed, and the menu starts
	Public Sub Test_Start_OnlineVerwaltungVorgemerkt()
		Online()
		' "nk_": no automatic update and no news; the list date equals the one the server gives in
		' Test_Online_Automatisch.
		Schreibe("Programme/PStart/Settings/StartVersion.txt", "nk_1.0")
		Schreibe("Programme/PStart/Settings/VerwaltungVersion.txt", "x_1.0")
		Schreibe("Programme/PStart/Settings/LetzteAkualisierungInstallierbareProgramme.txt", "20261201")
		StarteStart()
		Gleich("_1.1", Einstellung("VerwaltungVersion.txt"), "Verwaltung version")
		' Expected to add o while keeping n and k, in the order n, o, k.
		Gleich("nok_1.0", Einstellung("StartVersion.txt"), "offline again, k kept")
		Gleich("1.0", Einstellung("AllgemeinVersion.txt"), "no allgemein.zip without automatic update")
		Pruefe(Not Directory.Exists(Stick & "Hilfe_und_Dokumentation"), "nothing unpacked")
		WartenAufMeldung("Es wurde die neue Version 1.1 des Programms Verwaltung.exe installiert")
		Pruefe(Befehlszeile(Einstellung("StartProzessID.txt")).EndsWith("Start.exe START "), "menu started")
		Pruefe(Menue().<panel>.<title>.Value.StartsWith("Informatikstick  1.0  IP: "), "menu written")
	End Sub

End Module
