' Checks a folder tree against rules read from an ini file and reports the results as HTML. The
' work runs on three numbered sets of lists: DirList, FileList (the names that are tested) and
' FileListAll (the entries that are reported, at the same index as FileList), plus LayerListIni
' for layers. Each check appends Swedish HTML fragments to htmlString and adds its own error count
' to noOfglobalErrors. A check writes its success message only when ShowAll is True.
' CheckFileDoubles and CheckFilenames read FileList and FileListAll at the same index, so each
' numbered pair must stay the same length and order.
Imports System.Text.RegularExpressions


Partial Public Class FormMain
    Inherits Form

    ''' <summary>
    ''' Appends the mandatory layer names of each enabled set F1 to F3 to the matching LayerListIni
    ''' array. The names come from keys "1", "2" and so on in that set's own ini section. The three
    ''' arrays must already exist, even if empty, because their Length is read before anything is
    ''' added.
    ''' </summary>
    Private Sub LoadLayersFromIni()
        Dim i As Integer

        For i = 1 To 3
            ' A set is read only when its flag holds exactly the string True; a missing key falls
            ' back to "False" and the set is skipped.
            If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Mandatory.F" & i, "False") = "True" Then
                Dim onelayer As String
                If i = 1 Then
                    ' The key to read is the array's current length plus one. An empty array
                    ' starts at key "1", and an array already holding 2 names continues at "3". A
                    ' second call therefore picks up after the names it already has instead of
                    ' adding them again.
                    onelayer = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, CStr(LayerListIni1.Length + 1), "")
                    ' Reading stops at the first missing or empty key. With keys 1, 2 and 4 only
                    ' the first two are loaded.
                    While (onelayer <> "")
                        ' ReDim Preserve to an upper bound equal to the old length grows the array
                        ' by one slot, and the new name goes into that last slot.
                        ReDim Preserve LayerListIni1(LayerListIni1.Length)
                        LayerListIni1(LayerListIni1.Length - 1) = onelayer
                        onelayer = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, CStr(LayerListIni1.Length + 1), "")
                    End While
                End If
                If i = 2 Then
                    onelayer = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, CStr(LayerListIni2.Length + 1), "")
                    While (onelayer <> "")
                        ReDim Preserve LayerListIni2(LayerListIni2.Length)
                        LayerListIni2(LayerListIni2.Length - 1) = onelayer
                        onelayer = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, CStr(LayerListIni2.Length + 1), "")
                    End While
                End If
                If i = 3 Then
                    onelayer = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, CStr(LayerListIni3.Length + 1), "")
                    While (onelayer <> "")
                        ReDim Preserve LayerListIni3(LayerListIni3.Length)
                        LayerListIni3(LayerListIni3.Length - 1) = onelayer
                        onelayer = iniFile.GetString("AutoCad.Layers.Mandatory.F" & i, CStr(LayerListIni3.Length + 1), "")
                    End While
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports every folder in DirListFromFilesystem that no entry of DirList1 to DirList3 accounts
    ''' for. FoldersMatching is only ever set to True here, so the caller must set it to False first
    ''' if it wants to learn whether any folder matched.
    ''' </summary>
    Private Sub CompareDirlists(ByRef FoldersMatching As Boolean)
        Dim i, j As Integer
        Dim Found As Boolean
        Dim ErrorCount As Integer

        ErrorCount = 0
        'Kontroll av kataloger bakåt
        For i = 0 To DirListFromFilesystem.Length - 1
            Found = False
            For j = 0 To DirList1.Length - 1
                ' InStr returning 1 means the list entry begins with the found folder, compared
                ' without regard to case. So C:\Proj is accepted when a list holds C:\Proj\Ritn,
                ' and a listed folder also approves each of its parents.
                If InStr(DirList1(j), DirListFromFilesystem(i), CompareMethod.Text) = 1 Then
                    Found = True
                    Exit For
                End If
            Next
            ' The later lists are searched only while no match has been found, so a folder counts
            ' once even if several lists cover it.
            If Not Found Then
                For j = 0 To DirList2.Length - 1
                    If InStr(DirList2(j), DirListFromFilesystem(i), CompareMethod.Text) = 1 Then
                        Found = True
                        Exit For
                    End If
                Next
            End If
            If Not Found Then
                For j = 0 To DirList3.Length - 1
                    If InStr(DirList3(j), DirListFromFilesystem(i), CompareMethod.Text) = 1 Then
                        Found = True
                        Exit For
                    End If
                Next
            End If
            If Not Found Then
                ' The heading is written only before the first rejected folder, so each list of
                ' errors gets one heading.
                If ErrorCount = 0 Then
                    htmlString &= "<b>Katalogkontroll genomförd. Kataloger som inte är godkända:</b>"
                End If
                htmlString &= "<br><font color=red><img src=cancel.gif>" & DirListFromFilesystem(i) & "</font>"
                ErrorCount += 1
            Else
                FoldersMatching = True
            End If
        Next

        ' When nothing failed, the summary is written only if ShowAll asks for it; a failing run
        ' just closes its list with two line breaks.
        If ErrorCount = 0 Then
            If ShowAll = True Then
                htmlString &= "<b>Katalogkontroll genomförd.</b><br>"
                htmlString &= "<font color=green><img src=ok.gif>Samtliga " & DirListFromFilesystem.Length & " kataloger är godkända.</font>"
                htmlString &= "<br><br>"
            End If
        Else
            htmlString &= "<br><br>"
        End If
        ' Adds to the run-wide total and does not replace it, so the caller must reset
        ' noOfglobalErrors between runs.
        noOfglobalErrors = noOfglobalErrors + ErrorCount
    End Sub

    ''' <summary>
    ''' Tests file names against the regular expression set for each list, then, for a whole-tree
    ''' run, reports files on disk that none of the lists hold. The name tests and the on-disk
    ''' search each add their own error count to the global total.
    ''' </summary>
    Private Sub CheckFilenames(ByVal topDir As String, ByVal justFolder As Boolean, ByVal checkno As Integer)
        Dim i, j As Integer
        Dim ErrorCount As Integer
        Dim Found As Boolean
        Dim testString As String
        Dim descriptionString As String

        'Kontroll av filnamn efter standard på kod
        'Kallas med "kolla enda katalogen?" som parameter
        ErrorCount = 0
        ' And binds tighter than Or, so this reads (justFolder And checkno = 1) Or Not justFolder.
        ' A whole-tree run checks every enabled list, while a single-folder run checks only list
        ' checkno.
        If justFolder And checkno = 1 Or Not justFolder Then
            ' Each list is tested only when its Files.Name flag is exactly True.
            If iniFile.GetString("Files", "Files.Name.F1", "False") = "True" Then
                testString = iniFile.GetString("Files.Name.F1", "Filename", "")
                ' An empty pattern skips the list, so a list with no pattern passes every name.
                If testString <> "" Then
                    For i = 0 To FileList1.Length - 1
                        ' IsMatch finds the pattern anywhere in the name unless the pattern itself
                        ' uses ^ and $. A pattern that is not a valid regular expression throws
                        ' ArgumentException, and that leaves this method.
                        Dim myRegex As Regex = New Regex(testString)
                        ' The short name in FileList1 is tested, but the error shows FileListAll1
                        ' at the same index.
                        If Not myRegex.IsMatch(FileList1(i)) Then
                            If ErrorCount = 0 Then
                                htmlString &= "<b>Filnamnskontroll genomförd. Filnamn som inte är godkända:</b>"
                            End If
                            htmlString &= "<br><font color=red><img src=cancel.gif>" & FileListAll1(i)
                            ' The optional Description from the same section is added in brackets
                            ' to explain which rule the name broke.
                            descriptionString = iniFile.GetString("Files.Name.F1", "Description", "")
                            If descriptionString <> "" Then
                                htmlString &= " (" & descriptionString & ")"
                            End If
                            htmlString &= "</font>"
                            ErrorCount += 1
                        End If
                    Next
                End If
            End If
        End If
        If justFolder And checkno = 2 Or Not justFolder Then
            If iniFile.GetString("Files", "Files.Name.F2", "False") = "True" Then
                testString = iniFile.GetString("Files.Name.F2", "Filename", "")
                If testString <> "" Then
                    For i = 0 To FileList2.Length - 1
                        Dim myRegex As Regex = New Regex(testString)
                        If Not myRegex.IsMatch(FileList2(i)) Then
                            If ErrorCount = 0 Then
                                htmlString &= "<b>Filnamnskontroll genomförd. Filnamn som inte är godkända:</b>"
                            End If
                            htmlString &= "<br><font color=red><img src=cancel.gif>" & FileListAll2(i)
                            descriptionString = iniFile.GetString("Files.Name.F2", "Description", "")
                            If descriptionString <> "" Then
                                htmlString &= " (" & descriptionString & ")"
                            End If
                            htmlString &= "</font>"
                            ErrorCount += 1
                        End If
                    Next
                End If
            End If
        End If
        If justFolder And checkno = 3 Or Not justFolder Then
            If iniFile.GetString("Files", "Files.Name.F3", "False") = "True" Then
                testString = iniFile.GetString("Files.Name.F3", "Filename", "")
                If testString <> "" Then
                    For i = 0 To FileList3.Length - 1
                        Dim myRegex As Regex = New Regex(testString)
                        If Not myRegex.IsMatch(FileList3(i)) Then
                            If ErrorCount = 0 Then
                                htmlString &= "<b>Filnamnskontroll genomförd. Filnamn som inte är godkända:</b>"
                            End If
                            htmlString &= "<br><font color=red><img src=cancel.gif>" & FileListAll3(i)
                            descriptionString = iniFile.GetString("Files.Name.F3", "Description", "")
                            If descriptionString <> "" Then
                                htmlString &= " (" & descriptionString & ")"
                            End If
                            htmlString &= "</font>"
                            ErrorCount += 1
                        End If
                    Next
                End If
            End If
        End If

        If ErrorCount = 0 Then
            If ShowAll = True Then
                htmlString &= "<b>Filnamnskontroll genomförd.</b><br>"
                ' The count in this message adds the lengths of all three lists, even on a
                ' single-folder run that tested only one of them.
                htmlString &= "<font color=green><img src=ok.gif>Samtliga kontrollerade filer (" & FileList1.Length + FileList2.Length + FileList3.Length & ") är godkända.</font>"
                htmlString &= "<br><br>"
            End If
        Else
            htmlString &= "<br><br>"
        End If
        ' ErrorCount is added here and then reset, so the name errors and the errors for unknown
        ' files reach the total separately.
        noOfglobalErrors = noOfglobalErrors + ErrorCount

        'Söker alla filer under toppkatalogen
        ErrorCount = 0
        ' The search for files outside the approved lists runs only on a whole-tree run;
        ' FileListFromFilesystem is read right after FileSearch(topDir).
        If Not justFolder Then
            FileSearch(topDir)
            ' Every file found is looked up in the three lists; their counts tell nothing, since a
            ' folder in two lists counts its files twice.
            If FileListFromFilesystem.Length > 0 Then

                For i = 0 To FileListFromFilesystem.Length - 1
                    Found = False
                    For j = 0 To FileListAll1.Length - 1
                        ' StrComp compares whole strings without regard to case, so a file counts
                        ' as known only when its full entry equals a FileListAll entry.
                        If StrComp(FileListAll1(j), FileListFromFilesystem(i), CompareMethod.Text) = 0 Then
                            Found = True
                            Exit For
                        End If
                    Next
                    If Not Found Then
                        For j = 0 To FileListAll2.Length - 1
                            If StrComp(FileListAll2(j), FileListFromFilesystem(i), CompareMethod.Text) = 0 Then
                                Found = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not Found Then
                        For j = 0 To FileListAll3.Length - 1
                            If StrComp(FileListAll3(j), FileListFromFilesystem(i), CompareMethod.Text) = 0 Then
                                Found = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not Found Then
                        If ErrorCount = 0 Then
                            htmlString &= "<b>OBS! Filer i ej godkända kataloger. Dessa kontrolleras ej vidare:</b>"
                        End If
                        htmlString &= "<br><font color=red><img src=cancel.gif>" & FileListFromFilesystem(i) & "</font>"
                        ErrorCount += 1
                    End If

                Next
                ' The closing breaks are written only when some file was reported; the search
                ' writes no success message.
                If ErrorCount > 0 Then htmlString &= "<br><br>"
            End If
        End If
        ' On a single-folder run ErrorCount is still 0 here, so this adds nothing.
        noOfglobalErrors = noOfglobalErrors + ErrorCount
    End Sub

    ''' <summary>
    ''' Reports file names that occur more than once across FileList1 to FileList3, compared in
    ''' upper case. Within one list, any repeat of a name counts. Between lists, the same name
    ''' counts only when the FileListAll entries differ, because the same entry in two lists is one
    ''' file reached through both.
    ''' </summary>
    Private Sub CheckFileDoubles()
        Dim i As Integer
        Dim j As Integer
        Dim testString As String
        Dim Found As Boolean
        Dim ErrorCount As Integer

        'Obs! Betr. dubletter UCase då windows inte bryr sig om skillnad mellan data och DATA
        ErrorCount = 0
        For i = 0 To FileList1.Length - 1
            testString = FileList1(i)
            Found = False
            ' Each name is compared only with the entries after it. A name that occurs three times
            ' in FileList1 is reported twice: at the first copy, which matches the second, and at
            ' the second copy, which matches the third.
            For j = i + 1 To FileList1.Length - 1
                If UCase(testString) = UCase(FileList1(j)) Then
                    Found = True
                    If ErrorCount = 0 Then
                        htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                    End If
                    htmlString &= "<br><font color=red><img src=cancel.gif>" & testString & "</font>"
                    ErrorCount += 1
                    Exit For
                End If
            Next
            ' The other lists are searched only when no repeat was found within the list itself,
            ' so each name is reported at most once per pass of the outer loop.
            If Not Found Then
                For j = 0 To FileList2.Length - 1
                    If UCase(testString) = UCase(FileList2(j)) Then
                        ' The empty Then branch ignores a match whose full entries are equal,
                        ' since that is one file listed twice rather than two files with one name.
                        If UCase(FileListAll2(j)) = UCase(FileListAll1(i)) Then

                        Else
                            Found = True
                            If ErrorCount = 0 Then
                                htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                            End If
                            htmlString &= "<br><font color=red><img src=cancel.gif>" & testString & "</font>"
                            ErrorCount += 1
                            Exit For
                        End If

                    End If
                Next
            End If
            If Not Found Then
                For j = 0 To FileList3.Length - 1
                    If UCase(testString) = UCase(FileList3(j)) Then
                        ' The same rule as for FileList2 applies: the names match but only
                        ' different full entries count as a duplicate.
                        If UCase(FileListAll3(j)) = UCase(FileListAll1(i)) Then

                        Else
                            Found = True
                            If ErrorCount = 0 Then
                                htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                            End If
                            htmlString &= "<br><font color=red><img src=cancel.gif>" & testString & "</font>"
                            ErrorCount += 1
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        ' Names in FileList2 are compared only with later entries in FileList2 and with FileList3;
        ' pairs with FileList1 were already handled in the first pass, so each pair of lists is
        ' checked only once.
        For i = 0 To FileList2.Length - 1
            testString = FileList2(i)
            Found = False
            For j = i + 1 To FileList2.Length - 1
                If UCase(testString) = UCase(FileList2(j)) Then
                    Found = True
                    If ErrorCount = 0 Then
                        htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                    End If
                    htmlString &= "<br><font color=red><img src=cancel.gif>" & testString & "</font>"
                    ErrorCount += 1
                    Exit For
                End If
            Next
            If Not Found Then
                For j = 0 To FileList3.Length - 1
                    If UCase(testString) = UCase(FileList3(j)) Then
                        ' Full entries are taken from FileListAll2 and FileListAll3 at the same
                        ' indexes as the names, so those pairs of arrays must line up.
                        If UCase(FileListAll3(j)) = UCase(FileListAll2(i)) Then

                        Else
                            Found = True
                            If ErrorCount = 0 Then
                                htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                            End If
                            htmlString &= "<br><font color=red><img src=cancel.gif>" & testString & "</font>"
                            ErrorCount += 1
                            Exit For
                        End If

                    End If
                Next
            End If
        Next
        ' FileList3 is only checked against itself, because its pairs with the other lists were
        ' covered by the earlier passes.
        For i = 0 To FileList3.Length - 1
            testString = FileList3(i)
            Found = False
            For j = i + 1 To FileList3.Length - 1
                If UCase(testString) = UCase(FileList3(j)) Then
                    Found = True
                    If ErrorCount = 0 Then
                        htmlString &= "<b>Dublettkontroll av filer genomförd. Dubletter finns av följande filer:</b>"
                    End If
                    htmlString &= "<br><font color=red><img src=cancel.gif>" & testString & "</font>"
                    ErrorCount += 1
                    Exit For
                End If
            Next
        Next

        If ErrorCount = 0 Then
            If ShowAll = True Then
                htmlString &= "<b>Dublettkontroll av filer genomförd.</b><br>"
                htmlString &= "<font color=green><img src=ok.gif>Inga dubletter hittades.</font>"
                htmlString &= "<br><br>"
            End If
        Else
            htmlString &= "<br><br>"
        End If
        ' Each reported line counts as one error, so a name that is reported in several passes
        ' adds more than one to the total.
        noOfglobalErrors = noOfglobalErrors + ErrorCount
    End Sub

End Class
