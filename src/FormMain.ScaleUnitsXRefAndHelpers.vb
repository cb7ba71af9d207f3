' Checks a drawing's linetype scale, insertion units and external references against settings read
' through iniFile, and holds helpers for matching layout names, finding text-style use, and
' transforming or summing characters. Each Check method receives the report array, the per-file
' error array, a settings group number iList and a file slot iPos. It first reads an on/off flag
' from section "AutoCad.X", key "AutoCad.X.F" & iList, then reads its criteria from section
' "AutoCad.X.F" & iList and queries odaApp.ActiveDocument, so a drawing must be open before any
' call. Results are written as HTML table rows appended to ReportList(iPos). The error count is
' added to both FileListErrors(iPos) and the shared noOfglobalErrors, and ShowAll decides whether
' passing results are written as well.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compares LTSCALE against a numbered list of allowed scales. At most one error is counted,
    ''' either for no match or for any exception while reading or parsing.
    ''' </summary>
    Private Sub CheckScale(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim test As String
        Dim i As Integer
        Dim j As Integer
        Dim NoOfErrors As Integer = 0
        Dim report As String = ""

        ' The flag comparison is case-sensitive. Only the exact text "True" turns the check on,
        ' and the default "False" skips it entirely.
        If iniFile.GetString("AutoCad.Scale", "AutoCad.Scale.F" & iList, "False") = "True" Then
            report = "<tr><td class=""nmiddle""><b>Linjeskala</b></td>"
            Try
                'Kontrollera linjeskala (LTSCALE)
                Dim ltscale As Object = odaApp.ActiveDocument.GetVariable("LTSCALE")
                Dim lfound As Boolean = False
                ' Allowed scales are read from keys 1, 2, 3 and so on in order. The first missing
                ' or empty key ends the list, so a gap in the numbering hides every later entry.
                i = 1
                test = iniFile.GetString("AutoCad.Scale.F" & iList, i, "")
                While Not test = ""
                    j = InStr(test, ":", CompareMethod.Text)
                    Dim lts As Double
                    If j > 0 Then
                        ' "a:b" is read as the scale factor b/a, as LTSCALE holds it: "1:50" gives
                        ' 50. Both parts go through CInt, so they are rounded to whole numbers
                        ' before dividing.
                        lts = CInt(test.Substring(j)) / CInt(test.Substring(0, j - 1))
                    Else
                        ' A value without a colon is taken directly as the factor, so "50" and
                        ' "1:50" are equivalent. Text that is not numeric throws and is reported
                        ' through the Catch below.
                        lts = CDbl(test)
                    End If
                    ' The comparison uses a small tolerance rather than exact equality, so a
                    ' stored 50.000000001 still matches a listed 50. The first match ends the
                    ' search.
                    If Math.Abs(CDbl(ltscale) - lts) < 0.00000001 Then
                        lfound = True
                        Exit While
                    End If
                    i = i + 1
                    test = iniFile.GetString("AutoCad.Scale.F" & iList, i, "")
                End While

                If lfound = False Then
                    report &= "<td class=""wmiddle""><font color=red><img src=cancel.gif>Felaktig linjeskala (" & CStr(ltscale) & ").</font></td></tr>"
                    NoOfErrors = NoOfErrors + 1
                Else
                    report &= "<td class=""wmiddle""><font color=green><img src=ok.gif>Godkänd linjeskala.</font></td></tr>"
                End If
            Catch ex As Exception
                ' Any failure, such as a missing LTSCALE or an unparsable list entry, closes the
                ' row with the shared CheckFailed text and counts as one error.
                report &= CheckFailed & ".</font></td></tr>"
                NoOfErrors = NoOfErrors + 1
            End Try
            'avsluta linjeskalekontrollen
            If (NoOfErrors = 0) And (ShowAll = False) Then
            Else
                ' The row is appended only when an error was found or ShowAll is set. Without
                ' ShowAll a passing check leaves no trace in the report.
                ReportList(iPos) = ReportList(iPos) & report
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + NoOfErrors
        End If
        ' This runs even when the check is switched off. NoOfErrors is still zero in that case, so
        ' nothing is added.
        noOfglobalErrors = noOfglobalErrors + NoOfErrors
    End Sub

    ''' <summary>
    ''' Compares INSUNITS with the single integer from key "Insunits". The optional "Description"
    ''' text is shown in the failure message, and at most one error is counted.
    ''' </summary>
    Private Sub CheckUnits(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        Dim test As String
        Dim NoOfErrors As Integer = 0
        Dim report As String = ""

        If iniFile.GetString("AutoCad.Units", "AutoCad.Units.F" & iList, "False") = "True" Then
            report = "<tr><td class=""nmiddle""><b>Enhet (units)</b></td>"
            Try

                'Kontrollera enhet
                Dim insunits As Object = odaApp.ActiveDocument.GetVariable("INSUNITS")

                ' When no Insunits value is configured, no comparison runs, no cell is added and
                ' no error is counted.
                test = iniFile.GetString("AutoCad.Units.F" & iList, "Insunits", "")
                If Not test = "" Then
                    ' Both sides go through CInt, so a non-numeric setting throws and lands in the
                    ' Catch as a failed check.
                    If CInt(test) <> CInt(insunits) Then
                        Dim descr As String = iniFile.GetString("AutoCad.Units.F" & iList, "Description", "")
                        If Not descr = "" Then
                            report = report & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Felaktig enhet (" & descr & ").</font></td></tr>"
                        Else
                            report = report & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Felaktig enhet.</font></td></tr>"
                        End If
                        NoOfErrors = NoOfErrors + 1
                    Else
                        report = report & "<td class=""wmiddle""><font color=green><img src=ok.gif>Godkänd enhet.</font></td></tr>"
                    End If
                End If

            Catch ex As Exception
                ' Reached for any exception, including an unreadable INSUNITS or a bad setting. It
                ' counts as one error.
                report = report & CheckFailed & ".</font></td></tr>"
                NoOfErrors = NoOfErrors + 1
            End Try
            'Avsluta enhetskontrollen
            If (NoOfErrors = 0) And (ShowAll = False) Then
            Else
                ReportList(iPos) = ReportList(iPos) & report
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + NoOfErrors
        End If
        noOfglobalErrors = noOfglobalErrors + NoOfErrors
    End Sub
    ''' <summary>
    ''' Runs every configured test on each external-reference block and gathers all findings into
    ''' one XRef table row. Failures set NoOfErrors to 1 at most, so the whole drawing adds a single
    ''' error no matter how many references or tests fail.
    ''' </summary>
    Private Sub CheckXRef(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim NoOfErrors As Integer = 0
        Dim report As String = ""
        ' When the flag is not "True", no references are visited and NoOfErrors stays zero.
        If iniFile.GetString("AutoCad.XRef", "AutoCad.XRef.F" & iList, "False") = "True" Then
            'Pröva att Xref lagringskatalog existerar.
            Dim xrefblocks As OdaX.IAcadBlocks = odaApp.ActiveDocument.Blocks
            Dim xrefblock As OdaX.IAcadBlock
            ' report collects the messages for all references. report2 collects the messages for
            ' the current reference and is reset at the start of each pass.
            For Each xrefblock In xrefblocks

                Dim report2 As String = ""

                ' Blocks that are not external references are skipped entirely.
                If xrefblock.IsXRef Then
                    Dim xref As OdaX.IOdaBlock = xrefblock
                    ' The header is added lazily, on the first message for this reference. A
                    ' reference that produces no message therefore leaves no header behind.
                    Dim xrefHeader As String = "<u>" & System.Net.WebUtility.HtmlEncode(xrefblock.Name) & ":</u>"

                    'Skapa en lista med layouter vars IPR block har den xref vi håller på att kontrollera
                    Dim layoutIPR As String = ""
                    Dim layout As OdaX.IAcadLayout

                    ' Every layout's block is scanned for block references whose name equals the
                    ' reference's name. A layout name is appended once per matching reference, so
                    ' a layout that holds two references is listed twice.
                    For Each layout In odaApp.ActiveDocument.Layouts
                        For Each entity As Object In layout.Block
                            ' ObjectName is read late-bound from an Object. Only block references
                            ' are cast and compared.
                            If entity.ObjectName = "AcDbBlockReference" Then
                                Dim b As OdaX.IAcadBlockReference = CType(entity, OdaX.IAcadBlockReference)
                                If xref.Name = b.Name Then
                                    If layoutIPR = "" Then
                                        layoutIPR = layout.Name
                                    Else
                                        layoutIPR = layoutIPR & ", " & layout.Name
                                    End If

                                End If
                            End If
                        Next
                    Next

                    Dim test As String

                    'Kontrollera sökvägen och att filen finns där
                    If iniFile.GetString("AutoCad.XRef.F" & iList, "MustExist", "False") = "True" Then
                        ' The drawing's own folder is the base for resolving relative reference
                        ' paths. It is kept in a separate variable because the loop below shortens
                        ' it.
                        Dim sokvag As String = odaApp.ActiveDocument.Path
                        Dim xrefsokvag As String
                        ' "..\" is tested before ".\" because every "..\" also contains ".\".
                        ' Reversing the order would send parent-folder references into the
                        ' single-dot branch.
                        If InStr(xref.Path, "..\") > 0 Then
                            xrefsokvag = xref.Path
                            ' Each leading "..\" drops three characters from the reference and one
                            ' folder from the drawing's path. Example: drawing in C:\P\A\B with
                            ' reference ..\..\X\x.dwg resolves to C:\P\X\x.dwg. Once the drawing
                            ' path has no separator left, further levels are dropped from the
                            ' reference only.
                            While InStr(xrefsokvag, "..\") > 0
                                xrefsokvag = xrefsokvag.Substring(3)
                                If InStr(sokvag, IO.Path.DirectorySeparatorChar) > 0 Then
                                    sokvag = sokvag.Substring(0, sokvag.LastIndexOf(IO.Path.DirectorySeparatorChar))
                                End If
                            End While
                            xrefsokvag = sokvag & "\" & xrefsokvag
                        Else
                            ' The first two characters are removed on the assumption that ".\"
                            ' leads the path. Example: ".\X\x.dwg" in a drawing at C:\P\A resolves
                            ' to C:\P\A\X\x.dwg. Any other path, such as one starting with a
                            ' drive, is used as it stands.
                            If InStr(xref.Path, ".\") > 0 Then
                                xrefsokvag = xref.Path
                                xrefsokvag = xrefsokvag.Substring(2)
                                xrefsokvag = sokvag & "\" & xrefsokvag
                            Else
                                xrefsokvag = xref.Path
                            End If
                        End If
                        'Kontrollera att referensens sökväg finns
                        Try
                            ' Dir returns an empty string when nothing matches the path, and that
                            ' case is reported as missing.
                            If Dir(xrefsokvag) = "" Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=red><img src=cancel.gif>" & System.Net.WebUtility.HtmlEncode(xrefsokvag) & " existerar ej.</font>"
                                ' This guard recurs after every failed test. It keeps NoOfErrors
                                ' at 0 or 1 for the whole method.
                                If NoOfErrors = 0 Then
                                    NoOfErrors = NoOfErrors + 1
                                End If
                            Else
                                If ShowAll = True Then
                                    If report2 = "" Then
                                        report2 = xrefHeader
                                    End If
                                    report2 = report2 & "<br><font color=green><img src=ok.gif>" & System.Net.WebUtility.HtmlEncode(xrefsokvag) & " existerar.</font>"
                                End If
                            End If
                        Catch ex As Exception
                            ' An exception from Dir, such as one caused by a malformed path, is
                            ' reported the same way as a missing file.
                            If report2 = "" Then
                                report2 = xrefHeader
                            End If
                            report2 = report2 & "<br><font color=red><img src=cancel.gif>" & System.Net.WebUtility.HtmlEncode(xrefsokvag) & " existerar ej.</font>"
                            If NoOfErrors = 0 Then
                                NoOfErrors = NoOfErrors + 1
                            End If
                        End Try
                    End If

                    'Kontrollera typ av sökvag
                    test = iniFile.GetString("AutoCad.XRef.F" & iList, "Path", "")
                    ' The setting is matched case-insensitively against RELATIVE and ABSOLUTE. Any
                    ' other non-empty value adds no message.
                    If Not test = "" Then
                        If UCase(test) = "RELATIVE" Then
                            ' A path counts as relative if it contains "..\" or ".\" anywhere.
                            ' Everything else, including a bare file name, counts as absolute.
                            If InStr(xref.Path, "..\") = 0 And InStr(xref.Path, ".\") = 0 Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=red><img src=cancel.gif>Ej relativ sökväg.</font>"
                                If NoOfErrors = 0 Then
                                    NoOfErrors = NoOfErrors + 1
                                End If
                            Else
                                If ShowAll = True Then
                                    If report2 = "" Then
                                        report2 = xrefHeader
                                    End If
                                    report2 = report2 & "<br><font color=green><img src=ok.gif>Relativ sökväg.</font>"
                                End If
                            End If
                        ElseIf UCase(test) = "ABSOLUTE" Then
                            ' This is the exact inverse of the relative test. Any "..\" or ".\" in
                            ' the path fails the ABSOLUTE requirement.
                            If InStr(xref.Path, "..\") > 0 Or InStr(xref.Path, ".\") > 0 Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=red><img src=cancel.gif>Ej absolut sökväg.</font>"
                                If NoOfErrors = 0 Then
                                    NoOfErrors = NoOfErrors + 1
                                End If
                            Else
                                If ShowAll = True Then
                                    If report2 = "" Then
                                        report2 = xrefHeader
                                    End If
                                    report2 = report2 & "<br><font color=green><img src=ok.gif>Absolut sökväg.</font>"
                                End If
                            End If
                        End If
                    End If

                    'Kontrollera ifall det finns för många referenser
                    test = iniFile.GetString("AutoCad.XRef.F" & iList, "MaxLevelsBack", "")
                    ' MaxLevelsBack is the largest allowed number of "..\" steps. It goes through
                    ' CInt, so a non-numeric value throws here, and no Catch surrounds this part
                    ' of the method.
                    If Not test = "" Then
                        Dim satsatt As Integer = CInt(test)
                        Dim sokvag As String = xref.Path
                        Dim relsokvag As Integer = 0
                        ' Each "..\" found removes the first three characters and counts one
                        ' level. Example: "..\..\X\x.dwg" gives 2, which fails MaxLevelsBack 1 and
                        ' is reported as "(2)".
                        While InStr(sokvag, "..\") > 0
                            sokvag = sokvag.Substring(3)
                            relsokvag = relsokvag + 1
                        End While
                        If relsokvag > satsatt Then
                            If report2 = "" Then
                                report2 = xrefHeader
                            End If
                            report2 = report2 & "<br><font color=red><img src=cancel.gif>För många katalognivåer (" & relsokvag & ").</font>"
                            If NoOfErrors = 0 Then
                                NoOfErrors = NoOfErrors + 1
                            End If
                        Else
                            If ShowAll = True Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=green><img src=ok.gif>Godkänt maxantal katalognivåer.</font>"
                            End If
                        End If
                    End If

                    'Kontrollera ifall det finns för få referenser
                    test = iniFile.GetString("AutoCad.XRef.F" & iList, "MinLevelsBack", "")
                    ' The minimum check uses the same level count. An absolute path counts 0
                    ' levels, so it fails any MinLevelsBack of 1 or more.
                    If Not test = "" Then
                        Dim satsatt As Integer = CInt(test)
                        Dim sokvag As String = xref.Path
                        Dim relsokvag As Integer = 0
                        While InStr(sokvag, "..\") > 0
                            sokvag = sokvag.Substring(3)
                            relsokvag = relsokvag + 1
                        End While
                        If relsokvag < satsatt Then
                            If report2 = "" Then
                                report2 = xrefHeader
                            End If
                            report2 = report2 & "<br><font color=red><img src=cancel.gif>För få katalognivåer (" & relsokvag & ").</font>"
                            If NoOfErrors = 0 Then
                                NoOfErrors = NoOfErrors + 1
                            End If
                        Else
                            If ShowAll = True Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=green><img src=ok.gif>Godkänt minantal katalognivåer.</font>"
                            End If
                        End If
                    End If

                    'Kontrollera typ av xref heter kan vara Attach/Overlay
                    test = iniFile.GetString("AutoCad.XRef.F" & iList, "Type", "")
                    ' OVERLAY and ATTACHMENT are matched case-insensitively. Either one checks
                    ' isFromOverlayReference, and any other value is ignored.
                    If Not test = "" Then
                        If UCase(test) = "OVERLAY" Then
                            If xref.isFromOverlayReference = False Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=red><img src=cancel.gif>Ej av typ overlay.</font>"
                                If NoOfErrors = 0 Then
                                    NoOfErrors = NoOfErrors + 1
                                End If
                            Else
                                If ShowAll = True Then
                                    If report2 = "" Then
                                        report2 = xrefHeader
                                    End If
                                    report2 = report2 & "<br><font color=green><img src=ok.gif>Av typ overlay.</font>"
                                End If
                            End If
                        ElseIf UCase(test) = "ATTACHMENT" Then
                            If xref.isFromOverlayReference = True Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=red><img src=cancel.gif>Ej av typ attachment.</font>"
                                If NoOfErrors = 0 Then
                                    NoOfErrors = NoOfErrors + 1
                                End If
                            Else
                                If ShowAll = True Then
                                    If report2 = "" Then
                                        report2 = xrefHeader
                                    End If
                                    report2 = report2 & "<br><font color=green><img src=ok.gif>Av typ attachment.</font>"
                                End If
                            End If

                        End If
                    End If
                    'end Kontrollera typ av xref heter kan vara Attach/Overlay

                    test = iniFile.GetString("AutoCad.XRef.F" & iList, "AcceptUnloaded", "True")
                    ' The default "True" accepts unloaded references. Only the exact text "False"
                    ' enables this test.
                    If test = "False" Then
                        If xref.isUnloaded Then
                            If report2 = "" Then
                                report2 = xrefHeader
                            End If
                            report2 = report2 & "<br><font color=red><img src=cancel.gif>Ej laddad (unloaded) i ritningen.</font>"
                            If NoOfErrors = 0 Then
                                NoOfErrors = NoOfErrors + 1
                            End If
                        Else
                            If ShowAll = True Then
                                If report2 = "" Then
                                    report2 = xrefHeader
                                End If
                                report2 = report2 & "<br><font color=green><img src=ok.gif>Laddad (loaded) i ritningen.</font>"
                            End If
                        End If
                    End If

                    'Kontroll av dubbla xref med olika namn görs inte

                    If report2 <> "" Then
                        ' The layout list is added only when the reference produced at least one
                        ' message. Messages for separate references are joined with a line break.
                        report2 = report2 & "<br>Xref finns på layouter: " & System.Net.WebUtility.HtmlEncode(layoutIPR)
                        If report <> "" Then
                            report = report & "<br>"
                        End If
                        report = report & report2
                    End If
                End If
            Next

            ' When no reference produced a message, the XRef row is omitted. In that case
            ' NoOfErrors is also zero, because every error writes a message.
            If report <> "" Then
                report = "<tr><td class=""nmiddle""><b>XRef</b></td><td class=""wmiddle"">" & report & "</td></tr>"

                ' A non-empty report with no errors can only hold passing messages, and those are
                ' written only under ShowAll. The empty branch therefore just mirrors the other
                ' checks.
                If (NoOfErrors = 0) And (ShowAll = False) Then
                Else
                    ReportList(iPos) = ReportList(iPos) & report
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + NoOfErrors
            End If

            'Avsluta Controll X-Ref
        End If
        noOfglobalErrors = noOfglobalErrors + NoOfErrors

    End Sub

    ''' <summary>
    ''' Returns True as soon as any text or multiline text object in model space uses the style,
    ''' comparing names case-insensitively. Entities in other layouts' blocks are not scanned, and
    ''' oTextStyle is only read.
    ''' </summary>
    Private Function IsTextStyleInUse(ByVal odaDoc As TeighaX.AcadDocument, ByRef oTextStyle As OdaX.IAcadTextStyle) As Boolean
        Dim bIsUsed As Boolean = False
        Dim o As OdaX.IAcadEntity
        ' The loop stops at the first match. For an empty model space it returns False.
        For Each o In odaDoc.ModelSpace
            If (o.ObjectName = "AcDbText") Then
                If (UCase(CType(o, OdaX.IAcadText).StyleName) = UCase(oTextStyle.Name)) Then
                    bIsUsed = True
                    Exit For
                End If
            ElseIf (o.ObjectName = "AcDbMText") Then
                If (UCase(CType(o, OdaX.IAcadMText).StyleName) = UCase(oTextStyle.Name)) Then
                    bIsUsed = True
                    Exit For
                End If
            End If
        Next

        Return bIsUsed
    End Function

    ''' <summary>
    ''' Reports whether a layout name equals an attribute value, ignoring case. It allows thirteen
    ''' listed characters in the attribute to appear in the layout as "-", "_", a space, "." or
    ''' nothing at all. Each variant replaces every listed character with the same substitute,
    ''' starting from the original attrstr. Example: attribute "ABC 1:23" matches layout "abc 1-23"
    ''' in the second test. Attribute "A:B/C" does not match layout "A-B_C", because mixed
    ''' substitutes are never tried.
    ''' </summary>
    Private Function MatchAttributeToLayout(ByVal layoutstr As String, ByVal attrstr As String) As Boolean

        ' Upper-casing both strings first makes every comparison below case-insensitive.
        layoutstr = UCase(layoutstr)
        attrstr = UCase(attrstr)
        MatchAttributeToLayout = False
        'Kontrollera matchning mellan fastighetsbeteckning och namngivningen på layouterna
        'Kontroll 1 layoutnamn = attributnamn
        If layoutstr = attrstr Then
            MatchAttributeToLayout = True
        Else
            'Kontroll 2 layoutnamn ersätt ogiltigt tecken med - = attributnamn
            Dim attributetext As String = attrstr.Replace("<", "-")
            attributetext = attributetext.Replace(">", "-")
            attributetext = attributetext.Replace("/", "-")
            attributetext = attributetext.Replace("\", "-")
            attributetext = attributetext.Replace("""", "-")
            attributetext = attributetext.Replace(":", "-")
            attributetext = attributetext.Replace(";", "-")
            attributetext = attributetext.Replace("?", "-")
            attributetext = attributetext.Replace("*", "-")
            attributetext = attributetext.Replace("|", "-")
            attributetext = attributetext.Replace(",", "-")
            attributetext = attributetext.Replace("=", "-")
            attributetext = attributetext.Replace("`", "-")
            If layoutstr = attributetext Then
                MatchAttributeToLayout = True
            Else
                'Kontroll 3 layoutnamn ersätt ogiltigt tecken med _ = attributnamn
                attributetext = attrstr.Replace("<", "_")
                attributetext = attributetext.Replace(">", "_")
                attributetext = attributetext.Replace("/", "_")
                attributetext = attributetext.Replace("\", "_")
                attributetext = attributetext.Replace("""", "_")
                attributetext = attributetext.Replace(":", "_")
                attributetext = attributetext.Replace(";", "_")
                attributetext = attributetext.Replace("?", "_")
                attributetext = attributetext.Replace("*", "_")
                attributetext = attributetext.Replace("|", "_")
                attributetext = attributetext.Replace(",", "_")
                attributetext = attributetext.Replace("=", "_")
                attributetext = attributetext.Replace("`", "_")
                If layoutstr = attributetext Then
                    MatchAttributeToLayout = True
                Else
                    'Kontroll 4 layoutnamn ersätt ogiltigt tecken med mellanslag = attributnamn
                    attributetext = attrstr.Replace("<", " ")
                    attributetext = attributetext.Replace(">", " ")
                    attributetext = attributetext.Replace("/", " ")
                    attributetext = attributetext.Replace("\", " ")
                    attributetext = attributetext.Replace("""", " ")
                    attributetext = attributetext.Replace(":", " ")
                    attributetext = attributetext.Replace(";", " ")
                    attributetext = attributetext.Replace("?", " ")
                    attributetext = attributetext.Replace("*", " ")
                    attributetext = attributetext.Replace("|", " ")
                    attributetext = attributetext.Replace(",", " ")
                    attributetext = attributetext.Replace("=", " ")
                    attributetext = attributetext.Replace("`", " ")
                    If layoutstr = attributetext Then
                        MatchAttributeToLayout = True
                    Else
                        'Kontroll 5 layoutnamn ersätt ogiltigt tecken med . = attributnamn
                        attributetext = attrstr.Replace("<", ".")
                        attributetext = attributetext.Replace(">", ".")
                        attributetext = attributetext.Replace("/", ".")
                        attributetext = attributetext.Replace("\", ".")
                        attributetext = attributetext.Replace("""", ".")
                        attributetext = attributetext.Replace(":", ".")
                        attributetext = attributetext.Replace(";", ".")
                        attributetext = attributetext.Replace("?", ".")
                        attributetext = attributetext.Replace("*", ".")
                        attributetext = attributetext.Replace("|", ".")
                        attributetext = attributetext.Replace(",", ".")
                        attributetext = attributetext.Replace("=", ".")
                        attributetext = attributetext.Replace("`", ".")
                        If layoutstr = attributetext Then
                            MatchAttributeToLayout = True
                        Else
                            'Kontroll 6 layoutnamn ersätt ogiltigt tecken med tomsträng = attributnamn
                            attributetext = attrstr.Replace("<", "")
                            attributetext = attributetext.Replace(">", "")
                            attributetext = attributetext.Replace("/", "")
                            attributetext = attributetext.Replace("\", "")
                            attributetext = attributetext.Replace("""", "")
                            attributetext = attributetext.Replace(":", "")
                            attributetext = attributetext.Replace(";", "")
                            attributetext = attributetext.Replace("?", "")
                            attributetext = attributetext.Replace("*", "")
                            attributetext = attributetext.Replace("|", "")
                            attributetext = attributetext.Replace(",", "")
                            attributetext = attributetext.Replace("=", "")
                            attributetext = attributetext.Replace("`", "")
                            If layoutstr = attributetext Then
                                MatchAttributeToLayout = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Works like MatchAttributeToLayout but compares a layout name with a file name, ignoring
    ''' case. Only ";", ",", "=" and "`" are substituted, each time by a single replacement applied
    ''' throughout. Example: file "Plan,2" matches layout "PLAN_2" in the third test. Characters
    ''' such as ":" or "/" in filestr must appear unchanged in the layout name.
    ''' </summary>
    Private Function MatchLayoutToFilename(ByVal layoutstr As String, ByVal filestr As String) As Boolean

        layoutstr = UCase(layoutstr)
        filestr = UCase(filestr)

        MatchLayoutToFilename = False
        'Kontrollera matchning mellan filnamn och namngivningen på layouterna
        'Kontroll 1 layoutnamn = filnamn
        If layoutstr = filestr Then
            MatchLayoutToFilename = True
        Else
            'Kontroll 2 layoutnamn ersätt ogiltigt tecken med - = filnamn
            Dim filetext As String = filestr.Replace(";", "-")
            filetext = filetext.Replace(",", "-")
            filetext = filetext.Replace("=", "-")
            filetext = filetext.Replace("`", "-")
            If layoutstr = filetext Then
                MatchLayoutToFilename = True
            Else
                'Kontroll 3 layoutnamn ersätt ogiltigt tecken med _ = filnamn
                filetext = filestr.Replace(";", "_")
                filetext = filetext.Replace(",", "_")
                filetext = filetext.Replace("=", "_")
                filetext = filetext.Replace("`", "_")
                If layoutstr = filetext Then
                    MatchLayoutToFilename = True
                Else
                    'Kontroll 4 layoutnamn ersätt ogiltigt tecken med mellanslag = filnamn
                    filetext = filestr.Replace(";", " ")
                    filetext = filetext.Replace(",", " ")
                    filetext = filetext.Replace("=", " ")
                    filetext = filetext.Replace("`", " ")
                    If layoutstr = filetext Then
                        MatchLayoutToFilename = True
                    Else
                        'Kontroll 5 layoutnamn ersätt ogiltigt tecken med . = filnamn
                        filetext = filestr.Replace(";", ".")
                        filetext = filetext.Replace(",", ".")
                        filetext = filetext.Replace("=", ".")
                        filetext = filetext.Replace("`", ".")
                        If layoutstr = filetext Then
                            MatchLayoutToFilename = True
                        Else
                            'Kontroll 6 layoutnamn ersätt ogiltigt tecken med tomsträng = filnamn
                            filetext = filestr.Replace(";", "")
                            filetext = filetext.Replace(",", "")
                            filetext = filetext.Replace("=", "")
                            filetext = filetext.Replace("`", "")
                            If layoutstr = filetext Then
                                MatchLayoutToFilename = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Transforms text character by character. Three listed codes are kept as they are, codes below
    ''' 128 are raised by 128, and codes above 128 are lowered by 128. Applying it twice returns the
    ''' original text for characters in those ranges. Example: code 65 becomes 193, and 193 returns
    ''' to 65.
    ''' </summary>
    Private Shared Function SimpleCrypt(ByVal Text As String) As String
        Dim lIndex As Integer
        Dim lTemp As String
        For lIndex = 1 To Len(Text)
            ' Asc gives the character's code under the current code page, which decides which
            ' branch applies.
            If Asc(Mid(Text, lIndex, 1)) = 61 Or Asc(Mid(Text, lIndex, 1)) = 91 Or Asc(Mid(Text, lIndex, 1)) = 93 Then
                lTemp = Asc(Mid(Text, lIndex, 1))
            ElseIf Asc(Mid(Text, lIndex, 1)) < 128 Then
                lTemp = Asc(Mid(Text, lIndex, 1)) + 128
            ElseIf Asc(Mid(Text, lIndex, 1)) > 128 Then
                lTemp = Asc(Mid(Text, lIndex, 1)) - 128
            End If
            ' The Mid statement overwrites the character in place within the local copy of Text,
            ' so the string's length never changes.
            Mid(Text, lIndex, 1) = Chr(lTemp)
        Next lIndex
        ' An empty input skips the loop and is returned unchanged.
        SimpleCrypt = Text
    End Function

    ''' <summary>
    ''' Adds up the Asc codes of every character in Text. Example: "AB" gives 65 + 66 = 131.
    ''' </summary>
    Private Function Checksum(ByVal Text As String) As Integer
        Dim x As Integer
        For x = 1 To Len(Text)
            ' The function's return variable starts at 0, so an empty string yields 0 and each
            ' character adds its code to the running total.
            Checksum = Checksum + Asc(Mid(Text, x, 1))
        Next
    End Function

End Class
