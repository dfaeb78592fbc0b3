Imports Microsoft.Win32
Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports System.Uri
Imports System.Management
Imports System.Threading

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Install root with a trailing separator. Every settings, download and program path in this
    ''' class is built by appending a relative path to it.
    ''' </summary>
    Dim mInstalVerzeichnisBackSlash As String
    ''' <summary>
    ''' First IPv4 address of this host, shown in the menu title. It stays empty when the lookup
    ''' fails.
    ''' </summary>
    Dim mMeineIP As String
    Dim mFileName As String
    ''' <summary>
    ''' Holds the whole content of StartVersion.txt while the letter prefix is parsed. After that it
    ''' holds only the version part after the first "_".
    ''' </summary>
    Dim mStartVersion As String

    Dim mStartProzessID As String
    ''' <summary>
    ''' Parallel to mDownloadDateiListe: entry i is the control URL plus "/" plus file name i,
    ''' filled in the load handler.
    ''' </summary>
    Dim mDownloadURLListe() As String
    Dim mDownloadDateiListe() As String
    Dim mMessagetext As String
    Dim mVerwaltungsUpdate As String
    ''' <summary>
    ''' True when VerwaltungVersion.txt starts with "x". It lets step 3 install a newer Verwaltung
    ''' version even when automatic updating is off.
    ''' </summary>
    Dim mVerwaltungsUpdateInstallieren As Boolean
    Dim mVerwaltungVersion As String
    ''' <summary>
    ''' Index of the file being fetched. StartNextDownload raises it by one and the completion
    ''' handler branches on it. Handler branches may raise it once more to skip an archive.
    ''' </summary>
    Dim mStartDownload As Integer
    Dim mNeueVerwaltungEXE As Boolean
    Dim mLetzteAkualisierungInstallierbareProgramme As String
    Dim mInstallUpdate As String
    Dim mAllgemeinUpdate As String
    Dim mAllgemeinVersion As String
    ''' <summary>
    ''' Set at step 1 when the server's general-files version is newer and automatic updating is on.
    ''' Step 2 extracts its archive only while this is True.
    ''' </summary>
    Dim mAllgemeinNeu As Boolean
    Dim mFundstelle As Integer
    Dim txt As String
    ''' <summary>
    ''' Parsed from the letters before "_" in StartVersion.txt: "n" clears mAutoUpdate, "o" clears
    ''' mOnline, "f" clears mFlexibel and "k" sets mKeineNews.
    ''' </summary>
    Dim mAutoUpdate As Boolean
    Dim mOnline As Boolean
    Dim mFlexibel As Boolean
    ''' <summary>
    ''' Letter prefix rebuilt from the four flags by prznofkInfoUpdate, always ending in "_".
    ''' </summary>
    Dim nofkInfo As String
    Dim mStartUpdate As String
    ''' <summary>
    ''' The parts of StartEigen.xml before the first "&lt;title&gt;" and from the following
    ''' "&lt;/panel&gt;" on, kept while the title between them is replaced.
    ''' </summary>
    Dim mTextTeil1 As String
    Dim mTextTeil2 As String
    Dim mEreignisanzeigeProzessID As String
    Dim mUpdateControlURL As String
    Dim mKeineNews As Boolean

    ''' <summary>
    ''' Reads the settings files, builds the update URLs and then either starts the download chain
    ''' or launches the menu at once. StartVersion.txt, VerwaltungVersion.txt and
    ''' AllgemeinVersion.txt are read unconditionally, so ReadAllText throws if one of them is
    ''' absent.
    ''' </summary>
    Sub MainFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        mInstalVerzeichnisBackSlash = System.Windows.Forms.Application.StartupPath
        ' The separator is appended only when it is absent, so relative paths such as
        ' "Programme\PStart\..." join correctly either way.
        If Not mInstalVerzeichnisBackSlash.EndsWith(IO.Path.DirectorySeparatorChar) Then mInstalVerzeichnisBackSlash &= IO.Path.DirectorySeparatorChar
        mMessagetext = ""

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
        mStartVersion = IO.File.ReadAllText(mFileName).Trim
        ' Example: "nf_2.3" gives the prefix "nf". Automatic update and flexible mode are then
        ' off, online stays on, the news flag stays off, and the version becomes "2.3".
        mFundstelle = mStartVersion.IndexOf("_")
        ' Math.Max turns a missing "_" (IndexOf -1) into an empty prefix. All flags then take
        ' their defaults, and the Substring below keeps the whole text as the version.
        txt = mStartVersion.Substring(0, Math.Max(mFundstelle, 0))
        mAutoUpdate = (txt.IndexOf("n") = -1)
        mOnline = (txt.IndexOf("o") = -1)
        mFlexibel = (txt.IndexOf("f") = -1)
        ' Unlike the other three letters, "k" switches its flag on when present.
        mKeineNews = (txt.IndexOf("k") > -1)
        mStartVersion = mStartVersion.Substring(mFundstelle + 1)

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\VerwaltungVersion.txt"
        mVerwaltungVersion = IO.File.ReadAllText(mFileName).Trim
        ' The "x" prefix is written by Verwaltung's update button while offline. It is tested
        ' before the part up to "_" is cut away.
        mVerwaltungsUpdateInstallieren = mVerwaltungVersion.StartsWith("x")
        mVerwaltungVersion = mVerwaltungVersion.Substring(mVerwaltungVersion.IndexOf("_") + 1)

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\AllgemeinVersion.txt"
        ' Kept with its full text and compared as a string with allgemeinupdate.txt at step 1.
        mAllgemeinVersion = IO.File.ReadAllText(mFileName).Trim

        ' Default control URL. An existing UpdateControlURL.txt replaces it, and every download
        ' URL below is built from the resulting value.
        mUpdateControlURL = "https://www.bildungsserver.example/informatik/s2020"
        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\UpdateControlURL.txt"
        If IO.File.Exists(mFileName) Then mUpdateControlURL = IO.File.ReadAllText(mFileName).Trim

        mMeineIP = ""
        Try
            ' Takes the first InterNetwork (IPv4) address. Any DNS failure is swallowed and leaves
            ' mMeineIP empty.
            For Each mAdresse As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                If mAdresse.AddressFamily = Sockets.AddressFamily.InterNetwork Then mMeineIP = mAdresse.ToString : Exit For
            Next
        Catch ex As Exception
        End Try

        ' Order matters: the completion handler identifies each file only by its index 0 to 5.
        ' Reordering this array changes which branch handles which file.
        mDownloadDateiListe = New String() {"startupdate.txt", "allgemeinupdate.txt", "allgemein.zip", "verwaltungupdate.txt", "verwaltung.zip", "installupdate.txt"}
        ReDim mDownloadURLListe(mDownloadDateiListe.Length - 1)
        For i As Integer = 0 To mDownloadDateiListe.Length - 1
            mDownloadURLListe(i) = mUpdateControlURL & "/" & mDownloadDateiListe(i)
        Next

        ' In offline mode, or when the ping fails, all updates are skipped and the menu is
        ' launched at once. Starting at -1 makes the first StartNextDownload call fetch index 0.
        If mOnline AndAlso TestWebConnection() = 1 Then
            mStartDownload = -1
            StartNextDownload()
        Else
            StartMenueStarten()
        End If
    End Sub

    ''' <summary>
    ''' Advances to the next index and starts one asynchronous download. The completion handler
    ''' calls back here, so the files are fetched strictly one after another.
    ''' </summary>
    Public Sub StartNextDownload()
        mStartDownload += 1
        If (mStartDownload < 7) Then
            Dim meinWebClientStart As New WebClient
            ' Default Windows credentials are used for both the server and the proxy. A fixed
            ' Cookie header is sent with every request.
            meinWebClientStart.UseDefaultCredentials = True
            meinWebClientStart.Credentials = System.Net.CredentialCache.DefaultCredentials
            meinWebClientStart.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            AddHandler meinWebClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
            meinWebClientStart.Headers.Add("Cookie", "__test=3c020c18923605cf39e4292d69038f3a")
            ' The file lands in the Download folder under its own name, where the completion
            ' handler looks for it.
            meinWebClientStart.DownloadFileAsync(New System.Uri(mDownloadURLListe(mStartDownload)), mInstalVerzeichnisBackSlash & "\Download\" + mDownloadDateiListe(mStartDownload))
        End If
    End Sub

    ''' <summary>
    ''' Handles the file for index mStartDownload, empties the Download folder and requests the next
    ''' file. Steps 2 and 4 unpack archives with the bundled 7z.exe. Step 5 either hands over to
    ''' Verwaltung.exe or launches the menu, and both paths end the program.
    ''' </summary>
    Sub meinWebClientStart_DownloadCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        ' Step 0 runs only with automatic updating on. Otherwise startupdate.txt stays in Download
        ' until the next step empties the folder.
        If ((mStartDownload = 0) And mAutoUpdate) Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\startupdate.txt"
            If (IO.File.Exists(mFileName)) Then
                mStartUpdate = IO.File.ReadAllText(mFileName)
                mStartUpdate = mStartUpdate.Trim
                ' Versions are compared as strings; an update that is not newer is blanked.
                If (mStartUpdate <= mStartVersion) Then
                    mStartUpdate = ""
                End If
                ' Deleting every file here keeps Download empty, so each later File.Exists check
                ' sees only the file fetched for its own step. Files that cannot be deleted are
                ' skipped silently.
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    Try
                        My.Computer.FileSystem.DeleteFile(foundFile)
                    Catch ex As Exception
                    End Try
                Next
            End If

        End If

        If (mStartDownload = 1) Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\allgemeinupdate.txt"

            If (IO.File.Exists(mFileName)) Then
                mAllgemeinUpdate = IO.File.ReadAllText(mFileName)

                mAllgemeinUpdate = mAllgemeinUpdate.Trim
                ' Example: stored "5" and server "6" with automatic updating on sets
                ' mAllgemeinNeu. Otherwise the index jumps from 1 to 2, the step-2 branch is
                ' passed over, and StartNextDownload moves on to index 3, so allgemein.zip is
                ' never fetched.
                If ((mAllgemeinUpdate > mAllgemeinVersion) And mAutoUpdate) Then
                    mAllgemeinNeu = True
                Else
                    mStartDownload += 1
                End If
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    Try
                        My.Computer.FileSystem.DeleteFile(foundFile)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If


        If ((mStartDownload = 2) And mAllgemeinNeu) Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\allgemein.zip"
            If (IO.File.Exists(mFileName)) Then

                Dim extract As New Process
                extract.StartInfo.FileName = mInstalVerzeichnisBackSlash & "Programme\7-Zip\7z.exe"
                ' "x" extracts with folder paths, "-aoa" overwrites existing files and "-y"
                ' answers every prompt. The archive is unpacked unattended into the install root.
                extract.StartInfo.Arguments = "x -aoa -y  " + Chr(34) + mInstalVerzeichnisBackSlash + "Download\allgemein.zip" + Chr(34) + " -o" + mInstalVerzeichnisBackSlash
                extract.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                extract.Start()
                'Wait for streaming to end.
                extract.WaitForExit()
                ' WaitForExit blocks until the extractor ends, so the version file is rewritten
                ' only after extraction.
                If (extract.HasExited = True) Then
                    ' Starts the message later passed to Ereignisanzeige.exe; later steps append
                    ' to it.
                    mMessagetext = "Es wurden neue Dateien dem Informatikstick hinzugefügt" & vbNewLine & vbNewLine

                    mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\AllgemeinVersion.txt"
                    ' Storing the new version stops the same archive being installed again at the
                    ' next start.
                    Dim meinStreamWriter_1 As New StreamWriter(mFileName)
                    meinStreamWriter_1.WriteLine(mAllgemeinUpdate.Trim)
                    meinStreamWriter_1.Close()
                End If
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    Try
                        My.Computer.FileSystem.DeleteFile(foundFile)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If

        If (mStartDownload = 3) Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\verwaltungupdate.txt"

            If (IO.File.Exists(mFileName)) Then
                mVerwaltungsUpdate = IO.File.ReadAllText(mFileName)

                mVerwaltungsUpdate = mVerwaltungsUpdate.Trim
                ' A newer Verwaltung version is installed when automatic updating is on or the "x"
                ' marker was set. If it is newer but neither holds, the index jumps to 4 and
                ' verwaltung.zip is skipped. If it is not newer, the index stays, verwaltung.zip
                ' is still fetched at 4, and the step-4 branch ignores it because
                ' mNeueVerwaltungEXE stays False.
                If (mVerwaltungsUpdate > mVerwaltungVersion) Then
                    If (mAutoUpdate Or mVerwaltungsUpdateInstallieren) Then
                        mNeueVerwaltungEXE = True
                    Else
                        mStartDownload += 1
                    End If
                End If
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    Try
                        My.Computer.FileSystem.DeleteFile(foundFile)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If


        If ((mStartDownload = 4) And mNeueVerwaltungEXE) Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\verwaltung.zip"
            If (IO.File.Exists(mFileName)) Then

                Dim extract As New Process
                extract.StartInfo.FileName = mInstalVerzeichnisBackSlash & "Programme\7-Zip\7z.exe"
                ' Unlike step 2, this archive goes into Programme\PStart, the folder holding
                ' Verwaltung.exe and the Settings files.
                extract.StartInfo.Arguments = "x -aoa -y  " + Chr(34) + mInstalVerzeichnisBackSlash + "Download\verwaltung.zip" + Chr(34) + " -o" + Chr(34) + mInstalVerzeichnisBackSlash + "Programme\PStart" + Chr(34)
                extract.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                extract.Start()
                'Wait for streaming to end.
                extract.WaitForExit()
                If (extract.HasExited = True) Then
                    mMessagetext += "Es wurde die neue Version " & mVerwaltungsUpdate & " des Programms Verwaltung.exe installiert" & vbNewLine & vbNewLine
                    mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\VerwaltungVersion.txt"
                    ' The version file is read again after extraction. An "x" at its start means
                    ' the update was requested from Verwaltung while offline.
                    mVerwaltungVersion = IO.File.ReadAllText(mFileName)
                    mVerwaltungVersion = mVerwaltungVersion.Trim
                    If (mVerwaltungVersion.Substring(0, 1) = "x") Then
                        ' Switches back to offline mode: the prefix rebuilt from the flags now
                        ' contains "o" and is written back in front of the start version.
                        mOnline = False
                        prznofkInfoUpdate()
                        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
                        Dim meinStreamWriter_Start As New StreamWriter(mFileName)
                        meinStreamWriter_Start.WriteLine(nofkInfo & mStartVersion.Trim)
                        meinStreamWriter_Start.Close()
                    End If
                    mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\VerwaltungVersion.txt"
                    If (IO.File.Exists(mFileName)) Then
                        Dim meinStreamWriter_Verwaltung As New StreamWriter(mFileName)
                        ' Rewritten with a bare "_" prefix, which removes any "x" marker and
                        ' records the installed version.
                        meinStreamWriter_Verwaltung.WriteLine("_" + mVerwaltungsUpdate.Trim)
                        meinStreamWriter_Verwaltung.Close()
                    End If

                End If

                For Each foundFile As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    Try
                        My.Computer.FileSystem.DeleteFile(foundFile)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If

        If (mStartDownload = 5) Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\installupdate.txt"

            If (IO.File.Exists(mFileName)) Then
                mInstallUpdate = IO.File.ReadAllText(mFileName)

                mInstallUpdate = mInstallUpdate.Trim
                ' Both stamps are trimmed and compared as strings. The settings file is read
                ' unconditionally, so it must exist.
                mLetzteAkualisierungInstallierbareProgramme = IO.File.ReadAllText(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\LetzteAkualisierungInstallierbareProgramme.txt")
                mLetzteAkualisierungInstallierbareProgramme = mLetzteAkualisierungInstallierbareProgramme.Trim
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    Try
                        My.Computer.FileSystem.DeleteFile(foundFile)
                    Catch ex As Exception
                    End Try
                Next
                ' New installable programs: Verwaltung.exe is launched to show them, the message
                ' goes to Ereignisanzeige.exe, and End closes this program without launching the
                ' menu.
                If (mLetzteAkualisierungInstallierbareProgramme < mInstallUpdate) Then
                    Dim Verwaltung As New Process
                    Verwaltung.StartInfo.FileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Verwaltung.exe"
                    Verwaltung.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    Verwaltung.Start()
                    ' Waits four seconds after launching Verwaltung.exe before the message window
                    ' is opened.
                    Thread.Sleep(4000)
                    mMessagetext += "Es sind neue Programme bzw. Updates  installierbar. Deshalb wurde die Informatikstickverwaltung gestartet" & vbNewLine & vbNewLine
                    If (mMessagetext.Length > 0) Then
                        ' Shell with Wait set to False returns the new process ID at once.
                        ' AppActivate brings that window forward, and any failure there is
                        ' ignored.
                        mEreignisanzeigeProzessID = Shell(mInstalVerzeichnisBackSlash + "Programme\PStart\Ereignisanzeige.exe " & mMessagetext, AppWinStyle.NormalFocus, False, -1).ToString()
                        Try
                            AppActivate(CInt(mEreignisanzeigeProzessID))
                        Catch ex As Exception
                        End Try
                    End If
                    mMessagetext = ""
                    End
                Else
                    ' Nothing new to install, so the menu is launched. StartMenueStarten ends the
                    ' program on every path, so the StartNextDownload call below is not reached
                    ' here.
                    StartMenueStarten()
                End If

            End If


        End If
        ' Requests the next index after every step, also when that step's file was absent.
        StartNextDownload()
    End Sub

    ''' <summary>
    ''' Launches the PStart menu and saves its process ID in StartProzessID.txt; Verwaltung reads
    ''' that file at load to close the menu. Every path ends the program with End.
    ''' </summary>
    Sub StartMenueStarten()
        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartEigen.txt"
        ' StartEigen.txt is the empty marker created by Verwaltung's StartEigen checkbox. While it
        ' exists, the saved StartEigen.xml menu is used instead of START.xml.
        If (IO.File.Exists(mFileName)) Then
            mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\StartEigen.xml"
            If (IO.File.Exists(mFileName)) Then
                txt = IO.File.ReadAllText(mFileName)
                mFundstelle = txt.IndexOf("   Eigenes Men&#xFC;")
                ' The marker text is part of the title written below, so a given StartEigen.xml is
                ' rewritten at most once.
                If (mFundstelle = -1) Then
                    mFundstelle = txt.IndexOf("<title>")
                    ' Example: for "A<title>old</title><x/></panel>B" the first part is "A", the
                    ' second keeps "</panel>B", and everything between is replaced by the new
                    ' title element. The file must contain both tags, since an IndexOf of -1 makes
                    ' Substring throw.
                    mTextTeil1 = txt.Substring(0, mFundstelle)
                    mTextTeil2 = txt.Substring(mFundstelle, txt.Length - mTextTeil1.Length)
                    mFundstelle = mTextTeil2.IndexOf("</panel>")
                    mTextTeil2 = mTextTeil2.Substring(mFundstelle, mTextTeil2.Length - mFundstelle)
                    ' The title shows the start version and IP address and ends with the marker.
                    txt = mTextTeil1 + "<title>Informatikstick  " + mStartVersion.Trim + "  IP: " + mMeineIP + "   Eigenes Men&#xFC;</title>" + mTextTeil2
                    IO.File.WriteAllText(mFileName, txt)
                End If
            End If
            ' Pending update messages are shown before the menu starts.
            If (mMessagetext.Length > 0) Then
                mEreignisanzeigeProzessID = Shell(mInstalVerzeichnisBackSlash + "Programme\PStart\Ereignisanzeige.exe " & mMessagetext, AppWinStyle.NormalFocus, False, -1).ToString()
                Try
                    AppActivate(CInt(mEreignisanzeigeProzessID))
                Catch ex As Exception
                End Try
            End If
            mMessagetext = ""
            ' The menu is started minimized with the argument StartEigen. Its process ID is saved
            ' so Verwaltung can close it.
            mStartProzessID = Shell(mInstalVerzeichnisBackSlash + "Programme\PStart\Start.exe StartEigen", AppWinStyle.MinimizedFocus, False, -1).ToString()
            mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartProzessID.txt"
            Dim meinStreamWriter_Start As New StreamWriter(mFileName)
            meinStreamWriter_Start.WriteLine(mStartProzessID)
            meinStreamWriter_Start.Close()
            End
        Else
            ' Same message display for the path that uses the generated START.xml menu.
            If (mMessagetext.Length > 0) Then
                mEreignisanzeigeProzessID = Shell(mInstalVerzeichnisBackSlash + "Programme\PStart\Ereignisanzeige.exe " & mMessagetext, AppWinStyle.NormalFocus, False, -1).ToString()
                Try
                    AppActivate(CInt(mEreignisanzeigeProzessID))
                Catch ex As Exception
                End Try
            End If
            mMessagetext = ""

        End If
        ' In flexible mode START.xml is regenerated from the installed programs before the menu
        ' reads it.
        If mFlexibel Then
            Einstellungen()
        End If


        ' Launches the menu with the argument START and brings it forward. Its ID is saved for
        ' Verwaltung as in the branch above.
        mStartProzessID = Shell(mInstalVerzeichnisBackSlash + "Programme\PStart\Start.exe START", AppWinStyle.MinimizedFocus, False, -1).ToString()
        Try
            AppActivate(CInt(mStartProzessID))
        Catch ex As Exception
        End Try

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartProzessID.txt"
        Dim meinStreamWriter_Start2 As New StreamWriter(mFileName)
        meinStreamWriter_Start2.WriteLine(mStartProzessID.Trim)
        meinStreamWriter_Start2.Close()
        End
    End Sub

    ''' <summary>
    ''' Rebuilds the StartVersion.txt prefix from the flags. For example, automatic updating off and
    ''' offline mode give "no_".
    ''' </summary>
    Sub prznofkInfoUpdate()
        nofkInfo = ""
        If mAutoUpdate = False Then nofkInfo += "n"
        If mOnline = False Then nofkInfo += "o"
        If mFlexibel = False Then nofkInfo += "f"
        If mKeineNews = True Then nofkInfo += "k"
        nofkInfo += "_"
    End Sub

    'Flexibel-Modus: Menü START.xml mit den aktuellen Pfaden aller installierten Programme neu schreiben
    Sub Einstellungen()
        ' Builds the menu in memory. The title repeats version and IP address, and one group
        ' element is added per category on first use.
        Dim mMenue = <menu><panel><title><%= "Informatikstick  " & mStartVersion.Trim & "  IP: " & mMeineIP %></title></panel></menu>
        For Each mOrdnername As String In My.Computer.FileSystem.GetDirectories(mInstalVerzeichnisBackSlash & "Programme")
            mFileName = mOrdnername & "\installiert.txt"
            If IO.File.Exists(mFileName) Then
                ' Only the first line of installiert.txt is used, split on "**": field 0 is the
                ' group, 1 the icon, 2 the entry name and 5 the folder below Programme. Example:
                ' "Tools**7**Editor**2.1**stamp**EditorDir******" gives group "Tools" and entry
                ' "Editor" with icon "7" and path root plus "Programme\EditorDir".
                Dim mFelder() As String = IO.File.ReadAllLines(mFileName)(0).Split(New String() {"**"}, StringSplitOptions.None)
                ' Groups appear in the order in which their first program folder is enumerated.
                ' Later programs of the same category join the existing group.
                Dim mRubrik = mMenue.Elements("group").FirstOrDefault(Function(g) g.@name = mFelder(0))
                If mRubrik Is Nothing Then mRubrik = <group name=<%= mFelder(0) %>/> : mMenue.Add(mRubrik)
                mRubrik.Add(<entry name=<%= mFelder(2) %> path=<%= mInstalVerzeichnisBackSlash & "Programme\" & mFelder(5) %> icon=<%= mFelder(1) %>/>)
            End If
        Next
        ' START.xml is replaced completely on every flexible start.
        mMenue.Save(mInstalVerzeichnisBackSlash & "Programme\PStart\START.xml")
    End Sub

    ''' <summary>
    ''' Returns 1 when the ping succeeds and 0 otherwise, including when pinging throws.
    ''' </summary>
    Public Function TestWebConnection() As Integer
        Try
            ' For this one hard-coded address only its host name is pinged. Any other control URL
            ' is pinged through its Uri.
            If mUpdateControlURL = "https://www.schule-bw.de/faecher-und-schularten/mathematisch-naturwissenschaftliche-faecher/informatik/tools/digitale-schultaschen/s2020" Then
                If Not My.Computer.Network.Ping("www.schule-bw.de") Then Return 0
            Else
                If Not My.Computer.Network.Ping(New Uri(mUpdateControlURL)) Then Return 0
            End If
            TestWebConnection = 1
        Catch ex As Exception
            TestWebConnection = 0
        End Try
    End Function

End Class
