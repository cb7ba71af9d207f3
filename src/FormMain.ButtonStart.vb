' Runs one complete check when the start button is clicked. It first validates the requirement
' specification (an INI file), the list files it names and its licence field, and reads the form's
' options into shared fields. It then builds the whole HTML report in the shared htmlString field.
' The form-level arrays are emptied, and LoadFoldersAndFiles, CheckFolders, CheckFiles and
' CheckAutoCad are called in that order, each of the last three only if the specification's Checks
' section enables it. The summary is built from the FileListAll, FileListErrors and ReportList
' arrays and from noOfglobalErrors. Any failed step shows a message and returns without a report.
' Otherwise FormReport decides whether the report is discarded, saved under a timestamp name or
' saved where the user picks, and then opened.
Imports TeighaX

Partial Public Class FormMain
    Inherits Form

    ''' <summary>
    ''' Every Return below leaves without writing a report, so a failed validation never leaves a
    ''' partial file.
    ''' </summary>
    Private Sub ButtonStart_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click
        Dim reportdirectory As String,
            i As Integer,
            j As Integer,
            k As Integer,
            reportstamp As Date
        Dim reportfilename As String,
            ini2 As String,
            checkno As Integer,
            folderfound As Boolean,
            resultmessage As String,
            userSettings As IniFile

        ' An upper bound of -1 gives zero-length arrays. This discards the previous run's
        ' contents, so later Length sums start from 0 and only reflect this run.
        ReDim DirList1(-1), DirList2(-1), DirList3(-1), FileList1(-1), FileList2(-1), FileList3(-1), FileListAll1(-1), FileListAll2(-1), FileListAll3(-1),
            ReportList1(-1), ReportList2(-1), ReportList3(-1), FileListErrors1(-1), FileListErrors2(-1), FileListErrors3(-1),
            DirListFromFilesystem(-1), FileListFromFilesystem(-1), LayerList1(-1), LayerList2(-1), LayerList3(-1), LayerListIni1(-1),
            LayerListIni2(-1), LayerListIni3(-1)
        ' A hidden checkbox counts as "show all", while the Xref and crypt options below need
        ' their checkbox to be visible to take effect. If CheckBoxCrypt is hidden, isNotCrypt is
        ' False and True is passed to IniFile below.
        ShowAll = (Not CheckBoxOnlyErrors.Visible) Or (Not CheckBoxOnlyErrors.Checked)
        XrefReport = CheckBoxXRef.Visible And CheckBoxXRef.Checked
        isNotCrypt = CheckBoxCrypt.Visible And Not CheckBoxCrypt.Checked
        noOfglobalErrors = 0
        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0
        LabelControl.Text = ""

        '... kollar genom form vad som ska kontrolleras och åt vilket håll, läser in filer och mappar

        If Dir(TextBoxIni.Text, FileAttribute.Normal) = "" Then
            ' Dir returns an empty string when nothing matches, which is how a missing path is
            ' detected here and below.
            MsgBox("Hittar inte kravspecifikationen " + TextBoxIni.Text + ". Kontrollen avbryts.")
            Return
        End If

        iniFile = New IniFile(TextBoxIni.Text, Not isNotCrypt)      'öppnar kravspecifikationen

        If Dir(TextBoxFolder.Text, FileAttribute.Directory) = "" Then
            MsgBox("Hittar inte katalog " + TextBoxFolder.Text + " i filsystemet. Kontrollen avbryts.")
            Return
        End If

        ' Only outside single-folder mode do the Folders entries F1 to F3 matter. Each non-empty
        ' entry names a file next to the specification that must exist; empty entries are skipped.
        If RadioButtonFolder.Checked = False Then
            For i = 1 To 3
                reportfilename = GetDirFromPath(TextBoxIni.Text) + iniFile.GetString("Folders", "F" + CStr(i), "")
                If reportfilename <> "" Then
                    If Dir(reportfilename, FileAttribute.Normal) = "" Then
                        MsgBox("Hittar inte kataloglista " + reportfilename + " i kravspecifikationen. Kontrollen avbryts.")
                        Return
                    End If
                End If
            Next
        End If

        ' AndAlso skips the layer section unless AutoCad checks are enabled. For each F1 to F3
        ' with Allowed set to "True", the named layer list file must exist beside the
        ' specification. All flags are exact, case-sensitive "True"/"False" string matches.
        If (iniFile.GetString("Checks", "AutoCad", "False") = "True") AndAlso (iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True") Then
            For i = 1 To 3
                If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Allowed.F" + CStr(i), "False") = "True" Then
                    reportfilename = GetDirFromPath(TextBoxIni.Text) + iniFile.GetString("AutoCad.Layers.Allowed.F" + CStr(i), "File", "")
                    If reportfilename <> "" Then
                        If Dir(reportfilename, FileAttribute.Normal) = "" Then
                            MsgBox("Hittar inte lagerlista " + reportfilename + " i kravspecifikationen. Kontrollen avbryts.")
                            Return
                        End If
                    End If
                End If
            Next
        End If

        ' Per-user settings (the report folder and the file-count warning limit) are read from the
        ' roaming application-data folder.
        userSettings = New IniFile(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) &
                                       "\DWG-kontrollanten\Settings.ini", False)

        ' reportfilename temporarily holds the licence text. After validation it holds the licence
        ' body, which is printed in the report heading, so it must not be reassigned before that
        ' point.
        reportfilename = iniFile.GetString("Report", "License", "")
        If reportfilename = "" Then
            MsgBox("Kravspecifikationen saknar företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
            Return
        Else
            reportfilename = SimpleCrypt(reportfilename)
            ' The decrypted text must start with the 8-character start marker at position 1. The
            ' 6-character end marker must begin at Length - 5 (1-based), so for a 20-character
            ' text it must start at position 15.
            If InStr(reportfilename, "qp34ng$$") = 1 And InStr(reportfilename, "dsftge") = (reportfilename.Length - 5) Then
                reportfilename = reportfilename.Substring(8)  'tar bort starttext
                If InStr(reportfilename, "**") > 0 Then
                    ' InStr is 1-based and Substring is 0-based. For "123**rest", InStr gives 4,
                    ' Substring(0, 3) gives "123", and Substring(5) skips the two separator
                    ' characters and leaves "rest".
                    ini2 = reportfilename.Substring(0, InStr(reportfilename, "**") - 1)  'checksumma i temporär variabel
                    reportfilename = reportfilename.Substring(InStr(reportfilename, "**") + 1) 'ta bort checksumman
                    If IsNumeric(ini2) Then
                        ' The first field is a checksum and the second, split off at "@@" the same
                        ' way, is an expected length. Both must be numeric or the specification is
                        ' rejected.
                        i = CInt(ini2)
                        If InStr(reportfilename, "@@") > 0 Then
                            ini2 = reportfilename.Substring(0, InStr(reportfilename, "@@") - 1)  'längden i temporär variabel
                            reportfilename = reportfilename.Substring(InStr(reportfilename, "@@") + 1) 'ta bort längden
                            If IsNumeric(ini2) Then
                                j = CInt(ini2)
                                ' After the end marker is cut off, the remaining body must be
                                ' non-empty, have exactly the stated length and match Checksum.
                                reportfilename = reportfilename.Substring(0, reportfilename.Length - 6)  'kap bort sluttext
                                If (j <> reportfilename.Length) Or (i <> Checksum(reportfilename)) Or (reportfilename = "") Then
                                    MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                                    Return
                                End If
                            Else
                                MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                                Return
                            End If
                        Else
                            MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                            Return
                        End If
                    Else
                        MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                        Return
                    End If
                Else
                    MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                    Return
                End If
            Else
                MsgBox("Kravspecifikationen har felaktig företagsspecifik inställning och är ogiltig. Kontrollen avbryts.")
                Return
            End If
        End If

        '... fyller html-sträng med inledande data, formatering, form:ens inställningar, kravspec-info med mera

        htmlString = "<HTML><HEAD>"
        '... definerar tabeller, marginaler fonter med mera
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--body{font-family: Century Gothic; font-size: 10pt;}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--table{border-style: solid; border-width: 1px; border-color: gray; border-collapse: collapse}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--table.inv{border-style: solid; border-width: 0px; border-color: gray; border-collapse: collapse}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--td.wide{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 558px}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--td.wmiddle{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 500px; vertical-align: top}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--td.nmiddle{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 200px; vertical-align: top}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--td.narrow{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 100px}---></STYLE>"
        htmlString = htmlString + "<STYLE TYPE=""text/css""><!--td.mini{font-family: Century Gothic; font-size: 10pt; padding: 1px; border-style: solid; border-width: 1px; border-color: gray; width: 40px}---></STYLE>"

        If XrefReport Then
            htmlString = htmlString + "<TITLE>Rapport från Xref-kontrollanten " + Format(Now, "yyyy-MM-dd") + " (version " + My.Application.Info.Version.ToString +
                ")</TITLE></HEAD>"
        Else
            htmlString = htmlString + "<TITLE>Rapport från DWG-kontrollanten " + Format(Now, "yyyy-MM-dd") + " (version " + My.Application.Info.Version.ToString +
                ")</TITLE></HEAD>"
        End If
        htmlString = htmlString + "<BODY>"
        If XrefReport Then
            htmlString = htmlString + "<H2>Rapport från Xref-kontrollanten (version " + My.Application.Info.Version.ToString +
                ", för DWG-filer upp till och med filversion 2018)</H2>"
        Else
            htmlString = htmlString + "<H2>Rapport från DWG-kontrollanten (version " + My.Application.Info.Version.ToString +
                ", för DWG-filer upp till och med filversion 2018)</H2>"
        End If
        ' This prints the validated licence body left in reportfilename.
        htmlString = htmlString + "<H3><i><font color=blue>" + reportfilename + "</font></i></H3>"
        htmlString = htmlString + "<table class=""inv"">"

        htmlString = htmlString + "<tr><td><H3>Beställare:<br>Projekt:<br>Toppkatalog:&nbsp;&nbsp;<br>Datum:</H3></td>"

        htmlString = htmlString + "<td><H3>"
        htmlString = htmlString + iniFile.GetString("Report", "Label", "") + "<br>"

        ' A non-blank project name wins; the raw, untrimmed text is printed.
        If TextBoxProject.Text.Trim <> "" Then
            htmlString = htmlString + TextBoxProject.Text + "<br>"
        Else
            ' Without a project name, the last folder segment is used. A path ending in a separator
            ' gives an empty name here.
            htmlString = htmlString + TextBoxFolder.Text.Substring(TextBoxFolder.Text.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1) + "<br>"
        End If

        htmlString = htmlString + TextBoxFolder.Text + "<br>"

        htmlString = htmlString + Format(Now, "yyyy-MM-dd HH:mm:ss")
        htmlString = htmlString + "</H3></td></tr></table>"

        If RadioButtonFolder.Checked Then
            If ComboBoxCheck.SelectedIndex < 0 Then
                MsgBox("Du måste välja en kontroll i listan. Kontrollen avbryts.")
                Return
            End If

            ' In single-folder mode the check number is the first character of the selected item,
            ' so the item "2 ..." gives checkno 2. Outside this mode checkno keeps the Integer
            ' default of 0.
            reportfilename = CStr(ComboBoxCheck.Items(ComboBoxCheck.SelectedIndex))
            checkno = CInt(reportfilename.Substring(0, 1))
        End If
        ' The file counts and lists used from here on are read from the shared arrays after this
        ' call.
        LoadFoldersAndFiles(TextBoxFolder.Text, RadioButtonFolder.Checked, checkno)

        '... kontrollerar mappar
        reportfilename = userSettings.GetString("Settings", "MaxFilesWarning", "100")
        ' The limit comes from the user settings and defaults to 100. With 150 files in total, 150
        ' > 100 asks OK/Cancel, and anything but OK aborts.
        j = CInt(reportfilename)
        If (FileListAll1.Length + FileListAll2.Length + FileListAll3.Length) > j Then
            If MsgBox("Antal filer som kommer att kontrolleras är " + CStr(FileListAll1.Length + FileListAll2.Length + FileListAll3.Length) +
                   ". Det ta kan ta lång tid och belasta datorn. Vill du fortsätta?", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
                ProgressBar1.Value = 0
                Return
            End If
        End If

        ' The folder-structure check runs only outside single-folder mode. It is added to the
        ' report before the file-name and content checks, which fixes their order in the HTML.
        If (iniFile.GetString("Checks", "Folders", "False") = "True") And (Not RadioButtonFolder.Checked) Then
            ' Stepping the bar and then lowering and raising its value makes it show the new
            ' position at once.
            ProgressBar1.PerformStep()
            ProgressBar1.Value = ProgressBar1.Value - 1
            ProgressBar1.Value = ProgressBar1.Value + 1

            ' kontrollerar så katalogstrukturen stämmer 
            ProgressBar1.PerformStep()
            ProgressBar1.Value = ProgressBar1.Value - 1
            ProgressBar1.Value = ProgressBar1.Value + 1
            htmlString = htmlString + "<H3><u>Kontroll av katalogstruktur:</u></H3>"

            folderfound = False
            ' The outcome is read from folderfound after the call. If no matching folder was
            ' found, the run aborts before any file checks.
            CheckFolders(TextBoxFolder.Text, folderfound)
            If Not folderfound Then
                MsgBox("Ingen katalog som matchar kravspecifikationen och toppkatalogen kunde hittas. Kontrollera att du har valt rätt toppkatalog/kravspecifikation. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                Return
            End If

            ProgressBar1.PerformStep()
            ProgressBar1.Value = ProgressBar1.Value - 1
            ProgressBar1.Value = ProgressBar1.Value + 1

            ' This one-second pause blocks the UI thread. Refresh and DoEvents then let the form
            ' repaint before the next phase.
            System.Threading.Thread.Sleep(1000)
            ProgressBar1.Refresh()
            Application.DoEvents()
        Else
            ' In single-folder mode the folder check is skipped, so a specification that disables
            ' both file checks leaves nothing to do and aborts here.
            If RadioButtonFolder.Checked AndAlso ((iniFile.GetString("Checks", "Files", "False") = "False") And (iniFile.GetString("Checks", "AutoCad", "False") = "False")) Then
                MsgBox("Enligt kravspecifikationen ska inte kontroll på filnamn eller filinnehåll utföras. Kontrollen avbryts.")
                Return
            End If
        End If

        If iniFile.GetString("Checks", "Files", "False") = "True" Then
            ' kontrollerar filnamn
            ProgressBar2.PerformStep()
            ProgressBar2.Value = ProgressBar2.Value - 1
            ProgressBar2.Value = ProgressBar2.Value + 1
            ' Zero files across all three lists aborts instead of producing an empty file-name
            ' section.
            If (FileListAll1.Length + FileListAll2.Length + FileListAll3.Length) = 0 Then
                MsgBox("Hittade ingen fil att kontrollera namn på. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
                Return
            End If
            htmlString = htmlString + "<H3><u>Kontroll av filnamn:</u></H3>"

            ' This is called with the same mode and check number as LoadFoldersAndFiles.
            CheckFiles(TextBoxFolder.Text, RadioButtonFolder.Checked, checkno)

            ProgressBar2.PerformStep()
            ProgressBar2.Value = ProgressBar2.Value - 1
            ProgressBar2.Value = ProgressBar2.Value + 1
            System.Threading.Thread.Sleep(1000)
            ProgressBar2.Refresh()
            Application.DoEvents()
        End If

        If iniFile.GetString("Checks", "AutoCad", "False") = "True" Then
            If (FileListAll1.Length + FileListAll2.Length + FileListAll3.Length) = 0 Then
                MsgBox("Hittade ingen fil att kontrollera innehåll på. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
                Return
            End If
            htmlString = htmlString + "<a name=""Kontroll""></a><H3><u>Kontroll av filinnehåll:</u></H3>"

            Try                             'skapar objekt
                ' The TeighaX host object is created just before CheckAutoCad. If it cannot be
                ' created, both bars are reset and the run ends.
                odaHost = New OdaHostAppClass
                odaApp = odaHost.Application
            Catch ex As Exception
                MsgBox("Kunde inte skapa objekt för kontroll av filinnehåll. Det kan krävas en ominstallation för att DWG-kontrollanten ska fungera. Kontrollen avbryts.")
                ProgressBar1.Value = 0
                ProgressBar2.Value = 0
                Exit Sub
            End Try

            CheckAutoCad()

            ' The host application is closed once CheckAutoCad has returned.
            odaApp.Quit() 'stäng instans av AutoCad

            htmlString = htmlString + "<table><th>Nr</th><th>Fil</th><th>Antal fel</th>"
            k = 0
            ' FileListErrors1 to 3 are read with the same index as FileListAll1 to 3, so each
            ' error array must be at least as long as its file list. Each file name also becomes a
            ' link fragment.
            For i = 0 To FileListAll1.Length - 1
                htmlString = htmlString + "<tr><td class=""mini"" align=middle>" + CStr(i + 1) + "<td class=""wide""><a href=""#" + FileListAll1(i) + """>" + FileListAll1(i) + "</a></td><td class=""narrow"" align=middle>" + CStr(FileListErrors1(i)) + "</td></tr>"
                ' Row numbers run on across the three lists. With 3 files in list 1, k ends at 3
                ' and list 2 starts at row 4. If list 1 is empty, k stays 0 and list 2 starts at
                ' row 1.
                k = i + 1
            Next
            For i = 0 To FileListAll2.Length - 1
                k = k + 1
                htmlString = htmlString + "<tr><td class=""mini"" align=middle>" + CStr(k) + "<td class=""wide""><a href=""#" + FileListAll2(i) + """>" + FileListAll2(i) + "</a></td><td class=""narrow"" align=middle>" + CStr(FileListErrors2(i)) + "</td></tr>"
            Next
            For i = 0 To FileListAll3.Length - 1
                k = k + 1
                htmlString = htmlString + "<tr><td class=""mini"" align=middle>" + CStr(k) + "<td class=""wide""><a href=""#" + FileListAll3(i) + """>" + FileListAll3(i) + "</a></td><td class=""narrow"" align=middle>" + CStr(FileListErrors3(i)) + "</td></tr>"
            Next

            htmlString = htmlString + "</table><br>"

            ' The per-file detail sections follow the summary table in list order 1, 2, 3.
            For i = 0 To ReportList1.Length - 1
                htmlString = htmlString + ReportList1(i)
            Next

            For i = 0 To ReportList2.Length - 1
                htmlString = htmlString + ReportList2(i)
            Next

            For i = 0 To ReportList3.Length - 1
                htmlString = htmlString + ReportList3(i)
            Next
            ProgressBar3.Value = 100
        End If

        htmlString = htmlString + "</BODY></HTML>"

        ' The wording depends on whether errors were found and on which checks are enabled. Folder
        ' and file counts appear together only when folders and at least one file check are
        ' enabled and single-folder mode is off.
        If noOfglobalErrors = 0 Then
            If (iniFile.GetString("Checks", "Folders", "False") = "True") And ((iniFile.GetString("Checks", "Files", "False") = "True") Or (iniFile.GetString("Checks", "AutoCad", "False") = "True")) Then
                If RadioButtonFolder.Checked Then
                    resultmessage = "Inga fel kunde hittas på totalt " + CStr(FileList1.Length + FileList2.Length + FileList3.Length) + " fil(er)."
                Else
                    resultmessage = "Inga fel kunde hittas på totalt " + CStr(FileList1.Length + FileList2.Length + FileList3.Length) + " fil(er) och " + CStr(DirListFromFilesystem.Length) + " katalog(er)."
                End If
            Else
                If (iniFile.GetString("Checks", "Folders", "False") <> "True") And ((iniFile.GetString("Checks", "Files", "False") = "True") Or (iniFile.GetString("Checks", "AutoCad", "False") = "True")) Then
                    resultmessage = "Inga fel kunde hittas på totalt " + CStr(FileList1.Length + FileList2.Length + FileList3.Length) + " fil(er)."
                ElseIf (iniFile.GetString("Checks", "Folders", "False") = "True") And (iniFile.GetString("Checks", "Files", "False") <> "True") And (iniFile.GetString("Checks", "AutoCad", "False") <> "True") Then
                    resultmessage = "Inga fel kunde hittas på totalt " + CStr(DirListFromFilesystem.Length) + " katalog(er)."
                Else
                    ' If no check is enabled, the built report is dropped and nothing is shown.
                    MsgBox("Enligt kravspecifikationen ska ingen kontroll utföras. Kontrollen avbryts.")
                    Return
                End If
            End If
        Else
            If (iniFile.GetString("Checks", "Folders", "False") = "True") And ((iniFile.GetString("Checks", "Files", "False") = "True") Or (iniFile.GetString("Checks", "AutoCad", "False") = "True")) Then
                If RadioButtonFolder.Checked Then
                    resultmessage = CStr(noOfglobalErrors) + " fel kunde hittas på totalt " + CStr(FileList1.Length + FileList2.Length + FileList3.Length) + " fil(er)."
                Else
                    resultmessage = CStr(noOfglobalErrors) + " fel kunde hittas på totalt " + CStr(FileList1.Length + FileList2.Length + FileList3.Length) + " fil(er) och " + CStr(DirListFromFilesystem.Length) + " katalog(er)."
                End If
            Else
                If (iniFile.GetString("Checks", "Folders", "False") <> "True") And ((iniFile.GetString("Checks", "Files", "False") = "True") Or (iniFile.GetString("Checks", "AutoCad", "False") = "True")) Then
                    resultmessage = CStr(noOfglobalErrors) + " fel kunde hittas på totalt " + CStr(FileList1.Length + FileList2.Length + FileList3.Length) + " fil(er)."
                ElseIf (iniFile.GetString("Checks", "Folders", "False") = "True") And (iniFile.GetString("Checks", "Files", "False") <> "True") And (iniFile.GetString("Checks", "AutoCad", "False") <> "True") Then
                    resultmessage = CStr(noOfglobalErrors) + " fel kunde hittas på totalt " + CStr(DirListFromFilesystem.Length) + " katalog(er)."
                Else
                    MsgBox("Enligt kravspecifikationen ska ingen kontroll utföras. Kontrollen avbryts.")
                    Return
                End If
            End If
        End If

        FormReport.LabelResult.Text = resultmessage
        FormReport.ShowDialog()
        ' Cancel discards the report. OK saves it under a timestamp name in the configured folder,
        ' or in c:\temp\ when none is set. Any other result asks for a path with SaveFileDialog2.
        If FormReport.DialogResult <> DialogResult.Cancel Then
            If FormReport.DialogResult = DialogResult.OK Then
                reportdirectory = userSettings.GetString("Settings", "ReportFolder", "")
                If reportdirectory = "" Then
                    reportdirectory = "c:\temp\"
                End If

                reportstamp = Now
                ' "HH" is the 24-hour clock, so 02:05:09 and 14:05:09 on the same day give
                ' "…-020509.html" and "…-140509.html".
                reportfilename = reportdirectory + Format(reportstamp, "yyMMdd-HHmmss") + ".html"
            Else
                If SaveFileDialog2.ShowDialog() = DialogResult.OK Then
                    reportdirectory = GetDirFromPath(SaveFileDialog2.FileName)
                    reportfilename = SaveFileDialog2.FileName
                Else
                    ' Cancelling the save dialog leaves without writing anything.
                    Exit Sub
                End If
            End If

            ' VB's MkDir raises an error for an existing directory, so it is only called when the
            ' directory is missing.
            If Not System.IO.Directory.Exists(reportdirectory) Then
                MkDir(reportdirectory)
            End If

            ' A trailing backslash is ensured so that the image file names below can be appended
            ' directly.
            If reportdirectory.Substring(reportdirectory.Length - 1) <> "\" Then
                reportdirectory = reportdirectory + "\"
            End If

            ' Each image is copied from the program folder only when it is missing, so images
            ' already in the report folder are never overwritten.
            If Dir(reportdirectory + "ok.gif", FileAttribute.Normal) = "" Then
                FileCopy(GetDirFromPath(Application.ExecutablePath) + "ok.gif", reportdirectory + "ok.gif")
            End If
            If Dir(reportdirectory + "cancel.gif", FileAttribute.Normal) = "" Then
                FileCopy(GetDirFromPath(Application.ExecutablePath) + "cancel.gif", reportdirectory + "cancel.gif")
            End If
            If Dir(reportdirectory + "upArrow.gif", FileAttribute.Normal) = "" Then
                FileCopy(GetDirFromPath(Application.ExecutablePath) + "upArrow.gif", reportdirectory + "upArrow.gif")
            End If

            reportstamp = Now

            ' FileMode.Create replaces any existing file with the same name.
            Dim fs As New System.IO.FileStream(reportfilename, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)

            sw.WriteLine(htmlString)
            sw.Close()
            fs.Close()

            ' The saved report is passed to Process.Start so it opens straight away.
            Process.Start(reportfilename)
        End If
    End Sub

End Class
