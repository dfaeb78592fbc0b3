Imports System.IO
Imports System.Net
Imports System.Management


Partial Class MainForm

	''' <summary>
	''' Startup folder of this program. The install root is derived from it by removing the trailing
	''' "Programme\PStart\".
	''' </summary>
	Private mAppPath As String
	Private mListViewEintrag As ListViewItem
	''' <summary>
	''' mTextZeile is the working copy that TextzeileZerlegen consumes field by field. mText is
	''' scratch text shared by several methods.
	''' </summary>
	Private mTextZeile, mText, mCmdText As String
	
	''' <summary>
	''' Raw lines of downloadbareprogramme.txt by list position, so a ListView item's Index selects
	''' its source line. The array has slots 0 to 99, so at most 100 lines fit.
	''' </summary>
	Private mDownloadAngebotListe(99) As String
	Private mAnzahlInstallierteProgramme As Integer
	Private mZeilenText() As String
	Private mZeilenzaehler As Integer	

	''' <summary>
	''' Fields of the most recently parsed line, overwritten by every TextzeileZerlegen call.
	''' </summary>
	Private mNr, mRubrik, mIconnummerString, mProgrammname, mVersion, mAktualisierungsdatum As String
	Private mProgrammOrdner, mProgrammZipDatei, mURLLBS As String
	''' <summary>
	''' mAbhaengigVon holds the raw dependency field; mAbhaengigVon1 and mAbhaengigVon2 hold the two
	''' alternatives of the "/A/B/" form.
	''' </summary>
	Private mAbhaengigVon, mAbhaengigVonMerk, mAbhaengigVon1, mAbhaengigVon2 As String
	''' <summary>
	''' The up to three folder names of the "|A|B|C|" dependency form.
	''' </summary>
	Private mAbhaengigMehrfach1, mAbhaengigMehrfach2, mAbhaengigMehrfach3 As String
	''' <summary>
	''' Set when AbhaengigkeitPruefen ticks a missing dependency. The install click then stops so
	''' the user can confirm the enlarged selection.
	''' </summary>
	Private mAbhaengigVonAusgewaehlt As Boolean

	Private mIconnummerInteger As Integer
	Private mZeilenTextLaenge As Integer

	Private mProgrammPfad As String
	Private mInstalVerzeichnisBackSlash, mFileName, mMessageText As String
	Private mEigeneDateienVerzeichnis, mEigeneDateienLaufwerk As String
	Private mSuchpfad, mEigeneDateienQuellpfad, mEigeneDateienZielpfad As String
	Private mFolderSize As Long = 0 : Private mEntscheidung As DialogResult
	Private mProgressbarMax, mProgressbarWert As Integer
	Private mStartVersion, mStartUpdate, mStartUpdateURL As String
	Private mZaehler As Integer
	''' <summary>
	''' Parallel arrays by installed-list position: the program folder and the install timestamp.
	''' The remove button uses the timestamp as a key.
	''' </summary>
	Private mInstalliertProgrammordnerListe(99) As String
	Private mInstalliertDatumListe(99) As String
	Private mDownloadFertig As Boolean

    ''' <summary>
    ''' Per-program download data. InstallierbareProgrammeAnzeigen fills it by list position; the
    ''' install click then overwrites it from index 0 in selection order.
    ''' </summary>
    Private mDownloadURLListe(99) As String : Private mDownloadDateiListe(99) As String : Private mDownloadDateiListeReihenfolge(99) As String
    ''' <summary>
    ''' The five files fetched at startup, by step index 0 to 4.
    ''' </summary>
    Private mAutomatischerDownloadURLListe(99) As String : Private mAutomatischerDownloadDateiListe(99) As String
    Private mDownloadIconnummerListe(99) As String : Private mDownloadVersionListe(99) As String
    Private mDownloadProgrammnameListe(99) As String : Private mDownloadProgrammordnerListe(99) As String : Private mDownloadRubrikListe(99) As String
    ''' <summary>
    ''' Folders queued by the remove button and their count.
    ''' </summary>
    Private mProgrammOrdnerLoeschen(99) As String : Private mZaehlerLoeschen As Integer
	''' <summary>
	''' mDownloadzaehler and mEndeDownload drive the install chain; mStartDownload drives the
	''' startup chain.
	''' </summary>
	Private mDownloadzaehler, mStartDownload, mEndeDownload, mGesamtbyteszumHerunterladen As Integer
	Private mStartProzessID As String
	Private mInstallierteProgrammeZaehler As Integer
	''' <summary>
	''' mNeu holds the last field of a parsed line. The other two hold the stored and the downloaded
	''' list-update stamps.
	''' </summary>
	Private mNeu, mLetzteAkualisierungInstallierbareProgramme, mAktualisierungInstallierbareProgramme As String
	''' <summary>
	''' mNeueProgramme is set when the server's list stamp is newer. mNeueStartEXE is set when
	''' start.zip is to be fetched and extracted.
	''' </summary>
	Private mNeueProgramme, mNeueStartEXE As Boolean
	Private mVerwaltungVersion, mInstallUpdate, mFehlertext As String
	''' <summary>
	''' Parsed from the letter prefix of StartVersion.txt at load.
	''' </summary>
	Private mAutoUpdate, mOnline, mFlexibel, mKeineNews As Boolean
	''' <summary>
	''' Letter prefix plus "_" written in front of the start version, built by prznofkInfoUpdate.
	''' </summary>
	Private nofkfinfo As String
	Private mVerwaltungUpdate As String
	Private mMehrInfo As Integer
	''' <summary>
	''' Scratch position shared by the parsing at load and by the exception handlers.
	''' </summary>
	Private mFundstelle As Integer
	Private mFehlerzeile, mStacktrace As String

    Private mEreignisanzeigeProzessID As String

    Private mVariableninhalte, mFehlertextMsgBox, mVariableninhalteMsgBox As String

    Private mUSBLaufwerksname, mUSBSeriennummer, mUSBModell As String  'zur Fehlermeldung
    Private PID As String   'zur Fehlermeldung
    Private mSerialNumber As String   'zur Fehlermeldung
    Private mInstalLaufwerk As String   'zur Fehlermeldung
    Private mFileNameDownloadbareProgramme As String

    Private mUpdateControlURL As String

    Public Const SWP_NOMOVE As Short = &H2S
    Public Const SWP_NOSIZE As Short = &H1S
    Public Const SWP_NOZORDER As Short = &H4S
    Public Const SWP_SHOWWINDOW As Short = &H40S
    Private Shared ReadOnly HWND_BOTTOM As IntPtr = New IntPtr(1)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Registers the exception handlers, resolves the install root and reads the settings before
    ''' the form is shown. VerwaltungVersion.txt, aktuellesEigeneDateienVerzeichnis.txt and
    ''' StartProzessID.txt are read unconditionally, so each must exist.
    ''' </summary>
    Sub MainFormLoad(sender As Object, e As EventArgs)
        
        ' Both handlers route any unhandled exception to przFehlerMeldungUndMail, which ends the
        ' program.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf MYExceptionHandler
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf MYThreadHandler

        mAppPath = ("" & System.Windows.Forms.Application.StartupPath)
        ' Guarantees a trailing backslash. The next step then cuts the length of
        ' "Programme\PStart\" off the end, so a program in R:\Stick\Programme\PStart\ gets the
        ' root R:\Stick\.
        If Rechts(mAppPath, 1) = "\" Then mInstalVerzeichnisBackSlash = mAppPath Else mInstalVerzeichnisBackSlash = mAppPath & "\"

        'im folgenden Pfad ändern - abhängig von Standort
        mInstalVerzeichnisBackSlash = Links(mInstalVerzeichnisBackSlash, mInstalVerzeichnisBackSlash.Length - "Programme\PStart\".Length)
        ' The first three characters, such as "E:\", are compared with DriveInfo.Name in
        ' przUSBInfo.
        mInstalLaufwerk = Links(mInstalVerzeichnisBackSlash, 3)

        mAutoUpdate = False

        ' Default control URL, replaced by the content of UpdateControlURL.txt when that file
        ' exists.
        mUpdateControlURL = "https://www.bildungsserver.example/informatik/s2020"
        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\UpdateControlURL.txt"
        If File.Exists(mFileName) Then mUpdateControlURL = File.ReadAllText(mFileName).Trim

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
        If File.Exists(mFileName) = True Then
            mStartVersion = IO.File.ReadAllText(mFileName)
            mStartVersion = mStartVersion.Trim
            mFundstelle = mStartVersion.IndexOf("_")

            ' A file without "_" is converted. A leading "9" means automatic updating is off and
            ' is dropped. The file is then rewritten in prefix form, so "91.2" becomes "n_1.2" and
            ' "1.2" becomes "_1.2".
            If mFundstelle = -1 Then
                If mStartVersion.Substring(0, 1) = "9" Then
                    mStartVersion = mStartVersion.Substring(1, mStartVersion.Length - 1)
                    mAutoUpdate = False
                Else : mAutoUpdate = True
                End If
                Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
                If mAutoUpdate = True Then
                    meinStreamWriter.WriteLine("_" & mStartVersion.Trim)
                Else : meinStreamWriter.WriteLine("n_" & mStartVersion.Trim)
                End If
                meinStreamWriter.Close()
            End If

            nofkfinfo = ""
            ' Read again after the possible rewrite, so the flag parsing below always finds a "_".
            mStartVersion = IO.File.ReadAllText(mFileName)
            mStartVersion = mStartVersion.Trim
            mFundstelle = mStartVersion.IndexOf("_")
            ' Example: "nk_3.0" turns automatic updating off and the news flag on, leaves online
            ' and flexible on, and keeps "3.0" as the version. nofkfinfo collects "nk" here, and
            ' every later write rebuilds it with prznofkInfoUpdate first.
            If mStartVersion.Substring(0, mFundstelle).IndexOf("n") > -1 Then mAutoUpdate = False : nofkfinfo += "n" Else mAutoUpdate = True
            If mStartVersion.Substring(0, mFundstelle).IndexOf("o") > -1 Then mOnline = False : nofkfinfo += "o" Else mOnline = True
            If mStartVersion.Substring(0, mFundstelle).IndexOf("f") > -1 Then mFlexibel = False : nofkfinfo += "f" Else mFlexibel = True
            If mStartVersion.Substring(0, mFundstelle).IndexOf("k") > -1 Then mKeineNews = True : nofkfinfo += "k" Else mKeineNews = False
            mStartVersion = mStartVersion.Substring(mFundstelle + 1, mStartVersion.Length - (mFundstelle + 1))
        End If

        ' TLS 1.2 is set for all later requests; the download starters set it again before each
        ' chain.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\VerwaltungVersion.txt"
        mVerwaltungVersion = IO.File.ReadAllText(mFileName)
        mVerwaltungVersion = mVerwaltungVersion.Trim
        mFundstelle = mVerwaltungVersion.IndexOf("_")
        ' Keeps only the version after the first "_", dropping any "x" marker. A file without "_"
        ' is kept whole.
        mVerwaltungVersion = mVerwaltungVersion.Substring(mFundstelle + 1, mVerwaltungVersion.Length - (mFundstelle + 1))

        ' With automatic updating on, both manual update buttons stay disabled.
        If mAutoUpdate = True Then chkAutoUpdate.Checked = True : btStartUpdate.Enabled = False : btVerwaltungsUpdate.Enabled = False Else chkAutoUpdate.Checked = False : btStartUpdate.Enabled = True : btVerwaltungsUpdate.Enabled = True
        If mOnline = True Then chkOnline.Checked = True Else chkOnline.Checked = False
        If mFlexibel = True Then chkFlexibel.Checked = True Else chkFlexibel.Checked = False
        If mKeineNews = True Then chkKeineNews.Checked = True Else chkKeineNews.Checked = False

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\aktuellesEigeneDateienVerzeichnis.txt"
        mEigeneDateienVerzeichnis = IO.File.ReadAllText(mFileName)
        mEigeneDateienVerzeichnis = mEigeneDateienVerzeichnis.Trim

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartEigen.txt"
        If File.Exists(mFileName) Then chkStartEigen.Checked = True Else chkStartEigen.Checked = False

        Me.Text = "Informatikstick Verwaltung Version " & mVerwaltungVersion
        lblPfadEigeneDateien.Text = mEigeneDateienVerzeichnis

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartProzessID.txt"
        mStartProzessID = IO.File.ReadAllText(mFileName)
        mStartProzessID = mStartProzessID.Trim
        ' Closes the PStart menu whose process ID the startup program saved. A stale or invalid ID
        ' only raises an exception, which is ignored.
        Try : Diagnostics.Process.GetProcessById(mStartProzessID).Kill()
        Catch ex As Exception
        End Try

        mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt"
        ' The .sic file is the list as downloaded. It is created once if absent and copied back
        ' here, which undoes any reordering a column-header sort wrote into the list.
        If File.Exists(mFileName) Then
            mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt.sic"
            If File.Exists(mFileName) = False Then
                My.Computer.FileSystem.CopyFile(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt", mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt.sic", True)
            End If
            My.Computer.FileSystem.CopyFile(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt.sic", mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt", True)
        End If

    End Sub

    ''' <summary>
    ''' Reads the line number out of the stack trace. It skips past "MainForm.vb:Zeile " (18
    ''' characters) and takes the text up to the next ".", so a trace containing "MainForm.vb:Zeile
    ''' 57." gives "Zeile: 57".
    ''' </summary>
    Private Sub MYExceptionHandler(sender As Object, e As System.UnhandledExceptionEventArgs)
        Dim ex As Exception = e.ExceptionObject
        mStacktrace = ex.StackTrace
        mFundstelle = mStacktrace.IndexOf("MainForm.vb:Zeile ") + 18
        mStacktrace = mStacktrace.Substring(mFundstelle, mStacktrace.Length - mFundstelle)
        mFundstelle = mStacktrace.IndexOf(".")
        mFehlerzeile = "Zeile: " & mStacktrace.Substring(0, mFundstelle) & vbCrLf
        mFehlertext = ex.Message & vbCrLf
        przFehlerMeldungUndMail()
    End Sub

    ''' <summary>
    ''' Same extraction for exceptions raised on the UI thread.
    ''' </summary>
    Private Sub MYThreadHandler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        mStacktrace = ex.StackTrace
        mFundstelle = mStacktrace.IndexOf("MainForm.vb:Zeile ") + 18
        mStacktrace = mStacktrace.Substring(mFundstelle, mStacktrace.Length - mFundstelle)
        mFundstelle = mStacktrace.IndexOf(".")
        mFehlerzeile = "Zeile: " & mStacktrace.Substring(0, mFundstelle) & vbCrLf
        mFehlertext = e.Exception.Message & vbCrLf
        przFehlerMeldungUndMail()
    End Sub

    ''' <summary>
    ''' Collects the installed folder names and a dump of the form's fields, shows them in a
    ''' message, opens a prefilled hotline mail and then ends the program with End.
    ''' </summary>
    Private Sub przFehlerMeldungUndMail()
        Dim i As Integer

        mFehlertext += "Installierte Programme:" & vbCrLf
        Try
            Dim mProgrammVerzeichnis = mInstalVerzeichnisBackSlash & "Programme\"
            ' Inside this Try, the local mProgrammOrdner is a DirectoryInfo hiding the string
            ' field of the same name. The dump further down uses the field again.
            Dim mProgrammOrdner As New DirectoryInfo(mProgrammVerzeichnis)
            Dim mProgrammOrdnerListe() As DirectoryInfo = mProgrammOrdner.GetDirectories

            For Each u In mProgrammOrdnerListe
                mProgrammOrdner = u
                mFehlertext &= ". " & mProgrammOrdner.Name & vbCrLf
            Next
        Catch ex As Exception
            mFehlertext &= "können nicht angezeigt werden" & vbCrLf
        End Try

        mFehlertext += "Variablenwerte: " & vbCrLf
        mVariableninhalte = "mAppPath: " & mAppPath & vbCrLf
        mVariableninhalte &= "mTextZeile: " & mTextZeile & vbCrLf
        mVariableninhalte &= "mText: " & mText & vbCrLf
        mVariableninhalte &= "mCmdText: " & mCmdText & vbCrLf
        ' Array slots that were never set are skipped, so only filled entries appear in the dump.
        For i = 0 To 99
            If mDownloadAngebotListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadAngebotListe" & i & ": " & mDownloadAngebotListe(i) & vbCrLf
        Next
        mVariableninhalte &= "mZeilenzaehler: " & mZeilenzaehler & vbCrLf
        mVariableninhalte &= "mRubrik: " & mRubrik & vbCrLf
        mVariableninhalte &= "mIconnummerString: " & mIconnummerString & vbCrLf
        mVariableninhalte &= "mIconnummerInteger: " & mIconnummerInteger & vbCrLf
        mVariableninhalte &= "mProgrammname: " & mProgrammname & vbCrLf
        mVariableninhalte &= "mVersion: " & mVersion & vbCrLf
        mVariableninhalte &= "mAktualisierungsdatum: " & mAktualisierungsdatum & vbCrLf
        mVariableninhalte &= "mProgrammOrdner: " & mProgrammOrdner & vbCrLf
        mVariableninhalte &= "mProgrammZipDatei: " & mProgrammZipDatei & vbCrLf
        mVariableninhalte &= "mURLLBS: " & mURLLBS & vbCrLf
        mVariableninhalte &= "mAbhaengigVon: " & mAbhaengigVon & vbCrLf
        mVariableninhalte &= "mAbhaengigVon1: " & mAbhaengigVon1 & vbCrLf
        mVariableninhalte &= "mAbhaengigVon2: " & mAbhaengigVon2 & vbCrLf
        mVariableninhalte &= "mAbhaengigVonAusgewaehlt: " & mAbhaengigVonAusgewaehlt & vbCrLf
        mVariableninhalte &= "mZeilenTextLaenge: " & mZeilenTextLaenge & vbCrLf
        mVariableninhalte &= "mProgrammPfad: " & mProgrammPfad & vbCrLf
        mVariableninhalte &= "mInstalVerzeichnisBackSlash: " & mInstalVerzeichnisBackSlash & vbCrLf
        mVariableninhalte &= "mFileName: " & mFileName & vbCrLf
        mVariableninhalte &= "mMessageText: " & mMessageText & vbCrLf
        mVariableninhalte &= "mEigeneDateienVerzeichnis: " & mEigeneDateienVerzeichnis & vbCrLf
        mVariableninhalte &= "mEigeneDateienLaufwerk: " & mEigeneDateienLaufwerk & vbCrLf
        mVariableninhalte &= "mSuchpfad: " & mSuchpfad & vbCrLf
        mVariableninhalte &= "mEigeneDateienQuellpfad: " & mEigeneDateienQuellpfad & vbCrLf
        mVariableninhalte &= "mEigeneDateienZielpfad: " & mEigeneDateienZielpfad & vbCrLf
        mVariableninhalte &= "mFolderSize: " & mFolderSize & vbCrLf
        mVariableninhalte &= "mEntscheidung: " & mEntscheidung & vbCrLf
        mVariableninhalte &= "mProgressbarMax: " & mProgressbarMax & vbCrLf
        mVariableninhalte &= "mProgressbarWert: " & mProgressbarWert & vbCrLf
        mVariableninhalte &= "mStartVersion: " & mStartVersion & vbCrLf
        mVariableninhalte &= "mStartUpdate: " & mStartUpdate & vbCrLf
        mVariableninhalte &= "mStartUpdateURL: " & mStartUpdateURL & vbCrLf
        mVariableninhalte &= "mZaehler: " & mZaehler & vbCrLf
        For i = 0 To 99
            If mInstalliertProgrammordnerListe(i) Is Nothing = False Then mVariableninhalte &= "mInstalliertProgrammordnerListe" & i & ": " & mInstalliertProgrammordnerListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mInstalliertDatumListe(i) Is Nothing = False Then mVariableninhalte &= "mInstalliertDatumListe" & i & ": " & mInstalliertDatumListe(i) & vbCrLf
        Next
        mVariableninhalte &= "mDownloadFertig: " & mDownloadFertig & vbCrLf
        For i = 0 To 99
            If mDownloadURLListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadURLListe" & i & ": " & mDownloadURLListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mDownloadDateiListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadDateiListe" & i & ": " & mDownloadDateiListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mAutomatischerDownloadURLListe(i) Is Nothing = False Then mVariableninhalte &= "mAutomatischerDownloadURLListe" & i & ": " & mAutomatischerDownloadURLListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mAutomatischerDownloadDateiListe(i) Is Nothing = False Then mVariableninhalte &= "mAutomatischerDownloadDateiListe" & i & ": " & mAutomatischerDownloadDateiListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mDownloadIconnummerListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadIconnummerListe" & i & ": " & mDownloadIconnummerListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mDownloadVersionListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadVersionListe" & i & ": " & mDownloadVersionListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mDownloadProgrammnameListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadProgrammnameListe" & i & ": " & mDownloadProgrammnameListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mDownloadProgrammordnerListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadProgrammordnerListe" & i & ": " & mDownloadProgrammordnerListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mDownloadRubrikListe(i) Is Nothing = False Then mVariableninhalte &= "mDownloadRubrikListe" & i & ": " & mDownloadRubrikListe(i) & vbCrLf
        Next
        For i = 0 To 99
            If mProgrammOrdnerLoeschen(i) Is Nothing = False Then mVariableninhalte &= "mProgrammOrdnerLoeschen" & i & ": " & mProgrammOrdnerLoeschen(i) & vbCrLf
        Next
        mVariableninhalte &= "mZaehlerLoeschen: " & mZaehlerLoeschen & vbCrLf
        mVariableninhalte &= "mDownloadzaehler: " & mDownloadzaehler & vbCrLf
        mVariableninhalte &= "mStartDownload: " & mStartDownload & vbCrLf
        mVariableninhalte &= "mEndeDownload: " & mEndeDownload & vbCrLf
        mVariableninhalte &= "mGesamtbyteszumHerunterladen: " & mGesamtbyteszumHerunterladen & vbCrLf
        mVariableninhalte &= "mStartProzessID: " & mStartProzessID & vbCrLf
        mVariableninhalte &= "mInstallierteProgrammeZaehler: " & mInstallierteProgrammeZaehler & vbCrLf
        mVariableninhalte &= "mNeu: " & mNeu & vbCrLf
        mVariableninhalte &= "mLetzteAkualisierungInstallierbareProgramme: " & mLetzteAkualisierungInstallierbareProgramme & vbCrLf
        mVariableninhalte &= "mAktualisierungInstallierbareProgramme: " & mAktualisierungInstallierbareProgramme & vbCrLf
        mVariableninhalte &= "mNeueProgramme: " & mNeueProgramme & vbCrLf
        mVariableninhalte &= "mNeueStartEXE: " & mNeueStartEXE & vbCrLf
        mVariableninhalte &= "mVerwaltungVersion: " & mVerwaltungVersion & vbCrLf
        mVariableninhalte &= "mInstallUpdate: " & mInstallUpdate & vbCrLf
        mVariableninhalte &= "mAutoUpdate: " & mAutoUpdate & vbCrLf
        mVariableninhalte &= "nofkfinfo: " & nofkfinfo & vbCrLf
        mVariableninhalte &= "mVerwaltungUpdate: " & mVerwaltungUpdate & vbCrLf
        mVariableninhalte &= "mMehrInfo: " & mMehrInfo & vbCrLf
        mVariableninhalte &= "mFundstelle: " & mFundstelle & vbCrLf
        mVariableninhalte &= "mEreignisanzeigeProzessID: " & mEreignisanzeigeProzessID & vbCrLf

        ' Looks up the stick's label, serial number and model for the report. These stay empty
        ' when the install drive is not removable.
        Call przUSBInfo()
        mVariableninhalte &= "mUSBLaufwerksname: " & mUSBLaufwerksname & vbCrLf
        mVariableninhalte &= "mUSBSeriennummer: " & mUSBSeriennummer & vbCrLf
        mVariableninhalte &= "mUSBModell: " & mUSBModell & vbCrLf


        ' For the message box, line breaks become " ** " and the variable dump is cut to 10000
        ' characters. The mail body below gets the full dump.
        mVariableninhalteMsgBox = mVariableninhalte.Replace(vbCrLf, " ** ")
        mFehlertextMsgBox = mFehlertext.Replace(vbCrLf, " ** ")
        If mVariableninhalteMsgBox.Length > 10000 Then
            clsTopMostMessageBox.Show("Senden Sie bitte diese Fehlermeldung per eMail an " & vbCrLf & vbCrLf & "hotline@support.example" & vbCrLf & vbCrLf & "gerne auch ergänzt durch Ihre eigene Fehlerbeschreibung!" & vbCrLf & vbCrLf & mFehlerzeile & vbCrLf & mFehlertextMsgBox & mVariableninhalteMsgBox.Substring(0, 10000), "Programm VERWALTUNG " & mVerwaltungVersion & " Abbruch - Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else : clsTopMostMessageBox.Show("Senden Sie bitte diese Fehlermeldung per eMail an " & vbCrLf & vbCrLf & "hotline@support.example" & vbCrLf & vbCrLf & "gerne auch ergänzt durch Ihre eigene Fehlerbeschreibung!" & vbCrLf & vbCrLf & mFehlerzeile & vbCrLf & mFehlertextMsgBox & mVariableninhalteMsgBox, "Programm VERWALTUNG " & mVerwaltungVersion & " Abbruch - Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' The body is percent-encoded by CorrectMailSyntax because it travels inside a mailto URI.
        OpenEmail("hotline@support.example", "S2020 Start Version " & mStartVersion & " /  Verwaltung Version " & mVerwaltungVersion, CorrectMailSyntax("Hallo Max Mustermann," & (vbCrLf) & "bei mir ist beim Programm VERWALTUNG die folgende Fehlermeldung erschienen:" & vbCrLf & mFehlerzeile & mFehlertext & mVariableninhalte))
        End
    End Sub

    ''' <summary>
    ''' For the removable drive whose name equals the install drive, fills the label, serial number
    ''' and model fields. Drives of every other type are skipped.
    ''' </summary>
    Sub przUSBInfo()
        Dim i As Integer
        Dim dinfo As DriveInfo

        Dim drives() As DriveInfo = System.IO.DriveInfo.GetDrives

        For i = 0 To drives.Length - 1

            dinfo = drives(i)
            If dinfo.DriveType = IO.DriveType.Removable Then
                If dinfo.Name = mInstalLaufwerk Then
                    Call GetSerialNumber(dinfo.Name)
                    mUSBLaufwerksname = "Laufwerksname: " & dinfo.VolumeLabel & "  ( " & dinfo.Name & " )"
                    mUSBSeriennummer = "SerialID: " & mSerialNumber

                    ' Queries the disk drives with interface type USB through WMI. The model is
                    ' taken from the drive that has any property whose value equals the serial
                    ' number.
                    Dim q As New ManagementObjectSearcher("SELECT * FROM Win32_diskdrive where interfacetype = 'USB'")
                    For Each usb As ManagementObject In q.Get

                        For Each PropData As PropertyData In usb.Properties
                            If Not PropData.Value Is Nothing Then
                                PID = Convert.ToString(PropData.Value)
                                If Convert.ToString(PropData.Value) = mSerialNumber Then

                                    For Each PropData2 As PropertyData In usb.Properties
                                        If Not PropData2.Value Is Nothing Then
                                            PID = Convert.ToString(PropData2.Value)
                                            If PropData2.Name = "Model" Then mUSBModell = PID
                                        End If
                                    Next

                                End If
                            End If
                        Next

                    Next

                End If
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Follows the WMI associations from the logical disk to its partitions and then to its
    ''' physical drive. The serial number is kept only when non-empty, and any WMI failure leaves
    ''' mSerialNumber unchanged.
    ''' </summary>
    Public Sub GetSerialNumber(ByVal DriveLetter As String)
		Dim MyManageDrive As ManagementObject

		Try
			mText = ""
			
			' TrimEnd turns "E:\" into "E:", the DeviceID form used by Win32_LogicalDisk.
			MyManageDrive = New ManagementObject("Win32_LogicalDisk.DeviceID='" & DriveLetter.TrimEnd("\"c) & "'")
			
			For Each MyLD As ManagementObject In MyManageDrive.GetRelated("Win32_DiskPartition")
				For Each MyDisk As ManagementObject In MyLD.GetRelated("Win32_DiskDrive")
					Dim MyQueryDisk As ManagementClass = New ManagementClass("Win32_DiskDrive")
					For Each MyDiskInfo As ManagementObject In MyQueryDisk.GetInstances
						If MyDiskInfo("DeviceID").ToString() = MyDisk("DeviceID").ToString() Then
							mText = MyDisk("SerialNumber").ToString()
							If mText.Length > 0 Then mSerialNumber = mText
						End If
					Next
				Next
			Next
		
		Catch ex As Exception
		End Try
	End Sub
	
	''' <summary>
	''' Percent-encodes text for a mailto URI. "%" is replaced first so the escapes added afterwards
	''' are not encoded again. CRLF is handled before lone LF and CR, so one line break gives one
	''' "%0A": "a b" plus CRLF becomes "a%20b%0A".
	''' </summary>
	Function CorrectMailSyntax(strText As String) As String
	  strText = Replace(strText, "%", "%25")
	  strText = Replace(strText, vbCrLf, "%0A")
	  strText = Replace(strText, vbLf, "%0A")
	  strText = Replace(strText, vbCr, "%0A")
	  strText = Replace(strText, " ", "%20")
	  strText = Replace(strText, "!", "%21")
	  strText = Replace(strText, "#", "%23")
	  strText = Replace(strText, "*", "%2A")
	  strText = Replace(strText, "/", "%2F")
	  strText = Replace(strText, "?", "%3F")
	  
	  ' Each German umlaut and ß becomes a single two-digit %XX escape.
	  strText = Replace(strText, "Ä", "%C4")
	  strText = Replace(strText, "Ö", "%D6")
	  strText = Replace(strText, "Ü", "%DC")
	  strText = Replace(strText, "ß", "%DF")
	  strText = Replace(strText, "ä", "%E4")
	  strText = Replace(strText, "ö", "%F6")
	  strText = Replace(strText, "ü", "%FC")
	  
	  CorrectMailSyntax = strText
	End Function
	
	
	''' <summary>
	''' Shows the percentage and the raw byte counts of a running download.
	''' </summary>
	Sub DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs)
		progressDownload.Value = e.ProgressPercentage
		lblDownloadInfo.Text = e.BytesReceived & " / " & e.TotalBytesToReceive
	End Sub
 
	''' <summary>
	''' Runs after the form is displayed. When the saved folder is unreachable, it falls back to
	''' EigeneDateien under the install root and records that choice. It then starts the update
	''' checks.
	''' </summary>
	Sub MainFormShown(sender As Object, e As EventArgs)
		'Ausgeführt nach dem Hauptformular
	
		'Eigene Dateien Pfad überprüfen
		If Not Directory.Exists(mEigeneDateienVerzeichnis) Then
			lblPfadEigeneDateien.ForeColor = Color.Red
			clsTopMostMessageBox.Show("Auf das bisherige 'EigeneDateien' - Verzeichnis " & mEigeneDateienVerzeichnis & " kann derzeit nicht zugegriffen werden! " & vbLf & "Mögliche Ursache könnte sein: fehlendes Netzlaufwerk oder fehlender externer Datenträger !?" & vbLf & vbLf & "Deshalb wird der Standard-Pfad " & mInstalVerzeichnisBackSlash & "EigeneDateien verwendet !", "Achtung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			mEigeneDateienVerzeichnis = mInstalVerzeichnisBackSlash & "EigeneDateien"
			lblPfadEigeneDateien.Text = mEigeneDateienVerzeichnis
			lblPfadEigeneDateien.ForeColor = Color.Black
			File.WriteAllText(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\aktuellesEigeneDateienVerzeichnis.txt", lblPfadEigeneDateien.Text)
		End If

		mEigeneDateienLaufwerk = Links(mEigeneDateienVerzeichnis, 3)
		lblPfadEigeneDateien.Text = mEigeneDateienVerzeichnis
		' The current folder is the source for a later copy by the path-change button.
		mEigeneDateienQuellpfad = mEigeneDateienVerzeichnis
		'Automatischer Download
		AutomatischerDownload()

	End Sub
	
	''' <summary>
	''' When the server answers, fetches the five startup files in a chain, redrawing the offer list
	''' at each step. Otherwise it shows the stored list with the download buttons disabled. The
	''' installed list is refreshed in both cases.
	''' </summary>
	Public Sub AutomatischerDownload()
		If TestWebConnection() = 1 Then
			lblVerbindung.Text = "Verbindungsstatus: Verbunden"
			btDownloadInstal.Enabled = True
			'Liste zurücksetzen
			For mZaehler = 0 To 99
				mAutomatischerDownloadURLListe(mZaehler) = Nothing
				mAutomatischerDownloadDateiListe(mZaehler) = Nothing
			Next
			' Indices 0 to 4 are the steps the completion handler branches on, so this order must
			' match its branches.
			mAutomatischerDownloadURLListe(0) = mUpdateControlURL & "/installupdate.txt"
			mAutomatischerDownloadURLListe(1) = mUpdateControlURL & "/startupdate.txt"
			mAutomatischerDownloadURLListe(2) = mUpdateControlURL & "/verwaltungupdate.txt"
			mAutomatischerDownloadURLListe(3) = mUpdateControlURL & "/downloadbareprogramme.txt"
			mAutomatischerDownloadURLListe(4) = mUpdateControlURL & "/start.zip"

			'Unterverzeichnis für Tests
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\Test.txt"
			' When Test.txt exists in Settings, all five files are taken from a test subfolder of
			' the control URL.
			If File.Exists(mFileName) Then
				mAutomatischerDownloadURLListe(0) = mUpdateControlURL & "/test/installupdate.txt"
				mAutomatischerDownloadURLListe(1) = mUpdateControlURL & "/test/startupdate.txt"
				mAutomatischerDownloadURLListe(2) = mUpdateControlURL & "/test/verwaltungupdate.txt"
				mAutomatischerDownloadURLListe(3) = mUpdateControlURL & "/test/downloadbareprogramme.txt"
				mAutomatischerDownloadURLListe(4) = mUpdateControlURL & "/test/start.zip"
			End If

			mAutomatischerDownloadDateiListe(0) = "installupdate.txt"
			mAutomatischerDownloadDateiListe(1) = "startupdate.txt"
			mAutomatischerDownloadDateiListe(2) = "verwaltungupdate.txt"
			mAutomatischerDownloadDateiListe(3) = "downloadbareprogramme.txt"
			mAutomatischerDownloadDateiListe(4) = "start.zip"

			' Starting at -1 makes the first StartNextDownload call request index 0.
			mStartDownload = -1
			mNeueStartEXE = False
			StartNextDownload()
			btDownloadInstal.Enabled = True
		Else
			'Keine Verbindung: Liste ohne neue Einträge anzeigen
			lblVerbindung.Text = "Verbindungsstatus: Getrennt"
			btDownloadInstal.Enabled = False
			btStartUpdate.Enabled = False
			Call InstallierbareProgrammeAnzeigen()
		End If
		Call InstallierteProgrammeAnzeigen()
	End Sub
   
	''' <summary>
	''' Advances the step and starts the next download. Steps 0 to 3 always run; step 4 runs only
	''' when step 1 set mNeueStartEXE. When nothing is started, no completion event follows and the
	''' chain stops.
	''' </summary>
	Sub StartNextDownload()
		ServicePointManager.Expect100Continue = True
		ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
		mStartDownload = mStartDownload + 1
		If mStartDownload < 5 Then		  
			If mStartDownload = 0 Then
				Dim meinClientStart As WebClient = New WebClient
				meinClientStart.UseDefaultCredentials = True
				meinClientStart.Credentials = CredentialCache.DefaultCredentials
				meinClientStart.Proxy.Credentials = CredentialCache.DefaultCredentials
				AddHandler meinClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
				meinClientStart.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")
				meinClientStart.DownloadFileAsync(New Uri(mAutomatischerDownloadURLListe(mStartDownload)), String.Concat(mInstalVerzeichnisBackSlash, "\Download\", mAutomatischerDownloadDateiListe(mStartDownload)))
			End If
			If mStartDownload = 1 Then
				Dim meinClientStart As WebClient = New WebClient
				meinClientStart.UseDefaultCredentials = True
				meinClientStart.Credentials = CredentialCache.DefaultCredentials
				meinClientStart.Proxy.Credentials = CredentialCache.DefaultCredentials
				AddHandler meinClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
				meinClientStart.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")
				meinClientStart.DownloadFileAsync(New Uri(mAutomatischerDownloadURLListe(mStartDownload)), String.Concat(mInstalVerzeichnisBackSlash, "\Download\", mAutomatischerDownloadDateiListe(mStartDownload)))
			End If
			If mStartDownload = 2 Then
				Dim meinClientStart As WebClient = New WebClient
				meinClientStart.UseDefaultCredentials = True
				meinClientStart.Credentials = CredentialCache.DefaultCredentials
				meinClientStart.Proxy.Credentials = CredentialCache.DefaultCredentials
				AddHandler meinClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
				meinClientStart.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")
				meinClientStart.DownloadFileAsync(New Uri(mAutomatischerDownloadURLListe(mStartDownload)), String.Concat(mInstalVerzeichnisBackSlash, "\Download\", mAutomatischerDownloadDateiListe(mStartDownload)))
			End If
			If mStartDownload = 3 Then
				Dim meinClientStart As WebClient = New WebClient
				meinClientStart.UseDefaultCredentials = True
				meinClientStart.Credentials = CredentialCache.DefaultCredentials
				meinClientStart.Proxy.Credentials = CredentialCache.DefaultCredentials
				AddHandler meinClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
				meinClientStart.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")
				meinClientStart.DownloadFileAsync(New Uri(mAutomatischerDownloadURLListe(mStartDownload)), String.Concat(mInstalVerzeichnisBackSlash, "\Download\", mAutomatischerDownloadDateiListe(mStartDownload)))
			End If
			' Without a new Start version no download starts, so the chain ends here in that case.
			If mStartDownload = 4 And mNeueStartEXE = True Then
				Dim meinClientStart As WebClient = New WebClient
				meinClientStart.UseDefaultCredentials = True
				meinClientStart.Credentials = CredentialCache.DefaultCredentials
				meinClientStart.Proxy.Credentials = CredentialCache.DefaultCredentials
				AddHandler meinClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
				meinClientStart.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")
				meinClientStart.DownloadFileAsync(New Uri(mAutomatischerDownloadURLListe(mStartDownload)), String.Concat(mInstalVerzeichnisBackSlash, "\Download\", mAutomatischerDownloadDateiListe(mStartDownload)))
			End If
		End If
		' Called on every step, so the offer list is redrawn as each file arrives.
		InstallierbareProgrammeAnzeigen()
	End Sub

	''' <summary>
	''' Evaluates the file for the current step, empties Download and calls StartNextDownload. Steps
	''' therefore run one at a time in index order.
	''' </summary>
	Sub meinWebClientStart_DownloadCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Step 0: if the server's installupdate stamp is newer than the stored one, new programs
        ' are flagged, lblNeu is shown and the stamp is stored. The same update is therefore
        ' flagged only once.
        If mStartDownload = 0 Then
            'Update Installupdate
            mFileName = mInstalVerzeichnisBackSlash & "Download\installupdate.txt"
            If File.Exists(mFileName) Then
                mInstallUpdate = IO.File.ReadAllText(mFileName)
                mInstallUpdate = mInstallUpdate.Trim
                mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\LetzteAkualisierungInstallierbareProgramme.txt"
                mLetzteAkualisierungInstallierbareProgramme = IO.File.ReadAllText(mFileName)
                mLetzteAkualisierungInstallierbareProgramme = mLetzteAkualisierungInstallierbareProgramme.Trim
                lblNeu.Visible = False
                ' String comparison, the same test the startup program uses to decide whether to
                ' launch this program.
                If mLetzteAkualisierungInstallierbareProgramme < mInstallUpdate Then
                    mNeueProgramme = True
                    lblNeu.Visible = True
                    mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\LetzteAkualisierungInstallierbareProgramme.txt"
                    Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
                    meinStreamWriter.WriteLine(mInstallUpdate.Trim)
                    meinStreamWriter.Close()
                End If
            End If
            ' Emptying Download after each step means each step's File.Exists check sees only its
            ' own file.
            For Each mDownloadDateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                My.Computer.FileSystem.DeleteFile(mDownloadDateiname)
            Next
        End If

        ' Step 1 labels the manual start-update button. With automatic updating on and a newer
        ' version, the new version is written to StartVersion.txt at once and start.zip is queued
        ' as step 4.
        If mStartDownload = 1 Then
            mFileName = mInstalVerzeichnisBackSlash & "Download\startupdate.txt"
            If File.Exists(mFileName) Then
                mStartUpdate = IO.File.ReadAllText(mFileName)
                mStartUpdate = mStartUpdate.Trim
                ' Example: installed "2.0" and server "2.1" give the button text "Start Vers. 2.1
                ' installieren"; equal versions disable the button.
                If mStartVersion < mStartUpdate Then btStartUpdate.Text = "Start Vers. " & mStartUpdate & " installieren" Else btStartUpdate.Text = "Die akuellste Start Vers. ist schon installiert" : btStartUpdate.Enabled = False
                If mStartVersion < mStartUpdate And mAutoUpdate = True Then
                    mNeueStartEXE = True
                    Call prznofkInfoUpdate()
                    mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
                    Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
                    meinStreamWriter.WriteLine(nofkfinfo & mStartUpdate.Trim)
                    meinStreamWriter.Close()
                End If
            End If
            For Each mDownloadDateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                My.Computer.FileSystem.DeleteFile(mDownloadDateiname)
            Next
        End If

        'Update Verwaltung
        If mStartDownload = 2 Then
            ' Step 2 only labels the Verwaltung button. The install itself is done by the startup
            ' program at its next launch.
            mFileName = mInstalVerzeichnisBackSlash & "Download\verwaltungupdate.txt"
            If File.Exists(mFileName) = True Then
                mVerwaltungUpdate = IO.File.ReadAllText(mFileName)
                mVerwaltungUpdate = mVerwaltungUpdate.Trim
                btVerwaltungsUpdate.Text = "Verwaltung Vers. " & mVerwaltungUpdate & " installieren"
                If mVerwaltungVersion < mVerwaltungUpdate Then btVerwaltungsUpdate.Text = "Verwaltung Vers. " & mVerwaltungUpdate & " installieren" Else btVerwaltungsUpdate.Text = "Die akuellste Verwaltung Vers. ist schon installiert" : btVerwaltungsUpdate.Enabled = False
            End If

            For Each mDownloadDateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                My.Computer.FileSystem.DeleteFile(mDownloadDateiname)
            Next
        End If

        'Update Aktualisierung
        If mStartDownload = 3 And mNeueProgramme = True Then
            ' Step 3 applies only when step 0 found a newer stamp. The new list replaces both the
            ' active file and its .sic copy, and the list is then redrawn.
            mFileName = mInstalVerzeichnisBackSlash & "Download\downloadbareprogramme.txt"
            If File.Exists(mFileName) Then
                My.Computer.FileSystem.CopyFile(mInstalVerzeichnisBackSlash & "Download\downloadbareprogramme.txt", mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt", True)
                My.Computer.FileSystem.CopyFile(mInstalVerzeichnisBackSlash & "Download\downloadbareprogramme.txt", mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt.sic", True)
                'Dateien aus Download löschen
                For Each mDownloadDateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                    My.Computer.FileSystem.DeleteFile(mDownloadDateiname)
                Next
                InstallierbareProgrammeAnzeigen()
            End If

        End If

        'Update Start
        If mStartDownload = 4 And mNeueStartEXE = True Then
            ' Cleared first, so a later call does not process the same archive again.
            mNeueStartEXE = False
            mFileName = mInstalVerzeichnisBackSlash & "Download\start.zip"
            If File.Exists(mFileName) = True Then

                'Ereignis anzeigen
                mMessageText = "Es wurde die neue Version " & mStartUpdate & " des Programms Start.exe installiert"
                ' The message is shown before extraction starts.
                If mMessageText.Length > 0 Then
                    mEreignisanzeigeProzessID = Shell(mInstalVerzeichnisBackSlash & "Programme\PStart\Ereignisanzeige.exe " & mMessageText, AppWinStyle.NormalFocus)
                    Try : AppActivate(CInt(mEreignisanzeigeProzessID))
                    Catch ex As Exception
                    End Try
                End If
                mMessageText = ""
                mTextZeile = ""
                'Prüfen, ob Start.exe noch aktiv ist
                For Each istLaufProzess As Process In Process.GetProcesses()
                    ' Looks for a running process named Start whose executable is the Start.exe in
                    ' the install root, so that file can be overwritten. If none matches, the ID
                    ' read at load is used for Kill.
                    If istLaufProzess.ProcessName = "Start" Then
                        If istLaufProzess.MainModule.FileName = mInstalVerzeichnisBackSlash & "Start.exe" Then

                            mStartProzessID = istLaufProzess.Id.ToString

                        End If
                    End If
                Next
                ' Kill failures, for example on a process that has already ended, are ignored.
                Try : Diagnostics.Process.GetProcessById(mStartProzessID).Kill()
                Catch ex As Exception
                End Try

                Dim myProcess As Process = New Process()
                myProcess.StartInfo.FileName = mInstalVerzeichnisBackSlash & "Programme\7-Zip\7z.exe"
                ' Extracts start.zip into the install root, overwriting files without prompts.
                myProcess.StartInfo.Arguments = "x -aoa -y  " & Chr(34) & mInstalVerzeichnisBackSlash & "Download\start.zip" & Chr(34) & " -o" & mInstalVerzeichnisBackSlash
                'normal, minimiert, maximiert, versteckt
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                myProcess.Start()
                myProcess.WaitForExit()

                If myProcess.HasExited Then
                    'Dateien aus Download löschen
                    For Each mDownloadDateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
                        My.Computer.FileSystem.DeleteFile(mDownloadDateiname)
                    Next
                End If

            End If
        End If

		Call StartNextDownload()
	End Sub
	
	''' <summary>
	''' Fills the offer list from downloadbareprogramme.txt. Each ListView item's index equals its
	''' line number, which AbhaengigkeitPruefen and the install click rely on to find the source
	''' line.
	''' </summary>
	Sub InstallierbareProgrammeAnzeigen()
		lvDownloadAngebot.Items.Clear()
		mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt"
		mFileNameDownloadbareProgramme = mFileName
		If File.Exists(mFileName) Then
			mZeilenText = File.ReadAllLines(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt")
			mZeilenTextLaenge = mZeilenText.Length
			For mZeilenzaehler = 0 To mZeilenTextLaenge - 1
	
				mTextZeile = mZeilenText(mZeilenzaehler)
				mDownloadAngebotListe(mZeilenzaehler) = mTextZeile

				Call TextzeileZerlegen()
				' Position number zero-padded to three digits: 7 becomes "007".
				mDownloadDateiListeReihenfolge(mZeilenzaehler) = Rechts("00" & mZeilenzaehler, 3)
				mDownloadDateiListe(mZeilenzaehler) = mProgrammZipDatei
				mDownloadProgrammordnerListe(mZeilenzaehler) = mProgrammOrdner
				mDownloadIconnummerListe(mZeilenzaehler) = mIconnummerString
				mDownloadVersionListe(mZeilenzaehler) = mVersion 
				mDownloadProgrammnameListe(mZeilenzaehler) = mProgrammname
				mDownloadRubrikListe(mZeilenzaehler) = mRubrik
			
				' The icon field becomes the item's image index.
				mListViewEintrag = lvDownloadAngebot.Items.Add("", mIconnummerInteger)
				mListViewEintrag.SubItems.Add(mProgrammname)
				mListViewEintrag.SubItems.Add(mVersion)
				mListViewEintrag.SubItems.Add(mRubrik)
				mListViewEintrag.SubItems.Add(Datumumwandlung(mAktualisierungsdatum))
			
				' Lines whose last field is "Neu" are drawn red and bold, but only in a session
				' where step 0 found a newer list stamp.
				If mNeu = "Neu" And lblNeu.Visible = True Then
					lvDownloadAngebot.Items(mZeilenzaehler).ForeColor = Color.Red
					lvDownloadAngebot.Items(mZeilenzaehler).Font = New System.Drawing.Font(lvDownloadAngebot.Font, FontStyle.Bold)
				Else : lvDownloadAngebot.Items(mZeilenzaehler).ForeColor = Color.Black
				End If
			Next
			lbVerfuegbareProgramme.Text = "Liste der auf dem Downloadserver verfügbaren " & lvDownloadAngebot.Items.Count.ToString & " Programme"
		End If
	End Sub
	
	''' <summary>
	''' Splits a line "nr**rubric**icon**name**version**date**folder**zip**dependency**rest" into
	''' fields; each Substring cuts one field plus its "**". The number must be three characters,
	''' since the first cut skips five. Example:
	''' "003**Tools**7**Editor**2.1**stamp**EditorDir**editor.zip****Neu" gives an empty dependency
	''' and mNeu "Neu".
	''' </summary>
	Sub TextzeileZerlegen()
		' Every field is reset first, so values from the previous line never carry over.
		mRubrik = "" : mIconnummerString = "" : mIconnummerInteger = -1 : mProgrammname = "" : mVersion = "" : mAktualisierungsdatum = "" : mProgrammOrdner = "" : mProgrammZipDatei = "" : mAbhaengigVon = "" : mAbhaengigVon1 = "" : mAbhaengigVon2 = "" : mAbhaengigMehrfach1 = "" : mAbhaengigMehrfach2 = "" : mAbhaengigMehrfach3 = "" : mNeu = ""
		mNr = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mRubrik.Length + 5, mTextZeile.Length - mNr.Length - 2)

		mRubrik = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mRubrik.Length + 2, mTextZeile.Length - mRubrik.Length - 2)

		mIconnummerString = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		' CInt throws when the icon field is not numeric.
		mIconnummerInteger = CInt(mIconnummerString)
		mTextZeile = mTextZeile.Substring(mIconnummerString.Length + 2, mTextZeile.Length - mIconnummerString.Length - 2)

		mProgrammname = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mProgrammname.Length + 2, mTextZeile.Length - mProgrammname.Length - 2)

		mVersion = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mVersion.Length + 2, mTextZeile.Length - mVersion.Length - 2)

		mAktualisierungsdatum = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mAktualisierungsdatum.Length + 2, mTextZeile.Length - mAktualisierungsdatum.Length - 2)

		mProgrammOrdner = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mProgrammOrdner.Length + 2, mTextZeile.Length - mProgrammOrdner.Length - 2)

		mProgrammZipDatei = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))
		mTextZeile = mTextZeile.Substring(mProgrammZipDatei.Length + 2, mTextZeile.Length - mProgrammZipDatei.Length - 2)

		' The dependency field has three forms: a plain folder name, "|A|B|C|" for up to three
		' required folders, and "/A/B/" for two alternatives.
		mAbhaengigVon = mTextZeile.Substring(0, mTextZeile.IndexOf("**"))

		mAbhaengigVonMerk = mAbhaengigVon

		' Example: "|A|B|C|" gives Mehrfach1 "A". The rest "|B|C|" then gives "B", and "|C|" gives
		' "C". Each name must be followed by "|".
		If mAbhaengigVon.Length > 0 Then
			If mAbhaengigVon.Substring(0, 1) = "|" Then
				mAbhaengigMehrfach1 = mAbhaengigVon.Substring(1, mAbhaengigVon.Substring(1, mAbhaengigVon.Length - 1).IndexOf("|"))
				mAbhaengigVon = mAbhaengigVon.Substring(mAbhaengigMehrfach1.Length + 1, mAbhaengigVon.Length - mAbhaengigMehrfach1.Length - 1)
				If mAbhaengigVon.Length > 1 Then
					mAbhaengigMehrfach2 = mAbhaengigVon.Substring(1, mAbhaengigVon.Substring(1, mAbhaengigVon.Length - 1).IndexOf("|"))
					mAbhaengigVon = mAbhaengigVon.Substring(mAbhaengigMehrfach2.Length + 1, mAbhaengigVon.Length - mAbhaengigMehrfach2.Length - 1)
					If mAbhaengigVon.Length > 1 Then mAbhaengigMehrfach3 = mAbhaengigVon.Substring(1, mAbhaengigVon.Substring(1, mAbhaengigVon.Length - 1).IndexOf("|"))
				End If
			End If
		End If

		' The raw field is restored, so the cut below skips its full length. mAbhaengigVon stays
		' non-empty for the list forms too.
		mAbhaengigVon = mAbhaengigVonMerk

		If mAbhaengigVon.Length > 0 Then
			' Example: "/A/B/" gives mAbhaengigVon1 "A" and mAbhaengigVon2 "B". The closing "/" is
			' required, since the length calculation drops the final character.
			If mAbhaengigVon.Substring(0, 1) = "/" Then
				mAbhaengigVon1 = mAbhaengigVon.Substring(1, mAbhaengigVon.Substring(1, mAbhaengigVon.Length - 1).IndexOf("/"))
				mAbhaengigVon2 = mAbhaengigVon.Substring(mAbhaengigVon1.Length + 2, mAbhaengigVon.Length - 1 - (mAbhaengigVon1.Length + 2))
			End If
		End If

		' What remains after the dependency and its "**" is the last field. For installiert.txt
		' lines ending in six asterisks it is empty.
		mTextZeile = mTextZeile.Substring(mAbhaengigVon.Length + 2, mTextZeile.Length - mAbhaengigVon.Length - 2)
		mNeu = mTextZeile
	End Sub
 
	''' <summary>
	''' Lists every folder under Programme that contains installiert.txt. The file's first line gets
	''' a three-digit counter and "**" in front, so TextzeileZerlegen parses it like an offer line.
	''' Timestamp and folder are stored by counter for the remove button.
	''' </summary>
	Sub InstallierteProgrammeAnzeigen()
		lvInstalliert.Items.Clear()
		lvInstalliert.CheckBoxes = True
		lvInstalliert.ForeColor = Color.Black 

		mProgrammPfad = mInstalVerzeichnisBackSlash & "Programme\" 'Liste aller Unterverzeichnisse in Liste überführen
		mZeilenzaehler = -1
		For Each mOrdnername As String In My.Computer.FileSystem.GetDirectories(mProgrammPfad)
			mFileName = mOrdnername & "\installiert.txt"
			If File.Exists(mFileName) Then
				mZeilenzaehler = mZeilenzaehler + 1
				mZeilenText = File.ReadAllLines(mOrdnername & "\installiert.txt")
				' Example: counter 2 and "Tools**7**Editor**2.1**stamp**EditorDir******" give
				' "002**Tools**7**Editor**2.1**stamp**EditorDir******".
				mTextZeile = Rechts("00" & mZeilenzaehler.ToString, 3) & "**" & mZeilenText(0)
				Call TextzeileZerlegen()

				mInstalliertDatumListe(mZeilenzaehler) = mAktualisierungsdatum
				mInstalliertProgrammordnerListe(mZeilenzaehler) = mProgrammOrdner

				' The item text is five spaces plus the install timestamp. The remove button trims
				' it and uses the timestamp to find the folder.
				mListViewEintrag = lvInstalliert.Items.Add("     " & mAktualisierungsdatum, mIconnummerInteger)
				mListViewEintrag.SubItems.Add(mProgrammname)
				mListViewEintrag.SubItems.Add(mVersion)
				mListViewEintrag.SubItems.Add(mRubrik)
				mListViewEintrag.SubItems.Add(Datumumwandlung(mAktualisierungsdatum))
				mInstallierteProgrammeZaehler = mInstallierteProgrammeZaehler + 1
			End If
		Next
		lbInstallierteProgramme.Text = "Liste der auf dem Stick bisher installierten " & lvInstalliert.Items.Count.ToString & " Programme"
		' Last used index: one less than the number of installed programs, and -1 when there are
		' none.
		mAnzahlInstallierteProgramme = mZeilenzaehler
	    ' With nothing installed, a red placeholder row without a checkbox is shown.
	    If lvInstalliert.Items.Count = 0 Then
			lvInstalliert.CheckBoxes = False
			lvInstalliert.ForeColor = Color.Red
			mListViewEintrag = lvInstalliert.Items.Add("")
			mListViewEintrag.SubItems.Add("derzeit sind noch keine Programme installiert")
		End If
        
	End Sub

	''' <summary>
	''' Turns a string beginning with yyyyMMdd into dd.MM.yyyy; it needs at least eight characters.
	''' </summary>
	Function Datumumwandlung(datum As String)
		Return datum.Substring(6, 2) & "." & datum.Substring(4, 2) & "." & datum.Substring(0, 4)
	End Function

	''' <summary>
	''' Checks every ticked offer. It warns about two hard-coded version combinations and ticks
	''' missing dependencies. Any automatic tick sets mAbhaengigVonAusgewaehlt, and the install
	''' click then stops so the user can start again with the enlarged selection.
	''' </summary>
	Sub AbhaengigkeitPruefen()
		mAbhaengigVonAusgewaehlt = False
		For Each Eintrag As ListViewItem In lvDownloadAngebot.Items
			'Abhängigkeiten prüfen
			If Eintrag.Checked = True Then

				' The lookup by Index relies on list order matching the lines stored by
				' InstallierbareProgrammeAnzeigen.
				mTextZeile = mDownloadAngebotListe(Eintrag.Index)
				Call TextzeileZerlegen()

				'Programm bereits vorhanden?
				If mProgrammname = "Xampp - Apache + Tomcat + MySQL + FileZilla" And mVersion = "7.4.7" Then
					' If this version is requested while the other version's folder already holds
					' installiert.txt, the user is warned before anything is downloaded.
					mFileName = mInstalVerzeichnisBackSlash & "Programme\Xampp\installiert.txt"
					If File.Exists(mFileName) Then
						mMessageText = "Sie haben bereits Xampp 7.1.0 installiert und wollen nun Xampp 7.4.7 zusätzlich installieren." & vbLf
						mMessageText &= "Es ist ratsam, Xampp 7.1.0 zu entfernen, da Ihre mySQL - Datenbanken durch die Nutzung von Xampp 7.4.7 so " & vbLf
						mMessageText &= "umorganisiert wird, dass ein Wechsel zurück zu Xampp 7.1.0 nicht mehr möglich ist." & vbLf & vbLf
						mMessageText &= "Starten Sie ausserdem zusätzlich einmal den Menüpunkt" & vbLf
						mMessageText &= "                              >> MySQLUpgrade <<" & vbLf
						mMessageText &= "um Ihre Datenbanken auf den neuesten Stand zu bringen." & vbLf & vbLf
						mMessageText &= "Im Menü wird nun die Xampp 7.1.0 Version nicht mehr angezeigt!"
						mMessageText &= vbLf & vbLf & "Zusätzlich ist es sinnvoll, ein Backup des Ordners" & vbLf & _
										">> EigeneDateien\mySQLData << zu erstellen" & vbLf & vbLf & vbLf & vbLf & _
										"Wollen Sie zusätzliche Informationen im Dokument" & vbLf & _
										">> Xampp-Update.pdf << aus dem Menü-Ordner" & vbLf & _
										">> Hilfe und Dokumentation << dazu sehen?"
						mMessageText &= vbLf & "Oder brechen Sie die Installation ab."
						' Yes opens the help document and keeps the tick; No and Cancel both
						' untick the program.
						mMehrInfo = clsTopMostMessageBox.Show(mMessageText, "Programm Inkompatibilität", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
						If mMehrInfo = DialogResult.Yes Then Process.Start(mInstalVerzeichnisBackSlash & "\Hilfe_und_Dokumentation\Xampp-Update.pdf")
						If mMehrInfo = DialogResult.Cancel Or mMehrInfo = DialogResult.No Then Eintrag.Checked = False
					End If
				End If
				'Apache + Tomcat + MySQL
				If mProgrammname = "Xampp - Apache + Tomcat + MySQL + FileZilla" And mVersion = "7.1.0" Then
					' Mirror check for the opposite combination.
					mFileName = mInstalVerzeichnisBackSlash & "Programme\Xampp_7.4.7\installiert.txt"
					If File.Exists(mFileName) Then
						mMessageText = "Sie haben bereits Xampp 7.4.7 installiert und wollen nun Xampp 7.1.0 zusätzlich installieren." & vbLf
						mMessageText &= "Es ist ratsam, Xampp 7.1.0 nicht zu installieren, da Ihre mySQL - Datenbanken durch die Nutzung von Xampp 7.4.7 so " & vbLf
						mMessageText &= "umorganisiert wurde, dass ein Wechsel zurück zu Xampp 7.1.0 nicht mehr möglich ist." & vbLf & vbLf
						mMessageText &= "Deshalb wird im Menü wird die Xampp 7.1.0 Version nicht mehr angezeigt!"
						mMessageText &= vbLf & vbLf & "Wollen Sie zusätzliche Informationen im Dokument" & vbLf & _
														">> Xampp-Update.pdf << aus dem Menü-Ordner" & vbLf & _
														">> Hilfe und Dokumentation << dazu sehen?"
						mMessageText &= vbLf & "Oder brechen Sie die Installation ab."
						mMehrInfo = clsTopMostMessageBox.Show(mMessageText, "Programm Inkompatibilität", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
						If mMehrInfo = DialogResult.Yes Then Process.Start(mInstalVerzeichnisBackSlash & "\Hilfe_und_Dokumentation\Xampp-Update.pdf")
						If mMehrInfo = DialogResult.Cancel Or mMehrInfo = DialogResult.No Then Eintrag.Checked = False
					End If
				End If

				' Single dependency: when its folder lacks installiert.txt, the offer with the
				' matching folder is ticked. The same loop serves the "/A/B/" form, ticking A only
				' when neither A nor B is installed.
				If mAbhaengigVon.Length > 0 Then

					mMessageText = "Das Programm " & mProgrammname & " setzt voraus, dass "

					'Programm bereits vorhanden?

					mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mAbhaengigVon & "\installiert.txt"
					'keine Abhängigkeit
					If File.Exists(mFileName) = False Then
						' Ticks set here affect later outer iterations. A dependency further down
						' the list has its own dependencies checked in the same pass.
						For Each Eintrag1 As ListViewItem In lvDownloadAngebot.Items
							'Abhängigkeit auflösen 
							If mDownloadProgrammordnerListe(Eintrag1.Index) = mAbhaengigVon Then
								If File.Exists(mFileName) = False Then
									If Eintrag1.Checked = False Then
										Eintrag1.Checked = True
										mAbhaengigVonAusgewaehlt = True

										clsTopMostMessageBox.Show(mMessageText & mAbhaengigVon & " mit installiert ist!" & vbLf & "Deshalb wurde automatisch " & mAbhaengigVon & " mit ausgewählt." + vbLf + vbLf + "Bitte klicken Sie erneut auf den Schalter mit der Aufschrift" + vbLf + "> Markierte Programme herunterladen und installieren <", "Auswahlergänzung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
									End If
								End If
							End If
							If mDownloadProgrammordnerListe(Eintrag1.Index) = mAbhaengigVon1 Then
								mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mAbhaengigVon1 & "\installiert.txt"
								If File.Exists(mFileName) = False Then
									mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mAbhaengigVon2 & "\installiert.txt"
									If File.Exists(mFileName) = False Then
										If Eintrag1.Checked = False Then
											Eintrag1.Checked = True
											mAbhaengigVonAusgewaehlt = True

											clsTopMostMessageBox.Show(mMessageText & mAbhaengigVon & " mit installiert ist!" & vbLf & "Deshalb wurde automatisch " & mAbhaengigVon & " mit ausgewählt." + vbLf + vbLf + "Bitte klicken Sie erneut auf den Schalter mit der Aufschrift" + vbLf + "> Markierte Programme herunterladen und installieren <", "Auswahlergänzung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
										End If
									End If
								End If
							End If
						Next
					End If
				End If

				' Each of the three list-form dependencies is handled like a single one: the
				' matching offer is ticked if its folder lacks installiert.txt.
				If mAbhaengigMehrfach1.Length > 0 Then

					mMessageText = "Das Programm " & mProgrammname & " setzt voraus, dass "

					'Programm bereits vorhanden?

					mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mAbhaengigMehrfach1 & "\installiert.txt"
					'keine Abhängigkeit
					If File.Exists(mFileName) = False Then
						For Each Eintrag1 As ListViewItem In lvDownloadAngebot.Items
							'Abhängigkeit auflösen 
							If mDownloadProgrammordnerListe(Eintrag1.Index) = mAbhaengigMehrfach1 Then
								If File.Exists(mFileName) = False Then
									If Eintrag1.Checked = False Then
										Eintrag1.Checked = True
										mAbhaengigVonAusgewaehlt = True

										clsTopMostMessageBox.Show(mMessageText & mAbhaengigMehrfach1 & " mit installiert ist!" & vbLf & "Deshalb wurde automatisch " & mAbhaengigMehrfach1 & " mit ausgewählt." + vbLf + vbLf + "Bitte klicken Sie erneut auf den Schalter mit der Aufschrift" + vbLf + "> Markierte Programme herunterladen und installieren <", "Auswahlergänzung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
									End If
								End If
							End If
						Next
					End If
				End If

				If mAbhaengigMehrfach2.Length > 0 Then

					mMessageText = "Das Programm " & mProgrammname & " setzt voraus, dass "

					'Programm bereits vorhanden?

					mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mAbhaengigMehrfach2 & "\installiert.txt"
					'keine Abhängigkeit
					If File.Exists(mFileName) = False Then
						For Each Eintrag1 As ListViewItem In lvDownloadAngebot.Items
							'Abhängigkeit auflösen 
							If mDownloadProgrammordnerListe(Eintrag1.Index) = mAbhaengigMehrfach2 Then
								If File.Exists(mFileName) = False Then
									If Eintrag1.Checked = False Then
										Eintrag1.Checked = True
										mAbhaengigVonAusgewaehlt = True

										clsTopMostMessageBox.Show(mMessageText & mAbhaengigMehrfach2 & " mit installiert ist!" & vbLf & "Deshalb wurde automatisch " & mAbhaengigMehrfach2 & " mit ausgewählt." + vbLf + vbLf + "Bitte klicken Sie erneut auf den Schalter mit der Aufschrift" + vbLf + "> Markierte Programme herunterladen und installieren <", "Auswahlergänzung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
									End If
								End If
							End If
						Next
					End If
				End If

				If mAbhaengigMehrfach3.Length > 0 Then

					mMessageText = "Das Programm " & mProgrammname & " setzt voraus, dass "

					'Programm bereits vorhanden?
					mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mAbhaengigMehrfach3 & "\installiert.txt"
					'keine Abhängigkeit
					If File.Exists(mFileName) = False Then
						For Each Eintrag1 As ListViewItem In lvDownloadAngebot.Items
							'Abhängigkeit auflösen 
							If mDownloadProgrammordnerListe(Eintrag1.Index) = mAbhaengigMehrfach3 Then
								If File.Exists(mFileName) = False Then
									If Eintrag1.Checked = False Then
										Eintrag1.Checked = True
										mAbhaengigVonAusgewaehlt = True

										clsTopMostMessageBox.Show(mMessageText & mAbhaengigMehrfach3 & " mit installiert ist!" & vbLf & "Deshalb wurde automatisch " & mAbhaengigMehrfach3 & " mit ausgewählt." + vbLf + vbLf + "Bitte klicken Sie erneut auf den Schalter mit der Aufschrift" + vbLf + "> Markierte Programme herunterladen und installieren <", "Auswahlergänzung", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
									End If
								End If
							End If
						Next
					End If
				End If
			End If
		Next
	End Sub
	
	''' <summary>
	''' Warns when flexible mode is off, then pings the server and checks dependencies. Only when no
	''' dependency had to be added are the ticked offers copied into the download arrays and the
	''' install chain started.
	''' </summary>
	Sub BtDownloadInstalClick(sender As Object, e As EventArgs)
		If chkFlexibel.Checked = False Then clsTopMostMessageBox.Show("Denken Sie daran, nach der Installation einmal" & vbLf & "einen Start im Flexibel-Modus durchzuführen!" & vbLf & vbLf & "Sonst werden neu installierte Programme nicht im Menü angezeigt!", "Fix-Modus ist eingestellt", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		If TestWebConnection() = 1 Then
			lblVerbindung.Text = "Verbindungsstatus: Verbunden"
			Call AbhaengigkeitPruefen()
			' The dependency check must come first. The loop below overwrites the per-line arrays
			' in selection order, while AbhaengigkeitPruefen still reads them by list position.
			If mAbhaengigVonAusgewaehlt = False Then
			
				mZaehler = -1
				For Each Eintrag As ListViewItem In lvDownloadAngebot.Items
					If Eintrag.Checked = True Then

						' mZaehler counts ticked offers from 0, so the arrays are packed: the
						' third ticked line lands at index 2 whatever its list position.
						mZaehler = mZaehler + 1
						mTextZeile = mDownloadAngebotListe(Eintrag.Index)
						Call TextzeileZerlegen()

						mDownloadDateiListe(mZaehler) = mProgrammZipDatei
						mDownloadProgrammordnerListe(mZaehler) = mProgrammOrdner
						mDownloadIconnummerListe(mZaehler) = mIconnummerString
						mDownloadVersionListe(mZaehler) = mVersion 
						mDownloadProgrammnameListe(mZaehler) = mProgrammname
						mDownloadRubrikListe(mZaehler) = mRubrik
						mDownloadURLListe(mZaehler) = mUpdateControlURL & "/" & mProgrammZipDatei
						
						'Unterverzeichnis für Tests
						mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\Test.txt"
						If File.Exists(mFileName) Then
							mDownloadURLListe(mZaehler) = mUpdateControlURL & "/test/" & mProgrammZipDatei
						End If
						' The tick is cleared once the program is queued.
						Eintrag.Checked = False
					End If
				Next
				' Number of queued programs. With nothing ticked it is 0, and the first
				' StartNextInstallationsDownload call ends the chain at once.
				mEndeDownload = mZaehler + 1
				mDownloadzaehler = -1
				Call StartNextInstallationsDownload()
			End If
		Else
			lblVerbindung.Text = "Verbindungsstatus: Getrennt"
			clsTopMostMessageBox.Show("Aktuell besteht keine Verbindung zum Downloadserver", "Vorgang abgebrochen", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub

	''' <summary>
	''' Advances to the next queued program and downloads it, or restores the idle display when all
	''' are done. The completion handler calls back here, so programs are installed one at a time.
	''' </summary>
	Sub StartNextInstallationsDownload()
		ServicePointManager.Expect100Continue = True
		ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
		mGesamtbyteszumHerunterladen = 0
		mDownloadzaehler = mDownloadzaehler + 1
		' Singular text for one program, plural otherwise; the second of three shows "2 von 3
		' Programmen".
		If mEndeDownload = 1 Then

			lblDateienAnzahl.Text = (mDownloadzaehler + 1) & " von " & mEndeDownload & vbCrLf & " Programm"
		Else
			lblDateienAnzahl.Text = (mDownloadzaehler + 1) & " von " & mEndeDownload & vbCrLf & " Programmen"
		End If

		' All done: the progress controls are hidden, the buttons enabled again and the offer list
		' redrawn, which also refills the per-line arrays.
		If mDownloadzaehler = mEndeDownload Then
			progressDownload.Visible = False
			lblDownloadFortschritt.Visible = False
			lblDownloadInfo.Visible = False
			lblMomentaneInstallation.Visible = False
			picInstallationsanzeige.Visible = False
			btDownloadInstal.Enabled = True
			btMarkierteProgrammeEntfernen.Enabled = True
			lblDateienAnzahl.Visible = False
			InstallierbareProgrammeAnzeigen()
		Else
			Dim meinInstallationsDownloadClient As WebClient = New WebClient
			meinInstallationsDownloadClient.UseDefaultCredentials = True
			meinInstallationsDownloadClient.Credentials = CredentialCache.DefaultCredentials
			meinInstallationsDownloadClient.Proxy.Credentials = CredentialCache.DefaultCredentials
			AddHandler meinInstallationsDownloadClient.DownloadProgressChanged, AddressOf meinInstallationsDownloadClient_ProgressChanged
			AddHandler meinInstallationsDownloadClient.DownloadFileCompleted, AddressOf meinInstallationsDownloadClient_DownloadCompleted
			meinInstallationsDownloadClient.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")

			'Aktuell herunterzuladendes Programm anzeigen
			lblMomentaneInstallation.Text = mDownloadDateiListe(mDownloadzaehler)
			progressDownload.Value = 0
			progressDownload.Visible = True
			lblDownloadFortschritt.Visible = True
			lblDownloadInfo.Visible = True
			lblDownloadInfo.Text = ""
			lblMomentaneInstallation.Visible = True
			picInstallationsanzeige.Visible = True
			' Both buttons stay disabled while a download runs.
			btDownloadInstal.Enabled = False
			btMarkierteProgrammeEntfernen.Enabled = False
			lblDateienAnzahl.Visible = True

			' The file goes into the Download folder under its zip name, where the completion
			' handler expects it.
			meinInstallationsDownloadClient.DownloadFileAsync(New Uri(mDownloadURLListe(mDownloadzaehler)), String.Concat(mInstalVerzeichnisBackSlash, "Download/", mDownloadDateiListe(mDownloadzaehler)))
		End If

	End Sub

	''' <summary>
	''' Example: 2,500,000 of 10,000,000 bytes shows "2500 kB von 10000 kB", since Int drops the
	''' remainder of the division by 1000.
	''' </summary>
	Sub meinInstallationsDownloadClient_ProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs)
		progressDownload.Value = e.ProgressPercentage
		lblDownloadInfo.Text = mDownloadDateiListe(mDownloadzaehler) & "  " & Int(e.BytesReceived / 1000) & " kB von " & Int(e.TotalBytesToReceive / 1000) & " kB"
		mGesamtbyteszumHerunterladen = e.TotalBytesToReceive
	End Sub

	''' <summary>
	''' On success, extracts the archive into Programme, writes installiert.txt, copies icons and
	''' refreshes the installed list. On failure only a message is shown. Either way the next queued
	''' program follows.
	''' </summary>
	Sub meinInstallationsDownloadClient_DownloadCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)

		If e.Error Is Nothing Then
			lblDownloadInfo.Text = mDownloadDateiListe(mDownloadzaehler) & " Entpacken und Installieren"
			mFileName = mInstalVerzeichnisBackSlash & "Download\" & mDownloadDateiListe(mDownloadzaehler)
			If File.Exists(mFileName) = True Then
				Dim myProcess As Process = New Process()
				myProcess.StartInfo.FileName = mInstalVerzeichnisBackSlash & "Programme\7-Zip\7z.exe"
				' Extraction into Programme must create the folder named by the offer line, since
				' installiert.txt is written into it next.
				myProcess.StartInfo.Arguments = "x -aoa -y  " & Chr(34) & mInstalVerzeichnisBackSlash & "Download\" & mDownloadDateiListe(mDownloadzaehler) & Chr(34) & " -o" & Chr(34) & mInstalVerzeichnisBackSlash & "Programme" & Chr(34)
				'normal, minimiert, maximiert, versteckt
				myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
				myProcess.Start()
				myProcess.WaitForExit()

				If myProcess.HasExited Then
					mFileName = mInstalVerzeichnisBackSlash & "Programme\" & mDownloadProgrammordnerListe(mDownloadzaehler) & "\installiert.txt"
					' Layout: rubric**icon**name**version**timestamp**folder followed by six
					' asterisks, which give empty zip, dependency and last fields. The startup
					' program's menu builder reads fields 0, 1, 2 and 5, and the installed list
					' keys on the timestamp.
					File.WriteAllText(mFileName, mDownloadRubrikListe(mDownloadzaehler) & "**" & mDownloadIconnummerListe(mDownloadzaehler) & "**" & mDownloadProgrammnameListe(mDownloadzaehler) & "**" & mDownloadVersionListe(mDownloadzaehler) & "**" & DateTime.Now.ToString("yyyyMMddHHmmss") & "**" & mDownloadProgrammordnerListe(mDownloadzaehler) & "******")

					'Icons kopieren
					For Each mIcondateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Programme\" & mDownloadProgrammordnerListe(mDownloadzaehler), FileIO.SearchOption.SearchTopLevelOnly, "*.ico")
						' Only top-level .ico files are copied. CopyFile without overwrite fails
						' for an icon that already exists; that failure is ignored, so existing
						' icons are kept.
						Try : My.Computer.FileSystem.CopyFile(mIcondateiname, mInstalVerzeichnisBackSlash & "Icon\" & My.Computer.FileSystem.GetName(mIcondateiname))
						Catch ex As Exception
						End Try
					Next

					InstallierteProgrammeAnzeigen()

					'Dateien aus Download löschen
					For Each mDownloadDateiname As String In My.Computer.FileSystem.GetFiles(mInstalVerzeichnisBackSlash & "Download")
						Try : My.Computer.FileSystem.DeleteFile(mDownloadDateiname)
						Catch ex As Exception
						End Try
					Next
				End If

			End If
		Else : clsTopMostMessageBox.Show(mDownloadDateiListe(mDownloadzaehler) & " konnte nicht heruntergeladen werden", "Downloadfehler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If

		' The progress controls are hidden after every file, successful or not, before the next
		' one starts.
		progressDownload.Visible = False
		lblDownloadFortschritt.Visible = False
		lblDownloadInfo.Visible = False
		lblMomentaneInstallation.Visible = False
		picInstallationsanzeige.Visible = False
		btDownloadInstal.Enabled = True
		btMarkierteProgrammeEntfernen.Enabled = True

		Call StartNextInstallationsDownload()
	End Sub

	''' <summary>
	''' Clamps nLen to the text length. Used for zero-padding: Rechts("0012", 3) gives "012".
	''' </summary>
	Function Rechts(sText As String, nLen As Integer) As String
		If nLen > sText.Length Then nLen = sText.Length
		Return sText.Substring(sText.Length - nLen)
		'Beispiel: str = Rechts("Mister T.", 8) = "ister T."
	End Function
	
	''' <summary>
	''' Clamped the same way as Rechts.
	''' </summary>
	Function Links(ByVal sText As String, ByVal nLen As Integer) As String
		If nLen > sText.Length Then nLen = sText.Length
		Return sText.Substring(0, nLen)
		'Beispiel: str = Links("Mister T.", 8) = "Mister T"
	End Function
 
	''' <summary>
	''' Removes the folders of ticked installed programs. Each tick is mapped to a folder by
	''' comparing the item's trimmed timestamp with mInstalliertDatumListe, so every slot with an
	''' equal timestamp is removed.
	''' </summary>
	Sub BtMarkierteProgrammeEntfernenClick(sender As Object, e As EventArgs)
		'Löschungsliste zurücksetzen
		For mZaehler = 0 To 99
			mProgrammOrdnerLoeschen(mZaehler) = Nothing
		Next
		mZaehlerLoeschen = 0
		For Each Eintrag As ListViewItem In lvInstalliert.Items
			If Eintrag.Checked Then
				lvInstalliert.Items(Eintrag.Index).Selected = True
				mText = Eintrag.SubItems(0).Text.Trim
				lvInstalliert.Items(Eintrag.Index).Selected = False
				For mZaehler = 0 To 99
					If mText = mInstalliertDatumListe(mZaehler) Then
						mProgrammOrdner = mInstalliertProgrammordnerListe(mZaehler)
						mProgrammOrdnerLoeschen(mZaehlerLoeschen) = mInstalliertProgrammordnerListe(mZaehler)
						mZaehlerLoeschen = mZaehlerLoeschen + 1
						btMarkierteProgrammeEntfernen.Text = "Bitte warten"
						btMarkierteProgrammeEntfernen.ForeColor = Color.Red
						btMarkierteProgrammeEntfernen.Font = New System.Drawing.Font("Sans Serif", 10, FontStyle.Bold)
						btMarkierteProgrammeEntfernen.Update()
						' Recursive delete. Errors are ignored, and the list refresh afterwards
						' shows what remains.
						Try : Directory.Delete(mInstalVerzeichnisBackSlash & "Programme\" & mProgrammOrdner, True)
						Catch ex As Exception
						End Try
						btMarkierteProgrammeEntfernen.Text = "Markierte Programme entfernen"
						btMarkierteProgrammeEntfernen.ForeColor = Color.Black
						btMarkierteProgrammeEntfernen.Font = New System.Drawing.Font("Sans Serif", 10, FontStyle.Bold)
						btMarkierteProgrammeEntfernen.Update()
					End If
				Next
			End If
		Next
		Call InstallierteProgrammeAnzeigen()
	End Sub
	
	''' <summary>
	''' Lets the user pick a new parent folder for EigeneDateien. Yes copies the current folder
	''' there with xcopy and switches to it; No switches to the existing folder without copying.
	''' </summary>
	Sub BtEigeneDateienPfadAendernClick(sender As Object, e As EventArgs)
		' Removes the 14 characters of "\EigeneDateien" so the dialog opens at the parent:
		' "D:\Daten\EigeneDateien" gives "D:\Daten".
		mSuchpfad = Links(mEigeneDateienVerzeichnis, Len(mEigeneDateienVerzeichnis) - 14)

		meinFolderBrowserDialog.SelectedPath = mSuchpfad
		'Testdialogfeld aufrufen
		If meinFolderBrowserDialog.ShowDialog = _
			Windows.Forms.DialogResult.OK Then
			mEntscheidung = DialogResult.No
			' When no EigeneDateien exists at the target yet, the answer counts as Yes, so the
			' data is copied.
			If System.IO.Directory.Exists(meinFolderBrowserDialog.SelectedPath & "\EigeneDateien") Then
				mEntscheidung = clsTopMostMessageBox.Show("Das Verzeichnis " & meinFolderBrowserDialog.SelectedPath & "\EigeneDateien existiert schon. " & vbLf & "Soll es überschrieben werden?", "Hinweis", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
			Else
				mEntscheidung = DialogResult.Yes
			End If

			If mEntscheidung = DialogResult.Yes Then
				clsTopMostMessageBox.Show("Das gesamte Verzeichnis " & lblPfadEigeneDateien.Text & _
				" wird nach  " & meinFolderBrowserDialog.SelectedPath & _
				"\EigeneDateien KOPIERT" & vbLf & "und künftig als Pfad zu EigeneDateien verwendet !" & vbLf & vbLf & "Den Standardpfad " & mInstalVerzeichnisBackSlash & _
				"\EigeneDateien sollten Sie dennoch nicht löschen, damit im Bedarfsfall darauf zurückgegriffen wird, falls der von Ihnen eingestellte Pfad nicht verfügbar ist (bei Netzwerken oder externen Datenträgern", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information)
				lblPfadEigeneDateien.Text = meinFolderBrowserDialog.SelectedPath & "\EigeneDateien"
				File.WriteAllText(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\aktuellesEigeneDateienVerzeichnis.txt", lblPfadEigeneDateien.Text)
				mEigeneDateienZielpfad = lblPfadEigeneDateien.Text
			
				Dim myProcess As Process = New Process()
				myProcess.StartInfo.FileName = "xcopy.exe"
				' /I treats the target as a folder, /e includes subfolders even when empty, /h
				' copies hidden files and /y overwrites without asking.
				myProcess.StartInfo.Arguments = "/I /h /e /y " & Chr(34) & mEigeneDateienQuellpfad & Chr(34) & " " & Chr(34) & mEigeneDateienZielpfad & Chr(34)
			
				myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
				myProcess.Start()
				myProcess.WaitForExit()
				mEigeneDateienVerzeichnis = mEigeneDateienZielpfad
			End If
			If mEntscheidung = DialogResult.No Then
				lblPfadEigeneDateien.Text = meinFolderBrowserDialog.SelectedPath & "\EigeneDateien"
				mEigeneDateienZielpfad = lblPfadEigeneDateien.Text
				File.WriteAllText(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\aktuellesEigeneDateienVerzeichnis.txt", lblPfadEigeneDateien.Text)
				mEigeneDateienVerzeichnis = mEigeneDateienZielpfad
			End If
			' The new folder becomes the source for any later change.
			mEigeneDateienQuellpfad = mEigeneDateienVerzeichnis
		End If
	End Sub

	''' <summary>
	''' Pings the host of the control URL. Returns 1 on success and 0 on failure or exception.
	''' </summary>
	Function TestWebConnection()
		Try
			If Not My.Computer.Network.Ping(New Uri(mUpdateControlURL)) Then Return 0
		Catch ex As Exception
			Return 0
		End Try
		Return 1
	End Function	
		
	''' <summary>
	''' Before exiting, with automatic updating on, a Start.exe waiting in Programme replaces the
	''' copy in the install root.
	''' </summary>
	Sub BtProgrammendeClick(sender As Object, e As EventArgs)
		mFileName = mInstalVerzeichnisBackSlash & "Start.exe"
		If File.Exists(mFileName) And (mAutoUpdate = True) Then
			mFileName = mInstalVerzeichnisBackSlash & "Programme\Start.exe"
			If File.Exists(mFileName) Then
				My.Computer.FileSystem.DeleteFile(mInstalVerzeichnisBackSlash & "Start.exe")
				IO.File.Move(mInstalVerzeichnisBackSlash & "Programme\Start.exe", mInstalVerzeichnisBackSlash & "Start.exe")
			End If
		End If
		End
	End Sub
	
	''' <summary>
	''' Builds a mailto URI with optional subject and body and opens it with the default handler.
	''' Subject and body are appended as given; the error report encodes its body with
	''' CorrectMailSyntax. Returns False when Process.Start throws.
	''' </summary>
	Function OpenEmail(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
		Dim temp As String
		OpenEmail = True
		temp = EmailAddress
		If LCase(Strings.Left(temp, 7)) <> "mailto:" Then temp = "mailto:" & temp
		If Subject <> "" Then temp = temp & "?subject=" & Subject
		If Body <> "" Then
			' "?" starts the query when there is no subject; otherwise "&" joins the body.
			temp = temp & IIf(Subject = "", "?", "&") & "body=" & Body
		End If
		Try : Process.Start(temp)
		Catch ex As Exception
			OpenEmail = False
		End Try
	End Function
	
	Sub BtHotlineClick(sender As Object, e As EventArgs)
		OpenEmail("hotline@support.example", "S2020 Start Version " & mStartVersion & " /  Verwaltung Version " & mVerwaltungVersion, "Hallo Max Mustermann," & vbLf & vbLf)
	End Sub
	
	''' <summary>
	''' Same Start.exe swap as the exit button, for closing the window.
	''' </summary>
	Sub MainFormFormClosing(sender As Object, e As FormClosingEventArgs)
		mFileName = mInstalVerzeichnisBackSlash & "Start.exe"
		If File.Exists(mFileName) = True And (mAutoUpdate = True) Then
			mFileName = mInstalVerzeichnisBackSlash & "Programme\Start.exe"
			If File.Exists(mFileName) = True Then
				My.Computer.FileSystem.DeleteFile(mInstalVerzeichnisBackSlash & "Start.exe")
				IO.File.Move(mInstalVerzeichnisBackSlash & "Programme\Start.exe", mInstalVerzeichnisBackSlash & "Start.exe")
			End If
		End If
	End Sub
	
	''' <summary>
	''' Builds the StartVersion.txt prefix with the same letters the startup program uses. For
	''' example, automatic updating off and news hidden give "nk_".
	''' </summary>
	Sub prznofkInfoUpdate()
		nofkfinfo = ""
		If mAutoUpdate = False Then nofkfinfo += "n"
		If mOnline = False Then nofkfinfo += "o"
		If mFlexibel = False Then nofkfinfo += "f"
		If mKeineNews = True Then nofkfinfo += "k"
		nofkfinfo += "_"
	End Sub
	
	''' <summary>
	''' Each checkbox handler updates its flag and rewrites StartVersion.txt as prefix plus current
	''' version; the startup program parses that file at its next launch.
	''' </summary>
	Sub ChkAutoUpdateMouseUp(sender As Object, e As MouseEventArgs)
		If chkAutoUpdate.Checked = True Then
			mAutoUpdate = True
			Call prznofkInfoUpdate()
			btStartUpdate.Enabled = False
			btVerwaltungsUpdate.Enabled = False
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
		Else
			mAutoUpdate = False
			Call prznofkInfoUpdate()
			' The manual buttons come back only when step 1 or 2 labelled them with a pending
			' version, not when the text is empty or says the newest is installed.
			If btVerwaltungsUpdate.Text <> "Die akuellste Verwaltung Vers. ist schon installiert" And btVerwaltungsUpdate.Text <> "" Then btVerwaltungsUpdate.Enabled = True
			If btStartUpdate.Text <> "Die akuellste Start Vers. ist schon installiert" And btStartUpdate.Text <> "" Then btStartUpdate.Enabled = True
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
		End If
	End Sub
	
	''' <summary>
	''' Downloads nothing itself; the new version is installed by the startup program at its next
	''' launch. Offline, the Settings file gets a marker, online mode is switched on for that
	''' launch, and the startup program switches back to offline after installing.
	''' </summary>
	Sub BtVerwaltungsUpdateClick(sender As Object, e As EventArgs)
		If mOnline = False Then
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\VerwaltungVersion.txt"
			If File.Exists(mFileName) Then
				Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
				' The "x_" marker makes the startup program install the newer Verwaltung version
				' at its next launch even with automatic updating off.
				meinStreamWriter.WriteLine("x_" & mVerwaltungVersion.Trim)
				meinStreamWriter.Close()
			End If

			clsTopMostMessageBox.Show("Beim nächste Start der Start.exe wird die neue Version " & mVerwaltungUpdate & " des Programms Verwaltung.exe installiert." + vbLf + vbLf + "Deshalb wird bis nach dem nächsten Start auf " + vbLf + ">> Start im Online-Modus << umgestellt !", "Update ist vorbereitet", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			chkOnline.Checked = True
			mOnline = True
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter2 = New System.IO.StreamWriter(mFileName)
			meinStreamWriter2.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter2.Close()
		Else : clsTopMostMessageBox.Show("Beim nächste Start der Start.exe wird die neue Version " & mVerwaltungUpdate & " des Programms Verwaltung.exe installiert.", "Update ist vorbereitet", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If
		btVerwaltungsUpdate.Enabled = False
		btVerwaltungsUpdate.Text = "Die akuellste Verwaltung Vers. ist schon installiert"
	End Sub
	
	''' <summary>
	''' Fetches start.zip at once by jumping to step 4. The completion handler extracts it, and its
	''' StartNextDownload call then ends the chain. It needs the URL list filled by
	''' AutomatischerDownload.
	''' </summary>
	Sub BtStartUpdateClick(sender As Object, e As EventArgs)
		mStartDownload = 4
		mNeueStartEXE = True
		mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
		Dim meinClientStart As WebClient = New WebClient
		meinClientStart.UseDefaultCredentials = True
		meinClientStart.Credentials = CredentialCache.DefaultCredentials
		meinClientStart.Proxy.Credentials = CredentialCache.DefaultCredentials
		AddHandler meinClientStart.DownloadFileCompleted, AddressOf meinWebClientStart_DownloadCompleted
		meinClientStart.Headers.Add("Cookie", "__test=COOKIE_PLACEHOLDER")
		meinClientStart.DownloadFileAsync(New Uri(mAutomatischerDownloadURLListe(mStartDownload)), String.Concat(mInstalVerzeichnisBackSlash, "\Download\", mAutomatischerDownloadDateiListe(mStartDownload)))
		Call prznofkInfoUpdate()
		' The new version is written before the download has completed.
		Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
		meinStreamWriter.WriteLine(nofkfinfo & mStartUpdate.Trim)
		meinStreamWriter.Close()
		btStartUpdate.Enabled = False
		btStartUpdate.Text = "Die akuellste Start Vers. ist schon installiert"
	End Sub
			
	Sub ChkStartEigenCheckedChanged(sender As Object, e As EventArgs)
		' Sonst wird die Prüfung auf Vorhandensein der Datei StartEigen.xml immer mehrfach durchgeführt
	End Sub
	
	''' <summary>
	''' Online mode decides whether the startup program contacts the server at launch; the message
	''' explains the choice.
	''' </summary>
	Sub ChkOnlineMouseUp(sender As Object, e As MouseEventArgs)
		If chkOnline.Checked = True Then
			mOnline = True
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
	
			clsTopMostMessageBox.Show("Wenn Sie den Info-Stick im >> Online-Modus << starten," & vbLf & "wird eine Verbindung zum Landesbildungsserver hergestellt" & vbLf & "um zu prüfen, ob neue Updates der Start.exe und der Verwaltung.exe verfügbar sind." & vbLf & "Gibt es Updates, so wird dies angezeigt. Ob diese" & vbLf & "automatisch heruntergeladen und installiert werden" & vbLf & "hängt vom Schalter >> immer automatisch installieren << ab." & vbLf & "Allgemeine Dateien und die Liste der downloadbaren" & vbLf & "Programme werden auf jeden Fall heruntergeladen" & vbLf & "und gespeichert." & vbLf & vbLf & "Vorteil: Sie halten ihren Info-Stick immer auf den aktuellen Stand." & vbLf & vbLf & "Nachteil: Der Download verzögert den Start bis zur Anzeige des Menüs ein wenig.", "Was bedeutet >>Start im Online Modus << ?", MessageBoxButtons.OK, MessageBoxIcon.Information)
		Else : mOnline = False
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
			clsTopMostMessageBox.Show("Wenn Sie den Info-Stick im >> Offline-Modus << starten," & vbLf & "wird keine Verbindung zum Landesbildungsserver hergestellt" & vbLf & "um zu prüfen, ob neue Updatesder Start.exe und der" & vbLf & "Verwaltung.exe verfügbar sind und auch keine" & vbLf & "Allgemeine Dateien und keine Liste der downloadbaren Programme aktualisiert." & vbLf & vbLf & "Vorteil: Der Start bis zur Anzeige des Menüs dauert nur sehr kurz." & vbLf & vbLf & "Nachteil: Sie halten ihren Info-Stick nicht immer auf den aktuellen Stand.", "Was bedeutet >>Start im Offline Modus << ?", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub
		
	''' <summary>
	''' Flexible mode makes the startup program regenerate START.xml at each launch.
	''' </summary>
	Sub ChkFlexibelMouseUp(sender As Object, e As MouseEventArgs)
		If chkFlexibel.Checked = True Then
			mFlexibel = True
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
			clsTopMostMessageBox.Show("Wenn Sie den Info-Stick im >> Flexibel-Modus << starten," & vbLf & "werden bei jedem Start die aktuellen Pfadeinstellungen" & vbLf & "in viele verschiedene Dateien und auch die" & vbLf & "Menügestaltung gespeichert. Das ist vor allem" & vbLf & "dann erforderlich, wenn Sie den Info-Stick von einem" & vbLf & "mobilen Datenträger (USB-Stick oder externe Festplatte) aus" & vbLf & "auf unterschiedlichen Rechnern starten wollen." & vbLf & vbLf & "Betreiben Sie den USB-Stick jedoch stets von einer" & vbLf & "eingebauten Festplatte aus, so reicht es, wenn Sie" & vbLf & "diese Pfadeinstellungen einmal nach der Installation des" & vbLf & "Sticks und auch nach jeder weiteren Installation von" & vbLf & "downloadbaren Programmen durchführen." & vbLf & vbLf & "Vorteil: Die Softwarepfade und das angezeigte Menü sind immer auf dem aktuellen Stand." & vbLf & vbLf & "Nachteil: Der Start bis zur Anzeige des Menüs wird verzögert." & vbLf & "Je mehr Software Sie heruntergeladen und installiert haben, desto länger dauert der Start.", "Was bedeutet >>Start im Flexibel Modus << ?", MessageBoxButtons.OK, MessageBoxIcon.Information)
		Else : mFlexibel = False
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
			clsTopMostMessageBox.Show("Wenn Sie den Info-Stick im >> Fix-Modus << starten," & vbLf & "werden keine Pfadeinstellungen aktualisiert und auch" & vbLf & "keine Ergänzungen des Menüs  gespeichert. Das ist vor" & vbLf & "allem dann sinnvoll, wenn Sie den Info-Stick von einer" & vbLf & "eingebauten Festplatte aus betreiben und nicht gerade" & vbLf & "zusätzliche Software installiert haben." & vbLf & vbLf & "Vorteil: Der Start bis zur Anzeige des Menüs wird dauert nur" & vbLf & "sehr kurz - auch wenn sie viele Programme installiert haben." & vbLf & vbLf & "Nachteil: Nach einer Softwareinstallation wird dieses Programm" & vbLf & "nicht im Menü angezeigt. Es reicht aber aus, nach einer" & vbLf & "Installation einmal den Info-Stick im Flexibel-Modus zu" & vbLf & "starten. Anschließend kann wieder in den Fix-Modus umgeschaltet werden.", "Was bedeutet >>Start im Fix Modus << ?", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub
	
	''' <summary>
	''' The news flag only changes the "k" letter written into StartVersion.txt.
	''' </summary>
	Sub ChkKeineNewsMouseUp(sender As Object, e As MouseEventArgs)
		If chkKeineNews.Checked = True Then
			mKeineNews = True
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
		Else
			mKeineNews = False
			Call prznofkInfoUpdate()
			mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartVersion.txt"
			Dim meinStreamWriter = New System.IO.StreamWriter(mFileName)
			meinStreamWriter.WriteLine(nofkfinfo & mStartVersion.Trim)
			meinStreamWriter.Close()
		End If
	End Sub

	''' <summary>
	''' StartEigen.txt is an empty marker; while it exists, the startup program launches the menu
	''' from StartEigen.xml. Ticking works only when StartEigen.xml already exists; otherwise the
	''' tick is removed again.
	''' </summary>
	Sub ChkStartEigenMouseUp(sender As Object, e As MouseEventArgs)
		mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartEigen.txt"
		If chkStartEigen.Checked = True Then
			If File.Exists(mFileName) = False Then
				mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\StartEigen.xml"
				If File.Exists(mFileName) Then
					clsTopMostMessageBox.Show("Das Erscheinungsbild des Start-Menüs wird von der Datei " & vbLf & mInstalVerzeichnisBackSlash & "\Programme\PStart\StartEigen.xml gesteuert." & vbLf & vbLf & "Seit der Erstellung dieser Datei veränderte Installationen werden nicht berücksichtigt!", "Eigenes Start-Menü", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					mFileName = mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\StartEigen.txt"
					File.WriteAllText(mFileName, "")
				Else : clsTopMostMessageBox.Show("Erstellen Sie über die Menüleiste" & vbLf & "des Start-Menüs zuerst die Datei " & vbLf & mInstalVerzeichnisBackSlash & "\Programme\PStart\StartEigen.xml " & vbLf & "mit den Menü-Befehlen" & vbLf & ">> Einrichtung - Einrichtung sichern <<", "Eigene Start-Menü Einstellungen noch nicht gesichert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					chkStartEigen.Checked = False
				End If
			End If
		Else
			If File.Exists(mFileName) Then My.Computer.FileSystem.DeleteFile(mFileName)
		End If
	End Sub
	
	''' <summary>
	''' The first five characters of the header text select the action, so arrows appended to a
	''' header do not change the case. Sorting rewrites downloadbareprogramme.txt itself, while the
	''' .sic copy keeps the order as downloaded.
	''' </summary>
	Sub LvDownloadAngebotColumnClick(sender As Object, e As ColumnClickEventArgs)		
		Select Case Links(lvDownloadAngebot.Columns(e.Column).Text, 5)
			' Restores the downloaded order from the .sic copy and resets all header texts.
			Case "anfor"
				'Originaldatei herstellen
				My.Computer.FileSystem.CopyFile(mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt.sic", mInstalVerzeichnisBackSlash & "Programme\PStart\Settings\downloadbareprogramme.txt", True)

				lvDownloadAngebot.Columns(1).Text = "Programmname"
				lvDownloadAngebot.Columns(2).Text = "Version"
				lvDownloadAngebot.Columns(3).Text = "Rubrik"
				lvDownloadAngebot.Columns(4).Text = "bereitgest. ab"

			Case "Progr"
				Dim mLesezeilen() As String = File.ReadAllLines(mFileNameDownloadbareProgramme)
				' An "↑" on the header means the last sort was ascending, so this click sorts
				' descending. {-3, 5} orders by name descending, then by date ascending.
				If Rechts(lvDownloadAngebot.Columns(e.Column).Text, 1) = "↑" Then
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {-3, 5}))
					lvDownloadAngebot.Columns(e.Column).Text = "Programmname ↓"
				Else
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {3, -5}))
					lvDownloadAngebot.Columns(e.Column).Text = "Programmname ↑"
				End If
				File.WriteAllLines(mFileNameDownloadbareProgramme, mLesezeilen)

				lvDownloadAngebot.Columns(2).Text = "Version"
				lvDownloadAngebot.Columns(3).Text = "Rubrik"
				lvDownloadAngebot.Columns(4).Text = "bereitgest. ab"
		
			Case "Versi"

				Dim mLesezeilen() As String = File.ReadAllLines(mFileNameDownloadbareProgramme)
				If Rechts(lvDownloadAngebot.Columns(e.Column).Text, 1) = "↑" Then
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {-4, 5}))
					lvDownloadAngebot.Columns(e.Column).Text = "Version ↓"
				Else
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {4, -5}))
					lvDownloadAngebot.Columns(e.Column).Text = "Version ↑"
				End If
				File.WriteAllLines(mFileNameDownloadbareProgramme, mLesezeilen)

				lvDownloadAngebot.Columns(1).Text = "Programmname"
				lvDownloadAngebot.Columns(3).Text = "Rubrik"
				lvDownloadAngebot.Columns(4).Text = "bereitgest. ab"

			Case "Rubri"

				Dim mLesezeilen() As String = File.ReadAllLines(mFileNameDownloadbareProgramme)
				If Rechts(lvDownloadAngebot.Columns(e.Column).Text, 1) = "↑" Then
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {-1, 5}))
					lvDownloadAngebot.Columns(e.Column).Text = "Rubrik ↓"
				Else
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {1, -5}))
					lvDownloadAngebot.Columns(e.Column).Text = "Rubrik ↑"
				End If
				File.WriteAllLines(mFileNameDownloadbareProgramme, mLesezeilen)

				lvDownloadAngebot.Columns(1).Text = "Programmname"
				lvDownloadAngebot.Columns(2).Text = "Version"
				lvDownloadAngebot.Columns(4).Text = "bereitgest. ab"

			' The date column starts descending. Without "↓", the first click uses {-5, 1}: newest
			' first, then rubric ascending.
			Case "berei"

				Dim mLesezeilen() As String = File.ReadAllLines(mFileNameDownloadbareProgramme)
				If Rechts(lvDownloadAngebot.Columns(e.Column).Text, 1) = "↓" Then
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {5, -1}))
					lvDownloadAngebot.Columns(e.Column).Text = "bereitgest. ab ↑"
				Else
					Array.Sort(mLesezeilen, New ColumnSorter(New Integer() {-5, 1}))
					lvDownloadAngebot.Columns(e.Column).Text = "bereitgest. ab ↓"
				End If
				File.WriteAllLines(mFileNameDownloadbareProgramme, mLesezeilen)

				lvDownloadAngebot.Columns(1).Text = "Programmname"
				lvDownloadAngebot.Columns(2).Text = "Version"
				lvDownloadAngebot.Columns(3).Text = "Rubrik"

		End Select
		' Redraws from the sorted file. Item indexes follow line order again, so the per-line
		' arrays are rebuilt as well.
		Call InstallierbareProgrammeAnzeigen()
	End Sub

End Class
