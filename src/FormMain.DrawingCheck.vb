' Runs a configurable set of drawing-content checks over three lists of files and builds one HTML
' report fragment per file, while updating a status label and ProgressBar3. CheckAutoCad walks
' lists 1, 2 and 3 in turn. For each file it writes a table header into the matching ReportList,
' opens the file through odaApp, calls every check whose "AutoCad" ini option is exactly "True",
' closes the active document and advances the bar. Each check receives the list's ReportList and
' FileListErrors arrays plus the list number and file index, and adds rows and error counts for
' that index as well as to the shared noOfglobalErrors counter. CheckVersions reads
' odaApp.ActiveDocument, so it only works between the Open and the Close.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three loops share ProgressBar3, ProgressStart and the FirstTime flag, so they must run
    ''' in this order. Options are read from the ini again for every file and every check rather
    ''' than once per run.
    ''' </summary>
    Private Sub CheckAutoCad()
        Dim i As Integer
        Dim iStep As Double

        Dim ProgressStart As Integer = 0


        ' iStep is the share of the bar one file is worth, based on the combined count of all
        ' three display lists. For example, 3 files give 33.33 and 250 files give 0.4. With no
        ' files at all the division is skipped and iStep is 100.
        If FileList1.Length + FileList2.Length + FileList3.Length > 0 Then
            iStep = 100 / (FileList1.Length + FileList2.Length + FileList3.Length)
        Else
            iStep = 100
        End If

        ' ProgressBar.Step is an Integer, so the fraction is floored, and values below 1 are
        ' raised to 1 so PerformStep still moves the bar. For example, 0.4 becomes 1 and 33.33
        ' becomes 33.
        If iStep < 1 Then
            ProgressBar3.Step = 1
        Else
            ProgressBar3.Step = CInt(Math.Floor(iStep))
        End If

        ' Layer data is loaded once per run, before any file is opened, ahead of the per-file
        ' CheckLayers calls that take each list's LayerList and LayerListIni arrays. Only the
        ' exact string "True" enables an option, and a missing key yields "False".
        If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
            LoadLayersFromFile()
            LoadLayersFromIni()
        End If


        ' Declared once outside all three loops, so it turns False at the first file of the whole
        ' run. Later lists then start their tables with <br> even at index 0.
        Dim FirstTime As Boolean = True
        'Kontrollerar autocad 1
        For i = 0 To FileListAll1.Length - 1
            ' The label shows the FileList1 entry, while the file opened and reported is the
            ' FileListAll1 entry at the same index, so FileList1 must have at least as many
            ' entries as FileListAll1.
            LabelControl.Text = "Kontrollerar filinnehåll i fil " & FileList1(i) & " "
            ' Refresh repaints the form immediately, so the label changes while this long
            ' synchronous loop runs.
            Me.Refresh()
            If i = 0 And FirstTime = True Then
                FirstTime = False
                ' Assigning rather than appending discards anything ReportList1(i) held before.
                ' The anchor is named after the full path so the report can link to this table,
                ' and the arrow links back to an anchor named Kontroll.
                ReportList1(i) = "<table><tr><td class=""nmiddle""><b>Fil</td><td class=""wmiddle""><a name=""" & FileListAll1(i) & """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a><b>" & FileListAll1(i) & "</b></td></tr>"
            Else
                ReportList1(i) = "<br><table><tr><td class=""nmiddle""><b>Fil</td><td class=""wmiddle""><a name=""" & FileListAll1(i) & """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a><b>" & FileListAll1(i) & "</b></td></tr>"
            End If
            ' A file that cannot be opened gets exactly 1 in FileListErrors1, is counted once
            ' globally and gets a single error row. The jump to DoNextFile1 skips all checks and
            ' the Close, because no document was opened.
            Try
                Call odaApp.Documents.Open(FileListAll1(i))
            Catch ex As Exception
                FileListErrors1(i) = 1
                noOfglobalErrors = noOfglobalErrors + 1
                ReportList1(i) = ReportList1(i) & "<tr><td class=""nmiddle""><b>Allvarligt fel</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Filen kunde inte öppnas.</font></td></tr>"
                GoTo DoNextFile1
            End Try
            ' Each finished step appends one dot to the label, giving a rough sign of progress
            ' within the file.
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Mode", "False") = "True" Then
                ' The list number 1 lets each check choose its own per-list ini keys, such as the
                ' F1 suffix used by CheckVersions.
                CheckMode(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Versions", "False") = "True" Then
                CheckVersions(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                ' Unlike the other checks, CheckLayers also gets this list's own layer arrays.
                CheckLayers(ReportList1, FileListErrors1, LayerList1, LayerListIni1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Text", "False") = "True" Then
                CheckText(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Scale", "False") = "True" Then
                CheckScale(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Units", "False") = "True" Then
                CheckUnits(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Format", "False") = "True" Then
                CheckFormat(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Blocktype", "False") = "True" Then
                CheckBlockType(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Attributes", "False") = "True" Then
                CheckAttributes(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.XRef", "False") = "True" Then
                CheckXRef(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Layouts", "False") = "True" Then
                CheckLayouts(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.AttributeValueLayout", "False") = "True" Then
                CheckAttributeValueLayout(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Frame", "False") = "True" Then
                CheckFrame(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Stamp", "False") = "True" Then
                CheckStamp(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.AttributeValues", "False") = "True" Then
                CheckAttributeValues(ReportList1, FileListErrors1, 1, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()


            ' Reached only when Open succeeded, because the failure path jumps past it, so exactly
            ' one opened document is closed per file.
            odaApp.ActiveDocument.Close()
DoNextFile1:

            ' Runs for opened and unopenable files alike, so every ReportList1 entry ends with a
            ' closed table.
            ReportList1(i) = ReportList1(i) & "</table>"

            ' Steps the bar until it passes this file's target iStep * i or reaches 100. Traced
            ' for 3 files with Step 33: i=0 moves 0 to 33, i=1 moves 33 to 66, and i=2 moves 66 to
            ' 99.
            While ProgressBar3.Value <= (iStep * i) And ProgressBar3.Value < 100
                ' Increment the value of the ProgressBar..
                ProgressBar3.PerformStep()
                ' Lowering Value by one and restoring it leaves the number unchanged. This is a
                ' common way to make a visual-styles bar show the new value at once instead of
                ' animating toward it.
                ProgressBar3.Value -= 1 : ProgressBar3.Value += 1
            End While
            ' The pause plus DoEvents makes each file take at least 100 ms and lets the form
            ' handle pending messages, such as repaints, between files.
            System.Threading.Thread.Sleep(100)
            ProgressBar3.Refresh()
            Application.DoEvents()
        Next

        ' Remembers where list 1 left the bar, because the list 2 targets are offset by this
        ' value.
        ProgressStart = ProgressBar3.Value
        'Kontrollerar autocad 2
        For i = 0 To FileListAll2.Length - 1
            ' The same index rule as in list 1 applies: FileList2 must be at least as long as
            ' FileListAll2.
            LabelControl.Text = "Kontrollerar filinnehåll i fil " & FileList2(i) & " "
            Me.Refresh()

            ' FirstTime can still be True here only when list 1 was empty.
            If i = 0 And FirstTime = True Then
                FirstTime = False
                ReportList2(i) = "<table><tr><td class=""nmiddle""><b>Fil</td><td class=""wmiddle""><a name=""" & FileListAll2(i) & """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a><b><b>" & FileListAll2(i) & "</b></td></tr>"
            Else
                ReportList2(i) = "<br><table><tr><td class=""nmiddle""><b>Fil</td><td class=""wmiddle""><a name=""" & FileListAll2(i) & """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a><b>" & FileListAll2(i) & "</b></td></tr>"
            End If
            ' The failure handling matches list 1: FileListErrors2(i) is set to 1, and the checks
            ' and the Close are skipped.
            Try
                Call odaApp.Documents.Open(FileListAll2(i))
            Catch ex As Exception
                FileListErrors2(i) = 1
                noOfglobalErrors = noOfglobalErrors + 1
                ReportList2(i) = ReportList2(i) & "<tr><td class=""nmiddle""><b>Allvarligt fel</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Filen kunde inte öppnas.</font></td></tr>"
                GoTo DoNextFile2
            End Try

            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Mode", "False") = "True" Then
                ' Passing 2 makes the checks use their F2 per-list ini keys.
                CheckMode(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Versions", "False") = "True" Then
                CheckVersions(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                CheckLayers(ReportList2, FileListErrors2, LayerList2, LayerListIni2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Text", "False") = "True" Then
                CheckText(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Scale", "False") = "True" Then
                CheckScale(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Units", "False") = "True" Then
                CheckUnits(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Format", "False") = "True" Then
                CheckFormat(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Blocktype", "False") = "True" Then
                CheckBlockType(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Attributes", "False") = "True" Then
                CheckAttributes(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.XRef", "False") = "True" Then
                CheckXRef(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Layouts", "False") = "True" Then
                CheckLayouts(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.AttributeValueLayout", "False") = "True" Then
                CheckAttributeValueLayout(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Frame", "False") = "True" Then
                CheckFrame(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Stamp", "False") = "True" Then
                CheckStamp(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.AttributeValues", "False") = "True" Then
                CheckAttributeValues(ReportList2, FileListErrors2, 2, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            ' Skipped by the open-failure jump, so only successfully opened documents are closed.
            odaApp.ActiveDocument.Close()
DoNextFile2:
            ReportList2(i) = ReportList2(i) & "</table>"

            ' ProgressStart shifts the target by what list 1 already filled, so list 2 continues
            ' from there instead of restarting at 0.
            While ProgressBar3.Value <= (ProgressStart + iStep * i) And ProgressBar3.Value < 100
                ' Increment the value of the ProgressBar..
                ProgressBar3.PerformStep()
                ProgressBar3.Value -= 1 : ProgressBar3.Value += 1
            End While
            System.Threading.Thread.Sleep(100)
            ProgressBar3.Refresh()
            Application.DoEvents()
        Next

        ' For example, with 2 files in list 1, 1 in list 2 and Step 33, list 1 ends at 66 and list
        ' 2's file 0 moves the bar to 99. The value captured here lets list 3 continue from
        ' wherever list 2 stopped.
        ProgressStart = ProgressBar3.Value
        'Kontrollerar autocad 3
        For i = 0 To FileListAll3.Length - 1
            LabelControl.Text = "Kontrollerar filinnehåll i fil " & FileList3(i) & " "
            Me.Refresh()
            ' FirstTime can still be True here only when lists 1 and 2 were both empty.
            If i = 0 And FirstTime = True Then
                FirstTime = False
                ReportList3(i) = "<table><tr><td class=""nmiddle""><b>Fil</td><td class=""wmiddle""><a name=""" & FileListAll3(i) & """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a><b><b>" & FileListAll3(i) & "</b></td></tr>"
            Else
                ReportList3(i) = "<br><table><tr><td class=""nmiddle""><b>Fil</td><td class=""wmiddle""><a name=""" & FileListAll3(i) & """></a><a href=""#Kontroll""><img src=upArrow.gif border=0></a><b>" & FileListAll3(i) & "</b></td></tr>"
            End If
            ' On failure FileListErrors3(i) is set to 1, and the jump to DoNextFile3 skips the
            ' checks and the Close.
            Try
                Call odaApp.Documents.Open(FileListAll3(i))
            Catch ex As Exception
                FileListErrors3(i) = 1
                noOfglobalErrors = noOfglobalErrors + 1
                ReportList3(i) = ReportList3(i) & "<tr><td class=""nmiddle""><b>Allvarligt fel</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Filen kunde inte öppnas.</font></td></tr>"
                GoTo DoNextFile3
            End Try
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()


            ' Mode and Versions run back to back here with no dot between them, so list 3 files
            ' show one dot fewer on the label than files in lists 1 and 2.
            If iniFile.GetString("AutoCad", "AutoCad.Mode", "False") = "True" Then
                ' Passing 3 makes the checks use their F3 per-list ini keys.
                CheckMode(ReportList3, FileListErrors3, 3, i)
            End If
            If iniFile.GetString("AutoCad", "AutoCad.Versions", "False") = "True" Then
                CheckVersions(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Layers", "False") = "True" Then
                CheckLayers(ReportList3, FileListErrors3, LayerList3, LayerListIni3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Text", "False") = "True" Then
                CheckText(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Scale", "False") = "True" Then
                CheckScale(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Units", "False") = "True" Then
                CheckUnits(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Format", "False") = "True" Then
                CheckFormat(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Blocktype", "False") = "True" Then
                CheckBlockType(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Attributes", "False") = "True" Then
                CheckAttributes(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.XRef", "False") = "True" Then
                CheckXRef(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Layouts", "False") = "True" Then
                CheckLayouts(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.AttributeValueLayout", "False") = "True" Then
                CheckAttributeValueLayout(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Frame", "False") = "True" Then
                CheckFrame(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.Stamp", "False") = "True" Then
                CheckStamp(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            If iniFile.GetString("AutoCad", "AutoCad.AttributeValues", "False") = "True" Then
                CheckAttributeValues(ReportList3, FileListErrors3, 3, i)
            End If
            LabelControl.Text = LabelControl.Text & "."
            Me.Refresh()

            ' Closes the document opened for this file, leaving no active document for the next
            ' iteration's Open.
            odaApp.ActiveDocument.Close()

DoNextFile3:
            ' Every ReportList3 entry ends with a closed table, whether or not the file could be
            ' opened.
            ReportList3(i) = ReportList3(i) & "</table>"

            ' The list 3 target adds iStep * i to the position list 2 ended at, the same way list
            ' 2 built on list 1.
            While ProgressBar3.Value <= (ProgressStart + iStep * i) And ProgressBar3.Value < 100
                ' Increment the value of the ProgressBar..
                ProgressBar3.PerformStep()
                ProgressBar3.Value -= 1 : ProgressBar3.Value += 1
            End While
            System.Threading.Thread.Sleep(100)
            ProgressBar3.Refresh()
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Performs two independent version checks on the active document, each enabled per list in
    ''' section "AutoCad.Versions" by a key ending in F plus iList: a minimum version and a set of
    ''' allowed versions. Each check adds its errors to FileListErrors(iPos) and noOfglobalErrors,
    ''' and appends its row to ReportList(iPos) only when it found an error or ShowAll is True. The
    ''' arrays are passed ByVal, which passes the array reference, so element writes here change the
    ''' caller's arrays.
    ''' </summary>
    Private Sub CheckVersions(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim Item As Integer
        Dim iErrors As Integer = 0
        Dim AcadVersion As Object
        Dim strVersion As String
        Dim strDesc As String
        Dim strReport As String = ""
        Dim VersionApproved As Boolean

        ' AcadVersion starts as an empty string. If OriginalFileType leaves it unchanged, CInt("")
        ' throws and the Catch reports the check as failed.
        AcadVersion = ""
        If iniFile.GetString("AutoCad.Versions", "AutoCad.Versions.Minversion.F" & iList, "False") = "True" Then
            ' The required version lives in a section named after the enabling key. A blank value
            ' turns the check off without a report row or an error.
            strVersion = iniFile.GetString("AutoCad.Versions.Minversion.F" & iList, "Version", "")
            If strVersion <> "" Then
                Try
                    strReport = "<tr><td class=""nmiddle""><b>Minimiversion, AutoCad</b></td>"
                    odaHost.OriginalFileType(odaApp.ActiveDocument, AcadVersion)
                    ' Both sides must convert to integers, and a non-numeric value throws into the
                    ' Catch. For example, a required 25 with a file at 24 is an error, while a
                    ' file at 25 or higher passes.
                    If CInt(strVersion) > CInt(AcadVersion) Then
                        strDesc = iniFile.GetString("AutoCad.Versions.Minversion.F" & iList, "Description", "")
                        If strDesc <> "" Then
                            strReport = strReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen är sparad i en för gammal version (" & strDesc & ").</font></td></tr>"
                        Else
                            strReport = strReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen är sparad i en för gammal version.</font></td></tr>"
                        End If
                        iErrors = iErrors + 1
                    Else
                        strReport = strReport & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen är sparad i en tillräckligt ny version.</font></td></tr>"
                    End If

                Catch ex As Exception
                    ' CheckFailed follows the row's label cell, and the text appended after it
                    ' closes a font tag, the cell and the row.
                    strReport = strReport & CheckFailed & ".</font></td></tr>"
                    iErrors = iErrors + 1
                End Try
            End If

            ' strReport is empty only when the version value was blank, so in that case neither
            ' the report nor the file's count is touched.
            If strReport <> "" Then
                ' With ShowAll off, passing rows are dropped, but rows with errors always appear.
                If iErrors = 0 And ShowAll = False Then
                    'Ok, do nothing
                Else
                    ReportList(iPos) = ReportList(iPos) & strReport
                End If
                ' The count is added to rather than assigned, so counts from earlier checks on the
                ' same file are kept.
                FileListErrors(iPos) = FileListErrors(iPos) + iErrors
            End If
        End If
        ' This sits outside the enabling If, which changes nothing when the check is off because
        ' iErrors is still 0.
        noOfglobalErrors = noOfglobalErrors + iErrors

        ' The minimum-version errors are already in both counters, so without this reset they
        ' would be counted twice.
        iErrors = 0
        strReport = ""
        If iniFile.GetString("AutoCad.Versions", "AutoCad.Versions.AllowedVersions.F" & iList, "False") = "True" Then
            Try
                strReport = strReport & "<tr><td class=""nmiddle""><b>Tillåtna versioner, AutoCad</b></td>"
                ' The file type is read again, so this check does not depend on the first check
                ' having run.
                odaHost.OriginalFileType(odaApp.ActiveDocument, AcadVersion)
                ' Allowed versions come from integer keys 1, 2, 3 and so on in the per-list
                ' section. The loop stops at the first empty or missing key, so a gap in the
                ' numbering hides later entries. For example, keys 1=24 and 2=27 with a file at 27
                ' match at Item 2. If key 1 is missing, no version is allowed and the file fails.
                Item = 1
                VersionApproved = False
                strVersion = iniFile.GetString("AutoCad.Versions.AllowedVersions.F" & iList, Item, "")
                While strVersion <> "" And VersionApproved = False
                    If CInt(strVersion) = CInt(AcadVersion) Then
                        VersionApproved = True
                        Exit While
                    End If
                    Item = Item + 1
                    strVersion = iniFile.GetString("AutoCad.Versions.AllowedVersions.F" & iList, Item, "")
                End While
                If VersionApproved = False Then
                    ' The optional Description text is shown in brackets in the failure message so
                    ' the report can say which versions are expected.
                    strDesc = iniFile.GetString("AutoCad.Versions.AllowedVersions.F" & iList, "Description", "")
                    If strDesc <> "" Then
                        strReport = strReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen är sparad i en ej tillåten version (" & strDesc & ").</font></td></tr>"
                    Else
                        strReport = strReport & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen är sparad i en ej tillåten version.</font></td></tr>"
                    End If
                    iErrors = iErrors + 1
                Else
                    strReport = strReport & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen är sparad i en tillåten version.</font></td></tr>"
                End If
            Catch ex As Exception
                ' A non-numeric listed version or file type ends here, and is counted as one error
                ' rather than matched.
                strReport = strReport & CheckFailed & ".</font></td></tr>"
                iErrors = iErrors + 1
            End Try

            ' strReport always holds the row start here, because it is set first inside the Try,
            ' so this block runs whenever the check is enabled.
            If strReport <> "" Then
                If iErrors = 0 And ShowAll = False Then
                    'Ok, do nothing
                Else
                    ReportList(iPos) = ReportList(iPos) & strReport
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + iErrors
            End If
        End If
        ' Adds only the allowed-versions errors, since iErrors was reset after the minimum-version
        ' check.
        noOfglobalErrors = noOfglobalErrors + iErrors
    End Sub


    ''' <summary>
    ''' Runs the layer checks for one file. Name checks against LayerList and LayerListIni run only
    ''' when that array has entries, and CheckLayerActive runs every time. The arrays are the ones
    ''' CheckAutoCad passes for the current list, together with that list's report and error arrays.
    ''' </summary>
    Private Sub CheckLayers(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal LayerList() As String, ByVal LayerListIni() As String, ByVal iList As Integer, ByVal iPos As Integer)
        If LayerList.Length > 0 Then
            CheckLayernames(ReportList, FileListErrors, LayerList, iList, iPos)
        End If

        If LayerListIni.Length > 0 Then
            CheckLayernamesIni(ReportList, FileListErrors, LayerListIni, iList, iPos)
        End If

        CheckLayerActive(ReportList, FileListErrors, iList, iPos)
    End Sub


End Class
