''' <summary>
''' The main window: start, close, choosing inputs, single-folder mode, About and the checks made
''' before a run.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Runs once with Show False and once with True. The folder, specification, project and
    ''' single-folder choice are restored either way, but the three check boxes and ButtonCrypt are
    ''' visible only when Show is True. The check boxes also keep their saved True values only then.
    ''' </summary>
    <Fact>
    Public Sub StartRestoresSettingsAndShowsHiddenOptionsOnlyWithShow()
        For Each show As Boolean In {False, True}
            Using d As New Driver
                ' The settings file goes under the folder that the Driver constructor set as
                ' XDG_CONFIG_HOME, so it is in place before Show loads the form.
                d.Write("DWG-kontrollanten/Settings.ini", "[Settings]", "Folder=/p/top", "Inifile=/p/spec.ini", "project=Hus A",
                        "JustFolder=True", "Show=" & show, "Crypt=True", "XRef=True", "OnlyErrors=True")
                d.Form.Show()
                Assert.Equal("/p/top", d.Control(Of TextBox)("TextBoxFolder").Text)
                Assert.Equal("/p/spec.ini", d.Control(Of TextBox)("TextBoxIni").Text)
                Assert.Equal("Hus A", d.Control(Of TextBox)("TextBoxProject").Text)
                Assert.True(d.Control(Of RadioButton)("RadioButtonFolder").Checked)
                For Each name As String In {"CheckBoxCrypt", "CheckBoxXRef", "CheckBoxOnlyErrors"}
                    Assert.Equal(show, d.Control(Of CheckBox)(name).Visible)
                    Assert.Equal(show, d.Control(Of CheckBox)(name).Checked)
                Next
                Assert.Equal(show, d.Control(Of Button)("ButtonCrypt").Visible)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Inifile comes back as an empty string because TextBoxIni is never filled. Crypt and
    ''' JustFolder come back False because they are left untouched. MaxFilesWarning=5 has no control
    ''' here, so it is carried over from the file read at start.
    ''' </summary>
    <Fact>
    Public Sub CloseSavesSettings()
        Using d As New Driver
            d.Write("DWG-kontrollanten/Settings.ini", "[Settings]", "Show=True", "MaxFilesWarning=5")
            d.Form.Show()
            d.Control(Of TextBox)("TextBoxFolder").Text = "/p/top"
            d.Control(Of TextBox)("TextBoxProject").Text = "Hus B"
            d.Control(Of CheckBox)("CheckBoxXRef").Checked = True
            ' PerformClick needs a shown, enabled button, which is why Form.Show comes first.
            d.Control(Of Button)("ButtonClose").PerformClick()
            Dim settings As New DWG_kontrollanten.IniFile(d.SettingsFile, False)
            Assert.Equal("/p/top", settings.GetString("Settings", "Folder", Nothing))
            Assert.Equal("", settings.GetString("Settings", "Inifile", Nothing))
            Assert.Equal("Hus B", settings.GetString("Settings", "Project", Nothing))
            Assert.Equal("False", settings.GetString("Settings", "JustFolder", Nothing))
            Assert.Equal("True", settings.GetString("Settings", "XRef", Nothing))
            Assert.Equal("False", settings.GetString("Settings", "Crypt", Nothing))
            Assert.Equal("5", settings.GetString("Settings", "MaxFilesWarning", Nothing))
        End Using
    End Sub

    ''' <summary>
    ''' Neither path exists on disk, so text in both boxes is enough to enable Start.
    ''' </summary>
    <Fact>
    Public Sub StartIsEnabledOnceFolderAndSpecificationAreSet()
        Using d As New Driver
            d.Form.Show()
            Dim start As Button = d.Control(Of Button)("ButtonStart")
            Assert.False(start.Enabled)
            d.Control(Of TextBox)("TextBoxFolder").Text = "/p/top"
            Assert.False(start.Enabled)
            d.Control(Of TextBox)("TextBoxIni").Text = "/p/spec.ini"
            Assert.True(start.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' A plain specification with the crypt option shown and unchecked, and the same one encrypted
    ''' line by line as ButtonCrypt_Click does, with the options hidden.
    ''' </summary>
    <Fact>
    Public Sub SingleFolderModeListsTheFolderLists()
        ' F1 has a display name and F3 has none, so the combo shows the name for list 1 and the
        ' key for list 3. List 2 is absent and gives no entry.
        Dim spec() As String = {"[Folders]", "F1=f1.txt", "F1.Name=Ritningar", "F3=f3.txt"}
        For Each crypted As Boolean In {False, True}
            Using d As New Driver
                ' Show is the opposite of crypted, giving the two cases the summary describes.
                d.Write("DWG-kontrollanten/Settings.ini", "[Settings]", "Show=" & Not crypted)
                d.Form.Show()
                Dim file As String = d.Write("spec.ini")
                ' CryptLine is reached through Driver.Invoke, whose flags include Static.
                ' Encoding.Default is used for both writing and reading the file back.
                IO.File.WriteAllLines(file, spec.Select(Function(line) If(crypted, CStr(d.Invoke("CryptLine", line)), line)), Text.Encoding.Default)
                ' Proves the display name no longer appears in plain text, so the combo entry must
                ' come from decrypting.
                If crypted Then Assert.DoesNotContain("Ritningar", IO.File.ReadAllText(file, Text.Encoding.Default))
                d.Control(Of TextBox)("TextBoxIni").Text = file
                d.Control(Of RadioButton)("RadioButtonFolder").Checked = True
                Dim combo As ComboBox = d.Control(Of ComboBox)("ComboBoxCheck")
                Assert.Equal({"1 Ritningar", "3 F3"}, combo.Items.Cast(Of String)())
                Assert.True(combo.Visible)
                ' Going back to RadioButtonIni must clear the list built for single-folder mode.
                d.Control(Of RadioButton)("RadioButtonIni").Checked = True
                Assert.Empty(combo.Items)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersion()
        Using d As New Driver
            d.Form.Show()
            ' WithDialogs closes the About box from its timer and returns the box's title and
            ' control texts, which hold both checked strings.
            Dim shown As String = d.WithDialogs(Sub() d.Control(Of Button)("ButtonAbout").PerformClick())
            Assert.Contains("DWG-kontrollanten", shown)
            Assert.Contains("Version " & GetType(DWG_kontrollanten.FormMain).Assembly.GetName().Version.ToString(), shown)
        End Using
    End Sub

    ''' <summary>
    ''' Each input that ButtonStart_Click validates, in its order, stops the run with its message
    ''' before the report is begun; the licence value is one of them.
    ''' </summary>
    <Fact>
    Public Sub StartStopsAtEachInvalidInput()
        ' One form serves all six cases; each ExpectStop rewrites spec.ini and the folder box
        ' before clicking Start.
        Using d As New Driver
            d.Write("DWG-kontrollanten/Settings.ini", "[Settings]", "Show=True")
            d.Form.Show()
            Dim top As String = Path.Combine(d.Folder, "top")
            Directory.CreateDirectory(top)
            ' With no spec lines, ExpectStop points at none.ini, which is never written.
            ExpectStop(d, top, "Hittar inte kravspecifikationen")
            ExpectStop(d, Path.Combine(d.Folder, "none"), "Hittar inte katalog", "[Checks]")
            ' f1.txt is never written; the message shows it under the specification's folder.
            ExpectStop(d, top, "Hittar inte kataloglista " & Path.Combine(d.Folder, "f1.txt"), "[Folders]", "F1=f1.txt")
            ExpectStop(d, top, "Hittar inte lagerlista " & Path.Combine(d.Folder, "layers.txt"), "[Checks]", "AutoCad=True", "[AutoCad]",
                       "AutoCad.Layers=True", "[AutoCad.Layers]", "AutoCad.Layers.Allowed.F1=True", "[AutoCad.Layers.Allowed.F1]", "File=layers.txt")
            ' A [Report] section with a label but no License stops the run.
            ExpectStop(d, top, "saknar företagsspecifik inställning", "[Report]", "Label=Beställare")
            ' This License value is one that the check rejects.
            ExpectStop(d, top, "felaktig företagsspecifik inställning", "[Report]", "License=ñð34ng")
        End Using
    End Sub

    ''' <summary>
    ''' FormReport shows the result and gives the three answers that ButtonStart_Click reads: OK
    ''' saves under an automatic name, another result asks for a name, Cancel saves nothing.
    ''' </summary>
    <Fact>
    Public Sub ReportDialogGivesTheThreeAnswers()
        ' Each anonymous object pairs a dialog button with the DialogResult that ShowDialog should
        ' return.
        For Each answer In {New With {.Button = "ButtonSave", .Result = DialogResult.OK},
                            New With {.Button = "ButtonSaveAs", .Result = DialogResult.Yes},
                            New With {.Button = "ButtonCancel", .Result = DialogResult.Cancel}}
            Using report As New DWG_kontrollanten.FormReport
                Dim controls = GetType(DWG_kontrollanten.FormReport)
                Dim shown As String = ""
                CType(controls.GetProperty("LabelResult", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(report), Label).Text = "2 fel"
                ' ShowDialog blocks this thread, so the click comes from a timer on the dialog's
                ' message loop. The timer stops itself on its first tick so it clicks only once.
                Dim timer As New Timer With {.Interval = 100}
                AddHandler timer.Tick, Sub()
                                           timer.Stop()
                                           shown = String.Join("|", report.Controls.Cast(Of Control).Select(Function(c) c.Text))
                                           CType(controls.GetProperty(answer.Button, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(report), Button).PerformClick()
                                       End Sub
                timer.Start()
                Assert.Equal(answer.Result, report.ShowDialog())
                Assert.StartsWith("2 fel|", shown)
            End Using
        Next
    End Sub

    Private Shared Sub ExpectStop(ByVal d As Driver, ByVal folder As String, ByVal message As String, ParamArray spec() As String)
        ' An empty spec array selects a file that does not exist; otherwise spec.ini is rewritten
        ' with the given lines.
        d.Control(Of TextBox)("TextBoxIni").Text = If(spec.Length = 0, Path.Combine(d.Folder, "none.ini"), d.Write("spec.ini", spec))
        d.Control(Of TextBox)("TextBoxFolder").Text = folder
        Assert.Contains(message, d.WithDialogs(Sub() d.Control(Of Button)("ButtonStart").PerformClick()))
        ' htmlString is still Nothing, not the empty string that starting a report sets, so the
        ' run stopped before the report was begun.
        Assert.Null(d.Control(Of String)("htmlString"))
    End Sub

End Class
