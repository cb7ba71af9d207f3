' Runs four per-drawing checks on the open drawing's blocks and layouts and writes their results
' as HTML table rows. Each check reads an on/off flag and a numbered list of block names from its
' own settings section, chosen by the list number iList. It keeps the key numbers of listed names
' that the drawing defines as blocks, then walks each layout's entities for references to those
' blocks. It either tests attribute values against regular expressions, tests an attribute value
' against the layout name, or only requires that a frame or stamp block is present. Results are
' appended to ReportList(iPos) and counts are added to FileListErrors(iPos), and the shared
' noOfglobalErrors counter grows by the same count.
Imports System.Text.RegularExpressions
Imports System.Net

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Check autocad.attributevalues"

    ''' <summary>
    ''' For each layout, checks the attribute values of the first configured block that has a
    ''' reference there against patterns from section "AutoCad.AttributeValues.F" &amp; iList.
    ''' ReportList and FileListErrors are arrays, so writing element iPos changes the caller's data
    ''' even though they are passed ByVal. noOfErrors ends as 0 or 1, because each failure only
    ''' raises it from 0. A file with many bad attributes therefore counts as one error for this
    ''' check.
    ''' </summary>
    Private Sub CheckAttributeValues(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        Dim n As Integer
        Dim i As Integer
        Dim noOfErrors As Integer = 0
        Dim temptext As String = ""

        ' Holds key numbers as strings, so the Integer n is converted implicitly when stored and
        ' converted back when used as a settings key.
        Dim BlockKeys() As String = {}

        Dim temp As String
        Dim pattern As String

        Dim DWGLayout As OdaX.IAcadLayout
        Dim ObjectBlockDef As OdaX.IAcadBlock
        Dim ObjectEntity As Object
        Dim ObjectBlockRef As OdaX.IAcadBlockReference
        Dim ObjectBlockRefAttributes As Object
        Dim ObjectBlockRefAttribute As OdaX.IAcadAttributeReference
        Dim Found As Boolean
        Dim BlockFound As Boolean
        Dim tempLayout As String
        Dim Description As String

        ' The check runs only if the flag reads exactly "True". Any other value, including a
        ' missing key read as "False", skips it, and 0 is then added to noOfglobalErrors.
        If iniFile.GetString("AutoCad.AttributeValues", "AutoCad.AttributeValues.F" & iList, "False") = "True" Then

            ' BlockKeys collects settings key numbers, not block names, for every listed
            ' block that is defined in the drawing. Their order follows the drawing's block table,
            ' and a name listed under two numbers is added twice. Reading stops at the first empty
            ' number, so a gap in the numbering hides all later entries.
            For Each ObjectBlockDef In odaApp.ActiveDocument.Blocks

                n = 1
                temp = iniFile.GetString("AutoCad.AttributeValues.F" & iList, n, "")
                Do Until temp = ""
                    If UCase(temp) = UCase(ObjectBlockDef.Name) Then
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = n
                    End If
                    n = n + 1
                    temp = iniFile.GetString("AutoCad.AttributeValues.F" & iList, n, "")
                Loop

            Next ObjectBlockDef

            ' No listed name is defined as a block in the drawing. This is one error, reported
            ' whatever ShowAll is, and no layout is visited.
            If BlockKeys.Length = 0 Then

                noOfErrors = noOfErrors + 1
                temptext = "<tr><td class=""nmiddle""><b>Attributvärden per layout</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen godkänd namnruta.</font></td></tr>"
                ReportList(iPos) = ReportList(iPos) & temptext
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors

            Else

                temptext = ""

                ' temptext gathers text across all layouts, while tempLayout holds the text of one
                ' layout. tempLayout gets an underlined "layout, block:" heading the first time
                ' anything is written for that layout.
                For Each DWGLayout In odaApp.ActiveDocument.Layouts

                    tempLayout = ""

                    For n = 0 To BlockKeys.Length - 1

                        BlockFound = False

                        For Each ObjectEntity In DWGLayout.Block

                            If ObjectEntity.ObjectName = "AcDbBlockReference" Then

                                ObjectBlockRef = ObjectEntity

                                ' The block name is read again from its key number and compared
                                ' without regard to case, so a reference named "frame" matches a
                                ' listed "FRAME".
                                If UCase(ObjectBlockRef.Name) = UCase(iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(n), "")) Then

                                    BlockFound = True
                                    ObjectBlockRefAttributes = ObjectBlockRef.GetAttributes

                                    i = 1
                                    ' Checks are numbered i = 1, 2, ... When BlockKeys(n) is "2",
                                    ' they are keys like "2.Check.1" (tag name) and "2.Value.1"
                                    ' (pattern). The loop stops at the first missing Check key.
                                    temp = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(n) & ".Check." & i, "")
                                    Do Until temp = ""

                                        pattern = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(n) & ".Value." & i, "")
                                        ' A check with an empty pattern is skipped without a
                                        ' message, but the following check numbers are still read.
                                        If pattern <> "" Then

                                            Found = False
                                            ' Every attribute whose tag matches, ignoring case, is
                                            ' tested, so duplicate tags on one reference each
                                            ' produce their own line.
                                            For Each ObjectBlockRefAttribute In ObjectBlockRefAttributes

                                                If UCase(ObjectBlockRefAttribute.TagString) = UCase(temp) Then
                                                    Found = True

                                                    'Test string
                                                    Dim regexTemp As New Regex(pattern)
                                                    ' IsMatch succeeds if the pattern matches anywhere
                                                    ' in the value unless the pattern is anchored with ^
                                                    ' and $. For example, the pattern "[0-9]" accepts
                                                    ' "A12". An invalid pattern makes the Regex
                                                    ' constructor throw ArgumentException, which is not
                                                    ' caught in this method.
                                                    If regexTemp.IsMatch(ObjectBlockRefAttribute.TextString) Then
                                                        ' Passing values are listed only when ShowAll is
                                                        ' set, while failures are listed either way.
                                                        If ShowAll Then
                                                            If tempLayout = "" Then tempLayout = "<u>" & WebUtility.HtmlEncode(DWGLayout.Name) & ", " & WebUtility.HtmlEncode(ObjectBlockRef.Name) & ":</u>"
                                                            tempLayout = tempLayout & "<br>"
                                                            tempLayout = tempLayout & "<font color=green><img src=ok.gif>" & WebUtility.HtmlEncode(ObjectBlockRefAttribute.TagString) & " är godkänt</font>"
                                                        End If
                                                    Else
                                                        If tempLayout = "" Then tempLayout = "<u>" & WebUtility.HtmlEncode(DWGLayout.Name) & ", " & WebUtility.HtmlEncode(ObjectBlockRef.Name) & ":</u>"
                                                        tempLayout = tempLayout & "<br>"
                                                        tempLayout = tempLayout & "<font color=red><img src=cancel.gif>" & WebUtility.HtmlEncode(ObjectBlockRefAttribute.TagString) & " är felaktigt"
                                                        ' An optional key such as "2.Value.1.Description" is
                                                        ' shown in parentheses after the failure to explain
                                                        ' the rule.
                                                        Description = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(n) & ".Value." & i & ".Description", "")
                                                        If Description <> "" Then tempLayout = tempLayout & " (" & Description & ")"
                                                        tempLayout = tempLayout & "</font>"
                                                        If noOfErrors = 0 Then noOfErrors = noOfErrors + 1
                                                    End If

                                                End If

                                            Next
                                            ' No attribute on this reference carries the
                                            ' configured tag, which counts as the check's single
                                            ' error just like a failed pattern.
                                            If Not Found Then
                                                If tempLayout = "" Then tempLayout = "<u>" & WebUtility.HtmlEncode(DWGLayout.Name) & ", " & WebUtility.HtmlEncode(ObjectBlockRef.Name) & ":</u>"
                                                tempLayout = tempLayout & "<br>"
                                                tempLayout = tempLayout & "<font color=red><img src=cancel.gif>" & temp & " hittades ej."
                                                If noOfErrors = 0 Then noOfErrors = noOfErrors + 1
                                            End If

                                        End If

                                        i = i + 1
                                        temp = iniFile.GetString("AutoCad.AttributeValues.F" & iList, BlockKeys(n) & ".Check." & i, "")

                                    Loop
                                End If

                            End If

                        Next ObjectEntity

                        ' Layout texts are joined with <br>. tempLayout is non-empty only after a
                        ' configured block was found, and that also ends the loop over keys.
                        If tempLayout <> "" Then
                            If temptext <> "" Then temptext = temptext & "<br>"
                            temptext = temptext & tempLayout
                        End If

                        ' Once a configured block is found in this layout, the remaining
                        ' configured blocks are not tried. Only the first one present, in
                        ' BlockKeys order, is checked per layout, but every reference of that
                        ' block in the layout is still checked.
                        If BlockFound Then Exit For

                    Next

                Next DWGLayout

                ' When no layout held a reference to a configured block, nothing is reported and
                ' nothing is counted.
                If temptext <> "" Then

                    temptext = "<tr><td class=""nmiddle""><b>Attributvärden per layout</b><td class=""wmiddle"">" & temptext & "</td></tr>"
                    ' The Then branch is empty on purpose. The row is dropped only when there are
                    ' no errors and ShowAll is off, and otherwise it is appended.
                    If noOfErrors = 0 And Not ShowAll Then
                    Else
                        ReportList(iPos) = ReportList(iPos) & temptext
                    End If
                    ' The count is added even when the row was dropped, because it is then 0.
                    FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors

                End If

            End If

        End If

        ' noOfglobalErrors lives outside this method and accumulates over every check and file.
        noOfglobalErrors = noOfglobalErrors + noOfErrors

    End Sub

#End Region

#Region "Check autocad.attributevaluelayout"

    ''' <summary>
    ''' Checks if the defined Attributes match the layout name
    ''' </summary>
    ''' <param name="ReportList">stringarray with reportinformation.</param>
    ''' <param name="FileListErrors">Integer, for number of Errors per DWG</param>
    ''' <param name="iList">Integer position of current list [1...]</param>
    ''' <param name="iPos">Position in ReportList and FileListErrors</param>
    Private Sub CheckAttributeValueLayout(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        ' Filled in the same way as in CheckAttributeValues, but from section
        ' "AutoCad.AttributeValueLayout.F" & iList, with key numbers in block table order.
        Dim BlockKeys() As String = {}

        Dim n As Integer
        Dim temp As String
        Dim tagName As String
        Dim noOfErrors As Integer = 0
        Dim temptext As String = ""
        Dim ObjectBlockDef As OdaX.IAcadBlock

        ' The check is skipped unless the flag is exactly "True".
        If iniFile.GetString("AutoCad.AttributeValueLayout", "AutoCad.AttributeValueLayout.F" & iList, "False") = "True" Then

            For Each ObjectBlockDef In odaApp.ActiveDocument.Blocks

                n = 1
                temp = iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, n, "")
                Do Until temp = ""
                    If UCase(temp) = UCase(ObjectBlockDef.Name) Then
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = n
                    End If
                    n = n + 1
                    temp = iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, n, "")
                Loop

            Next ObjectBlockDef

            ' No listed block is defined in the drawing, which gives one error whatever ShowAll
            ' is.
            If BlockKeys.Length = 0 Then

                noOfErrors = noOfErrors + 1
                temptext = "<tr><td class=""nmiddle""><b>Layoutnamn = attributvärde</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen namnruta för matchning av attributvärde.</font></td></tr>"
                ReportList(iPos) = ReportList(iPos) & temptext
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors

            Else

                Dim DWGLayout As OdaX.IAcadLayout
                Dim ObjectEntity As Object
                Dim ObjectBlockRef As OdaX.IAcadBlockReference
                Dim ObjectBlockRefAttributes As Object
                Dim ObjectBlockRefAttribute As OdaX.IAcadAttributeReference
                Dim Found As Boolean
                Dim BlockFound As Boolean
                Dim tempLayout As String

                temptext = ""
                tempLayout = ""

                For Each DWGLayout In odaApp.ActiveDocument.Layouts

                    ' tempLayout is reset for each layout. Each result below assigns it rather
                    ' than appending, so when one layout has several references or matching tags,
                    ' only the last result written is reported.
                    tempLayout = ""

                    For n = 0 To BlockKeys.Length - 1

                        BlockFound = False

                        For Each ObjectEntity In DWGLayout.Block

                            If ObjectEntity.ObjectName = "AcDbBlockReference" Then

                                ObjectBlockRef = ObjectEntity

                                ' The reference's name is matched against the configured name
                                ' without regard to case.
                                If UCase(ObjectBlockRef.Name) = UCase(iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, BlockKeys(n), "")) Then

                                    BlockFound = True
                                    ObjectBlockRefAttributes = ObjectBlockRef.GetAttributes

                                    ' One ".Layout" key per block names the tag whose value must
                                    ' match the layout name. If it is empty, the block is skipped
                                    ' without a message, yet BlockFound is already set, so no other
                                    ' configured block is tried for this layout.
                                    tagName = iniFile.GetString("AutoCad.AttributeValueLayout.F" & iList, BlockKeys(n) & ".Layout", "")
                                    If tagName <> "" Then

                                        Found = False
                                        For Each ObjectBlockRefAttribute In ObjectBlockRefAttributes

                                            If UCase(ObjectBlockRefAttribute.TagString) = UCase(tagName) Then
                                                Found = True

                                                ' MatchAttributeToLayout receives the layout name
                                                ' and the attribute's value, and its Boolean result
                                                ' alone decides pass or fail.
                                                If MatchAttributeToLayout(DWGLayout.Name, ObjectBlockRefAttribute.TextString) Then
                                                    ' A passing match is only reported when ShowAll is
                                                    ' set.
                                                    If ShowAll Then tempLayout = "<font color=green><img src=ok.gif>Layout " & WebUtility.HtmlEncode(DWGLayout.Name) & ", " & WebUtility.HtmlEncode(ObjectBlockRef.Name) & ": " & WebUtility.HtmlEncode(ObjectBlockRefAttribute.TagString) & " matchar layoutnamnet.</font>"
                                                Else
                                                    tempLayout = "<font color=red><img src=cancel.gif>Layout " & WebUtility.HtmlEncode(DWGLayout.Name) & ", " & WebUtility.HtmlEncode(ObjectBlockRef.Name) & ": " & WebUtility.HtmlEncode(ObjectBlockRefAttribute.TagString) & " matchar inte layoutnamnet.</font>"
                                                    ' The error count for this check is capped at 1,
                                                    ' however many layouts fail.
                                                    If noOfErrors = 0 Then noOfErrors = noOfErrors + 1
                                                End If

                                            End If

                                        Next
                                        ' The configured tag is missing from this reference. The
                                        ' tag name is written as configured, and this counts as
                                        ' the check's error.
                                        If Not Found Then
                                            tempLayout = "<font color=red><img src=cancel.gif>Layout " & WebUtility.HtmlEncode(DWGLayout.Name) & ", " & WebUtility.HtmlEncode(ObjectBlockRef.Name) & ": " & tagName & " hittades ej.</font>"
                                            If noOfErrors = 0 Then noOfErrors = noOfErrors + 1
                                        End If

                                    End If

                                End If

                            End If

                        Next ObjectEntity

                        If tempLayout <> "" Then
                            If temptext <> "" Then temptext = temptext & "<br>"
                            temptext = temptext & tempLayout
                        End If

                        ' As in CheckAttributeValues, only the first configured block present in a
                        ' layout is checked, and the rest are not tried.
                        If BlockFound Then Exit For

                    Next

                Next DWGLayout

                ' Nothing is reported when no layout held a configured block, or when every layout
                ' passed and ShowAll is off.
                If temptext <> "" Then

                    temptext = "<tr><td class=""nmiddle""><b>Layoutnamn = attributvärde</b><td class=""wmiddle"">" & temptext & "</td></tr>"
                    ' The empty Then branch drops the row only when it holds no error and ShowAll
                    ' is off.
                    If noOfErrors = 0 And Not ShowAll Then
                    Else
                        ReportList(iPos) = ReportList(iPos) & temptext
                    End If
                    FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors

                End If

            End If

        End If

        ' This adds 0 or 1 to the shared counter, or 0 when the check is disabled.
        noOfglobalErrors = noOfglobalErrors + noOfErrors

    End Sub

#End Region

#Region "Check Autocad.Frame"

    ''' <summary>
    ''' For every layout that at least one configured frame applies to, requires a reference to one
    ''' of those frame blocks. The settings come from section "AutoCad.Frame.F" &amp; iList. Each
    ''' layout produces either an optional green line or a red "missing frame" line.
    ''' </summary>
    Private Sub CheckFrame(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        ' Key numbers of listed frame names that the drawing defines, in block table order.
        Dim BlockKeys() As String = {}

        Dim n As Integer
        Dim temp As String
        Dim forLayouts As String
        Dim noOfErrors As Integer = 0
        Dim temptext As String = ""
        Dim ObjectBlockDef As OdaX.IAcadBlock

        ' The check runs only when the flag is exactly "True".
        If iniFile.GetString("AutoCad.Frame", "AutoCad.Frame.F" & iList, "False") = "True" Then

           For Each ObjectBlockDef In odaApp.ActiveDocument.Blocks

                n = 1
                temp = iniFile.GetString("AutoCad.Frame.F" & iList, n, "")
                Do Until temp = ""
                    If UCase(temp) = UCase(ObjectBlockDef.Name) Then
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = n
                    End If
                    n = n + 1
                    temp = iniFile.GetString("AutoCad.Frame.F" & iList, n, "")
                Loop

            Next ObjectBlockDef

            ' None of the listed frames is defined in the drawing, which is one error whatever
            ' ShowAll is.
            If BlockKeys.Length = 0 Then

                noOfErrors = noOfErrors + 1
                temptext = "<tr><td class=""nmiddle""><b>Ritningsram per layout</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen godkänd ritningsram.</font></td></tr>"
                ReportList(iPos) = ReportList(iPos) & temptext
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors

            Else

                Dim DWGLayout As OdaX.IAcadLayout
                Dim ObjectBlockRef As OdaX.IAcadBlockReference
                Dim Found As Boolean
                Dim BlockApplies As Boolean

                temptext = ""

                For Each DWGLayout In odaApp.ActiveDocument.Layouts

                    ' Found and BlockApplies are reset per layout, because each layout is judged
                    ' on its own.
                    Found = False
                    BlockApplies = False

                    For n = 0 To BlockKeys.Length - 1

                        ' Both flags default to "False", so a key without ".Model" or ".Layout"
                        ' applies to no layout.
                        Dim forModel As String = iniFile.GetString("AutoCad.Frame.F" & iList, BlockKeys(n) & ".Model", "False")
                        forLayouts = iniFile.GetString("AutoCad.Frame.F" & iList, BlockKeys(n) & ".Layout", "False")

                        ' The layout name is compared to "MODEL" without regard to case. For
                        ' example, with "1.Model"=True and "2.Layout"=True, layout "Model" tests
                        ' only block 1, and layout "A3" tests only block 2.
                        If (forModel = "True" And UCase(DWGLayout.Name) = "MODEL") Or (forLayouts = "True" And UCase(DWGLayout.Name) <> "MODEL") Then

                            ' BlockApplies marks that at least one configured frame applies to this
                            ' layout. A layout that no frame applies to is never reported as
                            ' missing one.
                            BlockApplies = True

                            ' Only entities placed directly in the layout's block are scanned, so
                            ' a frame nested inside another block reference is not found.
                            For Each ObjectEntity As Object In DWGLayout.Block

                                If ObjectEntity.ObjectName = "AcDbBlockReference" Then

                                    ObjectBlockRef = ObjectEntity

                                    If UCase(ObjectBlockRef.Name) = UCase(iniFile.GetString("AutoCad.Frame.F" & iList, BlockKeys(n), "")) Then
                                        If temptext <> "" Then temptext = temptext & "<br>"
                                        If ShowAll Then temptext = temptext & "<font color=green><img src=ok.gif>" & WebUtility.HtmlEncode(DWGLayout.Name) & ": " & WebUtility.HtmlEncode(ObjectBlockRef.Name)
                                        Found = True
                                        ' One matching reference is enough, so the entity loop
                                        ' ends at the first one.
                                        Exit For
                                    End If

                                End If

                            Next ObjectEntity

                        End If

                        ' Once a frame is found, later keys are not tried, so the report names
                        ' only the first frame found in key order.
                        If Found Then Exit For

                    Next

                    ' An error is recorded only where some frame applied and none was found. The
                    ' count for the whole check stays at 1.
                    If BlockApplies Then
                        If Not Found Then
                            If noOfErrors = 0 Then noOfErrors = noOfErrors + 1
                            If temptext <> "" Then temptext = temptext & "<br>"
                            temptext = temptext & "<font color=red><img src=cancel.gif>" & WebUtility.HtmlEncode(DWGLayout.Name) & ": Layouten saknar godkänd ritningsram.</font>"
                        End If
                    End If

                Next DWGLayout

                ' The row is built only when at least one line was written for some layout.
                If temptext <> "" Then
                    temptext = "<tr><td class=""nmiddle""><b>Ritningsram per layout</b><td class=""wmiddle"">" & temptext & "</td></tr>"
                    ' The empty Then branch drops the row when nothing failed and ShowAll is off.
                    If noOfErrors = 0 And Not ShowAll Then
                    Else
                        ReportList(iPos) = ReportList(iPos) & temptext
                    End If
                    ' This adds 0 or 1 to the file's error count.
                    FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
                End If

            End If

        End If

        ' The shared counter grows by this check's 0 or 1.
        noOfglobalErrors = noOfglobalErrors + noOfErrors

    End Sub

#End Region

#Region "CheckStamp"

    ''' <summary>
    ''' Follows the same procedure as CheckFrame, but reads section "AutoCad.Stamp.F" &amp; iList
    ''' and reports layouts that lack an approved stamp block.
    ''' </summary>
    Private Sub CheckStamp(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        Dim BlockKeys() As String = {}

        Dim n As Integer
        Dim temp As String
        Dim forLayouts As String
        Dim noOfErrors As Integer = 0
        Dim temptext As String = ""
        Dim ObjectBlockDef As OdaX.IAcadBlock

        ' The check is skipped unless the flag is exactly "True".
        If iniFile.GetString("AutoCad.Stamp", "AutoCad.Stamp.F" & iList, "False") = "True" Then

            For Each ObjectBlockDef In odaApp.ActiveDocument.Blocks

                n = 1
                temp = iniFile.GetString("AutoCad.Stamp.F" & iList, n, "")
                Do Until temp = ""
                    If UCase(temp) = UCase(ObjectBlockDef.Name) Then
                        ReDim Preserve BlockKeys(BlockKeys.Length)
                        BlockKeys(BlockKeys.Length - 1) = n
                    End If
                    n = n + 1
                    temp = iniFile.GetString("AutoCad.Stamp.F" & iList, n, "")
                Loop

            Next ObjectBlockDef

            ' No listed stamp block is defined in the drawing, which gives one error whatever
            ' ShowAll is.
            If BlockKeys.Length = 0 Then

                noOfErrors = noOfErrors + 1
                temptext = "<tr><td class=""nmiddle""><b>Namnruta per layout</b></td><td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade ingen godkänd namnruta.</font></td></tr>"
                ReportList(iPos) = ReportList(iPos) & temptext
                FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors

            Else

                Dim DWGLayout As OdaX.IAcadLayout
                Dim ObjectBlockRef As OdaX.IAcadBlockReference
                Dim Found As Boolean
                Dim BlockApplies As Boolean

                temptext = ""

                For Each DWGLayout In odaApp.ActiveDocument.Layouts

                    Found = False
                    BlockApplies = False

                    For n = 0 To BlockKeys.Length - 1

                        ' A key applies to the layout named Model when ".Model" is "True", and to
                        ' every other layout when ".Layout" is "True". Both default to "False".
                        Dim forModel As String = iniFile.GetString("AutoCad.Stamp.F" & iList, BlockKeys(n) & ".Model", "False")
                        forLayouts = iniFile.GetString("AutoCad.Stamp.F" & iList, BlockKeys(n) & ".Layout", "False")

                        ' For example, with "1.Layout"=True only, layout "Model" is never required
                        ' to have stamp 1.
                        If (forModel = "True" And UCase(DWGLayout.Name) = "MODEL") Or (forLayouts = "True" And UCase(DWGLayout.Name) <> "MODEL") Then

                            BlockApplies = True

                            For Each ObjectEntity As Object In DWGLayout.Block

                                If ObjectEntity.ObjectName = "AcDbBlockReference" Then

                                    ObjectBlockRef = ObjectEntity

                                    ' The first reference whose name matches the configured name,
                                    ' ignoring case, satisfies this layout.
                                    If UCase(ObjectBlockRef.Name) = UCase(iniFile.GetString("AutoCad.Stamp.F" & iList, BlockKeys(n), "")) Then
                                        If temptext <> "" Then temptext = temptext & "<br>"
                                        If ShowAll Then temptext = temptext & "<font color=green><img src=ok.gif>" & WebUtility.HtmlEncode(DWGLayout.Name) & ": " & WebUtility.HtmlEncode(ObjectBlockRef.Name)
                                        Found = True
                                        Exit For
                                    End If


                                End If

                            Next ObjectEntity

                        End If

                        ' Later keys are skipped once a stamp is found, so only the first match in
                        ' key order is reported.
                        If Found Then
                            Exit For
                        End If

                    Next

                    ' A layout that some stamp applies to, but that has no matching reference, is
                    ' an error. The count stays capped at 1.
                    If BlockApplies Then
                        If Not Found Then
                            If noOfErrors = 0 Then noOfErrors = noOfErrors + 1
                            If temptext <> "" Then temptext = temptext & "<br>"
                            temptext = temptext & "<font color=red><img src=cancel.gif>" & WebUtility.HtmlEncode(DWGLayout.Name) & ": Layouten saknar godkänd namnruta.</font>"
                        End If
                    End If

                Next DWGLayout

                ' The row is wrapped and kept only if at least one line was written.
                If temptext <> "" Then
                    temptext = "<tr><td class=""nmiddle""><b>Namnruta per layout</b><td class=""wmiddle"">" & temptext & "</td></tr>"
                    If noOfErrors = 0 And Not ShowAll Then
                    Else
                        ReportList(iPos) = ReportList(iPos) & temptext
                    End If
                    ' This adds 0 or 1, even when the row was dropped.
                    FileListErrors(iPos) = FileListErrors(iPos) + noOfErrors
                End If

            End If

        End If

        ' Adds this check's result to the counter shared by all checks and files.
        noOfglobalErrors = noOfglobalErrors + noOfErrors

    End Sub

#End Region

End Class
