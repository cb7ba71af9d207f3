' Handles the main form's startup, shutdown and button events, and loads the lists that a check
' works on. On load, per-user settings are read from Settings.ini under the application-data
' folder to fill the folder, specification and project boxes and the options that appear only when
' the Show key is set; on close the same keys are written back. Picking a specification or
' switching to folder mode rebuilds the check selector from the specification's F1 to F3 keys, and
' a button runs a whole file through CryptLine into a new file. For a check, LoadFoldersAndFiles
' turns the listing files named by the F keys into folder lists joined to the chosen top folder.
' LoadFilelist then fills, per list, parallel arrays of DWG names, full paths, error counts and
' report texts.
Imports System.IO
Imports System.Text

Partial Public Class FormMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the file that FormMain_FormClosed writes; flags are stored as the text "True" or
    ''' "False", and a missing key counts as "False" or empty. The Show key is only read, never
    ''' written back, so these controls appear only when it has been set by hand.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim iniFile As IniFile

        ' Dir returns "" when the folder is missing, so the settings folder is created on first
        ' start, before IniFile is pointed at a file inside it.
        If Dir(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DWG-kontrollanten", FileAttribute.Directory) = "" Then
            MkDir(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DWG-kontrollanten")
        End If

        iniFile = New IniFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DWG-kontrollanten\Settings.ini", False)

        ' The crypt, XRef and only-errors controls all follow the Show flag; their saved states
        ' are loaded only when shown, so hidden options stay unchecked.
        CheckBoxCrypt.Visible = (iniFile.GetString("Settings", "Show", "False") = "True")
        ButtonCrypt.Visible = CheckBoxCrypt.Visible

        CheckBoxXRef.Visible = CheckBoxCrypt.Visible

        If CheckBoxCrypt.Visible Then
            CheckBoxCrypt.Checked = (iniFile.GetString("Settings", "Crypt", "False") = "True")
        End If

        If CheckBoxXRef.Visible Then
            CheckBoxXRef.Checked = (iniFile.GetString("Settings", "XRef", "False") = "True")
        End If

        TextBoxFolder.Text = iniFile.GetString("Settings", "Folder", "")
        ' The specification path and the crypt box are set before folder mode is restored, because
        ' RadioButtonFolder_CheckedChanged opens TextBoxIni.Text and takes its second IniFile
        ' argument from CheckBoxCrypt.
        TextBoxIni.Text = iniFile.GetString("Settings", "Inifile", "")
        TextBoxProject.Text = iniFile.GetString("Settings", "Project", "")
        RadioButtonFolder.Checked = (iniFile.GetString("Settings", "JustFolder", "False") = "True")

        ' Refills the check selector from the specification so that a restored folder mode starts
        ' with its F entries to pick from.
        If RadioButtonFolder.Checked Then
            RadioButtonFolder_CheckedChanged(RadioButtonFolder, New System.EventArgs)
        End If

        CheckBoxOnlyErrors.Visible = (iniFile.GetString("Settings", "Show", "False") = "True")  'igen för programmeraren
        If CheckBoxOnlyErrors.Visible Then
            CheckBoxOnlyErrors.Checked = (iniFile.GetString("Settings", "OnlyErrors", "False") = "True")
        End If

        EnableControls()
        ' Sizes the form to end 80 pixels below the top of the close button.
        Me.Height = ButtonClose.Top + 80

    End Sub

    ''' <summary>
    ''' Saves the boxes and options for the next FormMain_Load; an option whose control is hidden is
    ''' not written, so its stored value stays as it was.
    ''' </summary>
    Private Sub FormMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim iniFile As IniFile

        iniFile = New IniFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DWG-kontrollanten\Settings.ini", False)

        iniFile.WriteString("Settings", "Folder", TextBoxFolder.Text)
        iniFile.WriteString("Settings", "Inifile", TextBoxIni.Text)
        iniFile.WriteString("Settings", "Project", TextBoxProject.Text)

        If RadioButtonFolder.Checked Then
            iniFile.WriteString("Settings", "JustFolder", "True")
        Else
            iniFile.WriteString("Settings", "JustFolder", "False")
        End If

        If CheckBoxOnlyErrors.Visible Then
            If CheckBoxOnlyErrors.Checked Then
                iniFile.WriteString("Settings", "OnlyErrors", "True")
            Else
                iniFile.WriteString("Settings", "OnlyErrors", "False")
            End If
        End If

        If CheckBoxCrypt.Visible Then
            If CheckBoxCrypt.Checked Then
                iniFile.WriteString("Settings", "Crypt", "True")
            Else
                iniFile.WriteString("Settings", "Crypt", "False")
            End If
        End If

        If CheckBoxXRef.Visible Then
            If CheckBoxXRef.Checked Then
                iniFile.WriteString("Settings", "XRef", "True")
            Else
                iniFile.WriteString("Settings", "XRef", "False")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick the top folder to check, starting in the current one when the box is not
    ''' empty.
    ''' </summary>
    Private Sub ButtonFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFolder.Click

        If TextBoxFolder.Text <> "" Then
            FolderBrowserDialog1.SelectedPath = TextBoxFolder.Text
        End If
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' A trailing separator is cut off, so "D:\" becomes "D:" and the folder text never
            ' ends in one; LoadDirlist joins this text directly in front of each listing line.
            If FolderBrowserDialog1.SelectedPath.LastIndexOf("\") = FolderBrowserDialog1.SelectedPath.Length - 1 Then
                TextBoxFolder.Text = FolderBrowserDialog1.SelectedPath.Substring(0, (FolderBrowserDialog1.SelectedPath.Length - 1))
            Else
                TextBoxFolder.Text = FolderBrowserDialog1.SelectedPath
            End If
        End If

    End Sub

    Private Sub ButtonIni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonIni.Click

        ' Opens the file dialog in the folder of the current specification; GetDirFromPath gives
        ' "" for a bare file name.
        If TextBoxIni.Text <> "" Then
            OpenFileDialog1.InitialDirectory = GetDirFromPath(TextBoxIni.Text)
        End If
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBoxIni.Text = OpenFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Converts a chosen file line by line into a new file; an existing target is refused before
    ''' any stream is opened, so nothing is overwritten.
    ''' </summary>
    Private Sub ButtonCrypt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCrypt.Click

        Dim inStreamReader As StreamReader
        Dim outStreamWriter As StreamWriter

        Dim sIn As String

        If OpenFileDialog2.ShowDialog() = Windows.Forms.DialogResult.OK Then

            SaveFileDialog1.InitialDirectory = OpenFileDialog2.InitialDirectory
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                If Dir(SaveFileDialog1.FileName) <> "" Then
                    MsgBox("Filen " + SaveFileDialog1.FileName + " existerar. Du måste ange en ny fil.")
                    Exit Sub
                End If

                ' Reader and writer both use the system default code page, so input and output
                ' text share one encoding.
                inStreamReader = New StreamReader(OpenFileDialog2.FileName, System.Text.Encoding.Default)
                outStreamWriter = New StreamWriter(SaveFileDialog1.FileName, False, System.Text.Encoding.Default)

                sIn = inStreamReader.ReadLine()
                Do While Not sIn Is Nothing
                    outStreamWriter.WriteLine(CryptLine(sIn))
                    sIn = inStreamReader.ReadLine()
                Loop
                inStreamReader.Close()
                outStreamWriter.Close()

                MsgBox("Kryptering/Dekryptering till fil " + SaveFileDialog1.FileName + " är klar!")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Converts one line of a specification; the conversion is its own inverse, so IniFile reads
    ''' an encrypted specification through it too.
    ''' </summary>
    Friend Shared Function CryptLine(ByVal sIn As String) As String

        ' "License=" is eight characters, so Substring(8) is the rest of the line after the key,
        ' starting with the two marker characters. A plain key with that value gets only the key
        ' converted and the value copied unchanged; a line starting with the other literal key
        ' gets the plain "License=" back, value unchanged. Every other line goes whole through
        ' SimpleCrypt.
        If InStr(sIn, "License=ñð") = 1 Then
            Return SimpleCrypt("License=") + sIn.Substring(8)
        ElseIf InStr(sIn, "Ìéãåîóå=ñð") = 1 Then
            Return "License=" + sIn.Substring(8)
        Else
            Return SimpleCrypt(sIn)
        End If

    End Function

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click

        Me.Close()

    End Sub

    Private Sub ButtonAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAbout.Click

        FormAbout.ShowDialog()

    End Sub

    Private Sub TextBoxFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFolder.TextChanged

        EnableControls()

    End Sub

    Private Sub TextBoxIni_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxIni.TextChanged

        EnableControls()

        ' The selector is rebuilt only in folder mode and only once the path names an existing
        ' file, since Dir returns "" otherwise; a path still being typed is skipped.
        If RadioButtonFolder.Checked AndAlso TextBoxIni.Text <> "" Then
            If Dir(TextBoxIni.Text) <> "" Then
                RadioButtonFolder_CheckedChanged(RadioButtonFolder, New System.EventArgs)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs from the radio button's own event and from the explicit calls in FormMain_Load and
    ''' TextBoxIni_TextChanged.
    ''' </summary>
    Private Sub RadioButtonFolder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonFolder.CheckedChanged

        ' isNotCrypt is True only when the crypt box is shown and unchecked, so with the box
        ' hidden the specification is always opened with True as the second IniFile argument.
        isNotCrypt = (CheckBoxCrypt.Visible And Not CheckBoxCrypt.Checked)

        Dim iniFile As IniFile
        Dim i As Integer

        iniFile = New IniFile(TextBoxIni.Text, Not isNotCrypt)

        If RadioButtonFolder.Checked Then

            ' Lists at most three checks, one per F1 to F3 key that has a value; an item reads "2
            ' Walls" when F2.Name is "Walls" and "2 F2" when it has none, so each item starts with
            ' its check number.
            ComboBoxCheck.Items.Clear()
            For i = 1 To 3
                If iniFile.GetString("Folders", "F" & i, "") <> "" Then
                    If iniFile.GetString("Folders", "F" & i & ".Name", "") <> "" Then
                        ComboBoxCheck.Items.Add(i & " " & iniFile.GetString("Folders", "F" & i & ".Name", ""))
                    Else
                        ComboBoxCheck.Items.Add(i & " F" & i)
                    End If
                End If
            Next
            ComboBoxCheck.Visible = True
            ' The first item is selected when any exist; with none the combo is shown empty.
            If ComboBoxCheck.Items.Count > 0 Then
                ComboBoxCheck.SelectedIndex = 0
            End If

        Else

            ComboBoxCheck.Items.Clear()
            ComboBoxCheck.Visible = False

        End If

    End Sub

#Region "Start knapp"

    ''' <summary>
    ''' Start needs both a specification and a top folder; the project box does not count.
    ''' </summary>
    Private Sub EnableControls()

        ButtonStart.Enabled = TextBoxIni.Text <> "" And TextBoxFolder.Text <> ""

    End Sub

    ''' <summary>
    ''' DirSearch adds the subfolders of topDir to DirListFromFilesystem before CompareDirlists runs
    ''' on that list, so the order of these calls matters.
    ''' </summary>
    Private Sub CheckFolders(ByVal topDir As String, ByRef FoldersMatching As Boolean)

        DirSearch(topDir)   'bygg sökvägar till filer i filsystemet
        ProgressBar1.PerformStep()          'ökar energin med 1, tvingar redraw bli gjord igen av progress bar
        ProgressBar1.Value = ProgressBar1.Value - 1
        ProgressBar1.Value = ProgressBar1.Value + 1
        CompareDirlists(FoldersMatching)    'kontrollera mappstrukturer

    End Sub

    ''' <summary>
    ''' Advances the file progress bar once before and once after CheckFilenames.
    ''' </summary>
    Private Sub CheckFiles(ByVal topDir As String, ByVal justFolder As Boolean, ByVal checkno As Integer)

        ProgressBar2.PerformStep()          'ökar energin med 1, tvingar redraw bli gjord igen av progress bar
        ProgressBar2.Value = ProgressBar2.Value - 1
        ProgressBar2.Value = ProgressBar2.Value + 1

        CheckFilenames(topDir, justFolder, checkno)

        ProgressBar2.PerformStep()          'ökar energin med 1, tvingar redraw bli gjord igen av progress bar
        ProgressBar2.Value = ProgressBar2.Value - 1
        ProgressBar2.Value = ProgressBar2.Value + 1

        ' iniFile here is the form's field, not the locals of the same name in the handlers above;
        ' the double-file check runs only when Files.Doubles is "True" and never in folder mode.
        If iniFile.GetString("Files", "Files.Doubles", "False") = "True" And Not justFolder Then
            'kontrollera dubbletter i de filer som finns i ini-filerna
            CheckFileDoubles()
        End If

    End Sub
#End Region

#Region "Subnivå 1"

    Private Function GetDirFromPath(ByVal path As String) As String

        Try
            ' Keeps the trailing separator: "C:\P\a.ini" gives "C:\P\". A path without a separator
            ' gives "".
            GetDirFromPath = path.Substring(0, path.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        Catch ex As Exception
            GetDirFromPath = ""
        End Try

    End Function

    Private Function GetFileFromPath(ByVal path As String) As String

        Dim i As Integer, s As String
        Try
            i = path.LastIndexOf(IO.Path.DirectorySeparatorChar)
            ' Throws when there is no separator, which makes the result "". For example
            ' "C:\P\a.dwg" gives "a.dwg".
            s = path.Substring(0, i)
            GetFileFromPath = path.Substring(i + 1, path.Length - i - 1)
        Catch ex As Exception
            GetFileFromPath = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the text after the last dot: "a.b.dwg" gives "dwg". Without a dot, LastIndexOf gives
    ''' -1 and Substring(0, -1) throws, so the result is "".
    ''' </summary>
    Private Function GetExtFromPath(ByVal path As String) As String
        Dim i As Integer, s As String
        Try
            i = path.LastIndexOf(".")
            s = path.Substring(0, i)
            GetExtFromPath = path.Substring(i + 1, path.Length - i - 1)
        Catch ex As Exception
            GetExtFromPath = ""
        End Try

    End Function

    '***********************************************************************************************
    'DirSearch anropar sig rekursivt för att skapa en komplett lista av undermappar i en viss mapp
    'sDir = filsystemmapp som skall kontrolleras

    Private Sub DirSearch(ByVal sDir As String)

        ' Each level has its own Try, so a folder that cannot be listed ends only its own loop
        ' while its parent goes on with the next sibling; errors are not reported. The array must
        ' already exist, possibly empty, because its Length is read to grow it by one.
        Try
            For Each d As String In System.IO.Directory.GetDirectories(sDir)
                ReDim Preserve DirListFromFilesystem(DirListFromFilesystem.Length)
                ' Each entry ends with a separator, in depth-first order.
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = d & IO.Path.DirectorySeparatorChar
                DirSearch(d)
            Next
        Catch excpt As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Appends the full path of each file below sDir whose extension is DWG in any letter case;
    ''' files of a folder come before those of its subfolders, and a folder that fails is skipped as
    ''' in DirSearch.
    ''' </summary>
    Private Sub FileSearch(ByVal sDir As String)

        Dim f As String

        Try
            For Each f In System.IO.Directory.GetFiles(sDir)
                If UCase(GetExtFromPath(f)) = "DWG" Then
                    ReDim Preserve FileListFromFilesystem(FileListFromFilesystem.Length)
                    FileListFromFilesystem(FileListFromFilesystem.Length - 1) = f
                End If
            Next
            For Each d As String In System.IO.Directory.GetDirectories(sDir)
                FileSearch(d)
            Next
        Catch excpt As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Only files directly in each listed folder are taken, since each DirList entry is already its
    ''' own folder. For each DWG the four arrays of that list grow together, so index k names the
    ''' same drawing in FileList (bare name), FileListAll (full path), FileListErrors (count
    ''' starting at 0) and ReportList (report starting empty). An unreadable folder is skipped; an
    ''' iList outside 1 to 3 adds nothing.
    ''' </summary>
    Private Sub LoadFilelist(ByVal iList As Integer)

        Dim iFolder As Integer

        If iList = 1 Then
            For iFolder = 0 To DirList1.Length - 1
                Try
                    For Each f As String In System.IO.Directory.GetFiles(DirList1(iFolder))
                        If UCase(GetExtFromPath(f)) = "DWG" Then
                            ReDim Preserve FileList1(FileList1.Length)
                            FileList1(FileList1.Length - 1) = GetFileFromPath(f)
                            ReDim Preserve FileListAll1(FileListAll1.Length)
                            FileListAll1(FileListAll1.Length - 1) = f
                            ReDim Preserve FileListErrors1(FileListErrors1.Length)
                            FileListErrors1(FileListErrors1.Length - 1) = 0
                            ReDim Preserve ReportList1(ReportList1.Length)
                            ReportList1(ReportList1.Length - 1) = ""
                        End If
                    Next
                Catch excpt As System.Exception
                End Try
            Next
        End If

        If iList = 2 Then
            For iFolder = 0 To DirList2.Length - 1
                Try
                    For Each f As String In System.IO.Directory.GetFiles(DirList2(iFolder))
                        If UCase(GetExtFromPath(f)) = "DWG" Then
                            ReDim Preserve FileList2(FileList2.Length)
                            FileList2(FileList2.Length - 1) = GetFileFromPath(f)
                            ReDim Preserve FileListAll2(FileListAll2.Length)
                            FileListAll2(FileListAll2.Length - 1) = f
                            ReDim Preserve FileListErrors2(FileListErrors2.Length)
                            FileListErrors2(FileListErrors2.Length - 1) = 0
                            ReDim Preserve ReportList2(ReportList2.Length)
                            ReportList2(ReportList2.Length - 1) = ""
                        End If
                    Next
                Catch excpt As System.Exception
                End Try
            Next
        End If

        If iList = 3 Then
            For iFolder = 0 To DirList3.Length - 1
                Try
                    For Each f As String In System.IO.Directory.GetFiles(DirList3(iFolder))
                        If UCase(GetExtFromPath(f)) = "DWG" Then
                            ReDim Preserve FileList3(FileList3.Length)
                            FileList3(FileList3.Length - 1) = GetFileFromPath(f)
                            ReDim Preserve FileListAll3(FileListAll3.Length)
                            FileListAll3(FileListAll3.Length - 1) = f
                            ReDim Preserve FileListErrors3(FileListErrors3.Length)
                            FileListErrors3(FileListErrors3.Length - 1) = 0
                            ReDim Preserve ReportList3(ReportList3.Length)
                            ReportList3(ReportList3.Length - 1) = ""
                        End If
                    Next
                Catch excpt As System.Exception
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Each line of the listing file becomes a folder path by putting topDir in front of it, so the
    ''' lines are relative to the chosen top folder; an empty line gives topDir itself. The file is
    ''' read as plain text in the default code page, not through CryptLine.
    ''' </summary>
    Private Sub LoadDirlist(ByVal FileName As String, ByVal i As Integer, ByVal topDir As String)

        Dim inStreamReader As StreamReader
        Dim s As String

        inStreamReader = New StreamReader(FileName, System.Text.Encoding.Default)

        If i = 1 Then
            s = inStreamReader.ReadLine
            While Not s Is Nothing
                ReDim Preserve DirList1(DirList1.Length)
                DirList1(DirList1.Length - 1) = topDir & s
                s = inStreamReader.ReadLine
            End While
            inStreamReader.Close()
        End If

        If i = 2 Then
            s = inStreamReader.ReadLine
            While Not s Is Nothing
                ReDim Preserve DirList2(DirList2.Length)
                DirList2(DirList2.Length - 1) = topDir & s
                s = inStreamReader.ReadLine
            End While
            inStreamReader.Close()
        End If

        If i = 3 Then
            s = inStreamReader.ReadLine
            While Not s Is Nothing
                ReDim Preserve DirList3(DirList3.Length)
                DirList3(DirList3.Length - 1) = topDir & s
                s = inStreamReader.ReadLine
            End While
            inStreamReader.Close()
        End If

    End Sub

    ''' <summary>
    ''' Fills the folder and file lists for a check, either from the specification's listing files
    ''' or, in folder mode, from the top folder alone.
    ''' </summary>
    Private Sub LoadFoldersAndFiles(ByVal topDir As String, ByVal justFolder As Boolean, ByVal checkno As Integer)

        Dim s As String
        Dim i As Integer

        If Not justFolder Then

            i = 1
            While i < 4

                ' Each F key holds a file name relative to the specification's folder: with
                ' specification "C:\P\spec.ini" and F2 "dirs.txt", the listing read is
                ' "C:\P\dirs.txt". Empty keys are skipped, so their lists stay as they were.
                s = iniFile.GetString("Folders", "F" & i, "")
                If s <> "" Then
                    s = GetDirFromPath(TextBoxIni.Text) & s
                    LoadDirlist(s, i, topDir)
                    LoadFilelist(i)
                End If

                i = i + 1

            End While

        Else

            If checkno = 1 Then
                ' ReDim Preserve to (0) leaves exactly one element, so the chosen list and
                ' DirListFromFilesystem both become just topDir, and LoadFilelist then takes only
                ' the DWG files directly inside it.
                ReDim Preserve DirList1(0)
                DirList1(DirList1.Length - 1) = topDir
                ReDim Preserve DirListFromFilesystem(0)
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = topDir
            ElseIf checkno = 2 Then
                ReDim Preserve DirList2(0)
                DirList2(DirList2.Length - 1) = topDir
                ReDim Preserve DirListFromFilesystem(0)
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = topDir
            ElseIf checkno = 3 Then
                ReDim Preserve DirList3(0)
                DirList3(DirList3.Length - 1) = topDir
                ReDim Preserve DirListFromFilesystem(0)
                DirListFromFilesystem(DirListFromFilesystem.Length - 1) = topDir
            End If
            If checkno >= 1 And checkno < 4 Then
                LoadFilelist(checkno)
            End If

        End If

    End Sub

    ''' <summary>
    ''' For each list 1 to 3 whose AutoCad.Layers.Allowed.F key is "True", reads the allowed-layer
    ''' file named by key File in the section of that name, relative to the specification's folder.
    ''' </summary>
    Private Sub LoadLayersFromFile()

        Dim i As Integer
        Dim s As String
        Dim inStreamReader As StreamReader
        Dim iPos As Integer

        'Hantering layer

        For i = 1 To 3
            If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Allowed.F" & i, "False") = "True" Then
                s = iniFile.GetString("AutoCad.Layers.Allowed.F" & i, "File", "")
                If s <> "" Then
                    s = GetDirFromPath(TextBoxIni.Text) & s
                    inStreamReader = New StreamReader(s, System.Text.Encoding.Default)
                    s = inStreamReader.ReadLine
                    While Not s Is Nothing
                        ' Blank lines and lines reading "///" are skipped; otherwise the text
                        ' before the first "|" is kept, so "WALL|red" gives "WALL" because InStr
                        ' is 1-based and iPos - 1 is the length before the bar. Names are not
                        ' trimmed, and a line starting with "|" adds an empty name.
                        If Trim(s) <> "" And Trim(s) <> "///" Then
                            iPos = InStr(s, "|")
                            If iPos > 0 Then
                                s = s.Substring(0, iPos - 1)
                            End If
                            If i = 1 Then
                                ReDim Preserve LayerList1(LayerList1.Length)
                                LayerList1(LayerList1.Length - 1) = s
                            ElseIf i = 2 Then
                                ReDim Preserve LayerList2(LayerList2.Length)
                                LayerList2(LayerList2.Length - 1) = s
                            ElseIf i = 3 Then
                                ReDim Preserve LayerList3(LayerList3.Length)
                                LayerList3(LayerList3.Length - 1) = s
                            End If
                        End If
                        s = inStreamReader.ReadLine
                    End While
                    inStreamReader.Close()
                End If
            End If
        Next

    End Sub

#End Region

End Class
