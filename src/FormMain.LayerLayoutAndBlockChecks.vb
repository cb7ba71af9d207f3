' Runs a set of drawing checks against the active document of odaApp and writes their results as
' HTML table rows into a per-file report. Each check reads its on/off switch and its parameters
' from iniFile under keys ending in .F plus iList. It then inspects layers, layouts, a system
' variable, paper sizes or block definitions and builds a row with a red cancel or green ok
' message. A failing row is always appended to ReportList(iPos), and a passing row only when
' ShowAll is set; each row's error count is added to FileListErrors(iPos) and to the shared
' noOfglobalErrors. The arrays are passed ByVal, but as references, so changes to their elements
' reach the caller.
Option Strict Off
Option Explicit On

Partial Public Class FormMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Requires every name in LayerListIni to exist as a document layer, compared exactly and
    ''' case-sensitively. Optionally it also requires each such layer to hold only closed
    ''' lightweight polylines. An empty LayerListIni writes no rows and skips the polygon check as
    ''' well. Example: with A, B and C required and B and C absent, the row reads "saknas: B, C."
    ''' and counts one error, not two.
    ''' </summary>
    Private Sub CheckLayernamesIni(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal LayerListIni() As String, ByVal iList As Integer, ByVal iPos As Integer)
        Dim iLst As Integer
        Dim iObj As Integer
        Dim lExists As Boolean
        Dim sLayerName As String
        Dim cObject As OdaX.IAcadEntity
        Dim noErrors As Integer = 0
        Dim strError As String
        strError = ""
        Dim hCloseFound, hOpenFound As Boolean
        If LayerListIni.Length > 0 Then
            strError = strError & "<tr><td class=""nmiddle""><b>Lager (obligatoriska)</b></td>"
            For iLst = 0 To LayerListIni.Length - 1
                lExists = False
                For iObj = 0 To odaApp.ActiveDocument.Layers.Count - 1
                    sLayerName = odaApp.ActiveDocument.Layers.Item(iObj).Name
                    ' Layer names containing a pipe character are ignored, so such a layer never
                    ' satisfies a requirement even when the rest of its name matches.
                    If InStr(sLayerName, "|") = 0 Then
                        If sLayerName = LayerListIni(iLst) Then
                            lExists = True
                            Exit For
                        End If
                    End If
                Next
                If Not lExists Then
                    ' Only the first missing layer opens the red cell and counts an error; later
                    ' ones just extend the comma-separated list, so this row adds at most one
                    ' error.
                    If noErrors = 0 Then
                        strError = strError & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande obligatoriska lager saknas: " & LayerListIni(iLst)
                        noErrors = noErrors + 1
                    Else
                        strError = strError & ", " & LayerListIni(iLst)
                    End If
                End If
            Next
            If noErrors = 0 Then
                strError = strError & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen innehåller samtliga obligatoriska lager.</font></td></tr>"
            Else
                ' Closes the red cell opened for the first missing layer; the period ends the name
                ' list.
                strError = strError & ".</font></td></tr>"
            End If
            If noErrors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & strError
            End If
            ' Both totals are updated before noErrors is reset below, so the polygon row keeps its
            ' own separate tally.
            FileListErrors(iPos) = FileListErrors(iPos) + noErrors
            noOfglobalErrors = noOfglobalErrors + noErrors

            ' The polygon rule reuses the same mandatory layer list; layers already found missing
            ' above are skipped here rather than reported twice.
            If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.MandatoryPolygons.F" & iList, "False") = "True" Then
                noErrors = 0
                strError = ""
                strError = strError & "<tr><td class=""nmiddle""><b>Lager (polygoner)</b></td>"
                For iLst = 0 To LayerListIni.Length - 1
                    lExists = False
                    For iObj = 0 To odaApp.ActiveDocument.Layers.Count - 1
                        sLayerName = odaApp.ActiveDocument.Layers.Item(iObj).Name
                        If InStr(sLayerName, "|") = 0 Then
                            If sLayerName = LayerListIni(iLst) Then
                                lExists = True
                                Exit For
                            End If
                        End If
                    Next
                    ' After Exit For, sLayerName still holds the matched layer's name, which the
                    ' model-space scan below compares against.
                    If lExists Then
                        hCloseFound = False
                        hOpenFound = False
                        ' Every model-space entity is visited once for each required layer; only
                        ' lightweight polylines (object name AcDbPolyline) are considered, matched
                        ' to the layer case-insensitively.
                        For Each cObject In odaApp.ActiveDocument.ModelSpace
                            If cObject.ObjectName = "AcDbPolyline" Then
                                Dim plLine As OdaX.IAcadLWPolyline
                                plLine = cObject
                                If UCase(plLine.Layer) = UCase(sLayerName) Then
                                    If plLine.Closed Then
                                        hCloseFound = True
                                    Else
                                        hOpenFound = True
                                    End If
                                End If
                            End If
                        Next cObject
                        ' A layer fails when it has no closed polyline or has any open one. One
                        ' closed plus one open polyline still fails, and so does a layer with no
                        ' polylines at all.
                        If Not hCloseFound Or hOpenFound Then
                            If noErrors = 0 Then
                                strError = strError & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande lager saknar eller har öppen polygon: " & LayerListIni(iLst)
                                noErrors = noErrors + 1
                            Else
                                strError = strError & ", " & LayerListIni(iLst)
                            End If
                        End If
                    End If
                Next
                If noErrors = 0 Then
                    strError = strError & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filens samtliga obligatoriska lager innehåller stängd(a) polygon(er) samt inga öppna.</font></td></tr>"
                Else
                    strError = strError & ".</font></td></tr>"
                End If
                If noErrors <> 0 Or ShowAll Then
                    ReportList(iPos) = ReportList(iPos) & strError
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noErrors
                noOfglobalErrors = noOfglobalErrors + noErrors
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares the document's current layer with the Layer value from the
    ''' AutoCad.Layers.Active.F&lt;iList&gt; section. An empty or missing Layer value writes no row
    ''' and adds no error, even with the switch on.
    ''' </summary>
    Private Sub CheckLayerActive(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim sLayerName As String
        Dim noErrors As Integer = 0
        Dim strError As String
        strError = ""
        If iniFile.GetString("AutoCad.Layers", "AutoCad.Layers.Active.F" & iList, "False") = "True" Then
            sLayerName = iniFile.GetString("AutoCad.Layers.Active.F" & iList, "Layer", "")
            If sLayerName <> "" Then
                strError = "<tr><td class=""nmiddle""><b>Lager (aktivt)</b></td>"
                ' The comparison is exact and case-sensitive; a mismatch names the layer that is
                ' actually current.
                If odaApp.ActiveDocument.ActiveLayer.Name <> sLayerName Then
                    strError = strError & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen har felaktigt aktivt lager (" & odaApp.ActiveDocument.ActiveLayer.Name & ").</font></td></tr>"
                    noErrors = noErrors + 1
                Else
                    strError = strError & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen har godkänt aktivt lager.</font></td></tr>"
                End If
            End If
            If strError <> "" Then
                If noErrors <> 0 Or ShowAll Then
                    ReportList(iPos) = ReportList(iPos) & strError
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noErrors
            End If
        End If
        ' Runs even when the switch is off; noErrors is then zero, so the total is unchanged.
        noOfglobalErrors = noOfglobalErrors + noErrors
    End Sub

    Private Sub CheckLayouts(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        ' The order of these two calls sets the order of their rows in the report.
        CheckLayoutsMaximum(ReportList, FileListErrors, iList, iPos)
        CheckLayoutsFilename(ReportList, FileListErrors, iList, iPos)
    End Sub

    Private Sub CheckLayoutsMaximum(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim sLayoutAntal As String
        Dim noErrors As Integer = 0
        Dim strError As String
        strError = ""
        If iniFile.GetString("AutoCad.Layouts", "AutoCad.Layouts.Maximum.F" & iList, "False") = "True" Then
            ' Maximum must be a value CInt accepts; otherwise CInt below throws, and nothing in
            ' this method catches it.
            sLayoutAntal = iniFile.GetString("AutoCad.Layouts.Maximum.F" & iList, "Maximum", "")
            If sLayoutAntal <> "" Then
                strError = "<tr><td class=""nmiddle""><b>Layouter (max antal)</b></td>"
                ' Layouts includes the Model layout, hence the minus one. Example: with Maximum 2,
                ' a drawing with Model plus three paper layouts gives 4 - 1 = 3, which fails and
                ' reports (3); exactly two paper layouts pass.
                If odaApp.ActiveDocument.Layouts.Count - 1 > CInt(sLayoutAntal) Then
                    strError = strError & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Filen har för många layouter (" & CStr(odaApp.ActiveDocument.Layouts.Count - 1) & ").</font></td></tr>"
                    noErrors = noErrors + 1
                Else
                    strError = strError & "<td class=""wmiddle""><font color=green><img src=ok.gif>Filen har ett godkänt antal layouter.</font></td></tr>"
                End If
            End If
            If strError <> "" Then
                If noErrors <> 0 Or ShowAll Then
                    ReportList(iPos) = ReportList(iPos) & strError
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noErrors
            End If
        End If
        noOfglobalErrors = noOfglobalErrors + noErrors
    End Sub

    ''' <summary>
    ''' Passes when any layout, Model included, satisfies MatchLayoutToFilename against the document
    ''' name without its last four characters. The first match ends the search and is named in the
    ''' green row.
    ''' </summary>
    Private Sub CheckLayoutsFilename(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim noErrors As Integer = 0
        Dim strReportText As String
        strReportText = ""
        If iniFile.GetString("AutoCad.Layouts", "AutoCad.Layouts.Filename.F" & iList, "False") = "True" Then
            strReportText = "<tr><td class=""nmiddle""><b>Layoutnamn = filnamn</b></td>"
            Dim lLayoutFound As Boolean

            Dim oLayout As OdaX.IAcadLayout
            For Each oLayout In odaApp.ActiveDocument.Layouts
                Dim strFn As String = odaApp.ActiveDocument.Name
                ' Drops a four-character extension such as .dwg, so drawing.dwg becomes drawing;
                ' the name needs at least four characters for Substring to succeed.
                strFn = strFn.Substring(0, strFn.Length - 4)
                If MatchLayoutToFilename(oLayout.Name, strFn) = True Then
                    strReportText = strReportText & "<td class=""wmiddle""><font color=green><img src=ok.gif>Layout " & oLayout.Name & " matchar filnamnet.</font></td></tr>"
                    lLayoutFound = True
                    Exit For
                End If
            Next
            ' lLayoutFound starts False by Visual Basic default, so a document in which no layout
            ' matches reaches the red row.
            If Not lLayoutFound Then
                strReportText = strReportText & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Ingen layout matchar filnamnet.</font></td></tr>"
                noErrors = noErrors + 1
            End If
            ' strReportText is always set once the switch is on, so this test always passes here.
            If strReportText <> "" Then
                If noErrors <> 0 Or ShowAll Then
                    ReportList(iPos) = ReportList(iPos) & strReportText
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noErrors
            End If
        End If
        noOfglobalErrors = noOfglobalErrors + noErrors
    End Sub

    ''' <summary>
    ''' Compares the expected Tilemode from the ini with the document's TILEMODE variable; the row
    ''' label follows the expected value, 0 for layout and 1 for model.
    ''' </summary>
    Private Sub CheckMode(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim noErrors As Integer = 0
        Dim strReportText As String
        strReportText = ""
        If iniFile.GetString("AutoCad.Mode", "AutoCad.Mode.F" & iList, "False") = "True" Then
            Dim sTileMode As String
            sTileMode = iniFile.GetString("AutoCad.Mode.F" & iList, "Tilemode", "")
            If sTileMode <> "" Then
                Try
                    ' TILEMODE is 1 in model space and 0 when a layout is current. A non-numeric
                    ' Tilemode setting, or a failure reading the variable, fails the check.
                    Dim sTileModeFile = odaApp.ActiveDocument.GetVariable("TILEMODE")
                    If CInt(sTileMode) = 0 Then
                        strReportText = "<tr><td class=""nmiddle""><b>Sparad i Layout</b></td>"
                    ElseIf CInt(sTileMode) = 1 Then
                        strReportText = "<tr><td class=""nmiddle""><b>Sparad i Model</b></td>"
                    End If
                    ' Both sides go through CInt, so the variable's value is compared as an
                    ' integer whatever type GetVariable returns it as.
                    If CInt(sTileMode) <> CInt(sTileModeFile) Then
                        strReportText = strReportText & "<td class=""wmiddle""><img src=cancel.gif><font color=red>Nej</font></td></tr>"
                        noErrors = noErrors + 1
                    Else
                        strReportText = strReportText & "<td class=""wmiddle""><font color=green><img src=ok.gif>Ja</font></td></tr>"
                    End If
                Catch ex As Exception
                    ' A Tilemode setting that CInt rejects throws before any label is set, which
                    ' is when the generic Tilemode label is used; CheckFailed's text is then
                    ' followed by the closing tags.
                    If strReportText = "" Then strReportText = "<tr><td class=""nmiddle""><b>Tilemode</b></td>"
                    strReportText = strReportText & CheckFailed & ".</font></td></tr>"
                    noErrors = noErrors + 1
                End Try
            End If
            If strReportText <> "" Then
                If noErrors <> 0 Or ShowAll Then
                    ReportList(iPos) = ReportList(iPos) & strReportText
                End If
                FileListErrors(iPos) = FileListErrors(iPos) + noErrors
            End If
        End If
        noOfglobalErrors = noOfglobalErrors + noErrors

    End Sub

    ''' <summary>
    ''' Checks each selected layout's paper size against a numbered list of allowed sizes in the
    ''' AutoCad.Format.F&lt;iList&gt; section. Model is tested only when the Model setting is True,
    ''' and every other layout only when Layout is True; both default to True. Failing layouts are
    ''' listed by name in one red cell.
    ''' </summary>
    Private Sub CheckFormat(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim i As Integer
        Dim iPos2 As Integer
        Dim noErrors As Integer = 0
        Dim strError As String
        strError = ""
        If iniFile.GetString("AutoCad.Format", "AutoCad.Format.F" & iList, "False") = "True" Then
            strError = "<tr><td class=""nmiddle""><b>Format (pappersstorlek)</b></td>"
            Dim strX As String
            Dim tolerance As Integer
            ' Tolerance defaults to 0, so sizes must then match exactly. It is parsed outside the
            ' Try, so a value CInt cannot convert throws out of this method.
            tolerance = CInt(iniFile.GetString("AutoCad.Format.F" & iList, "Tolerance", "0"))
            Dim strToModelCheck As String
            Dim strToLayoutCheck As String
            strToModelCheck = iniFile.GetString("AutoCad.Format.F" & iList, "Model", "True")
            strToLayoutCheck = iniFile.GetString("AutoCad.Format.F" & iList, "Layout", "True")
            Dim ilX As Integer
            Dim ilY As Integer
            Try
                Dim odaLayout As OdaX.IAcadLayout
                Dim size1, size2 As Double
                ' Any exception ends the loop. Layouts already flagged keep their error, and the
                ' remaining ones are not checked; with none flagged, the check fails.
                For Each odaLayout In odaApp.ActiveDocument.Layouts
                    If (strToModelCheck = "True" And UCase(odaLayout.Name) = "MODEL") Or (strToLayoutCheck = "True" And UCase(odaLayout.Name) <> "MODEL") Then
                        odaLayout.GetPaperSize(size1, size2)
                        i = 1
                        ' Allowed sizes live under keys 1, 2, 3 and so on, each as width,height.
                        ' The first missing or empty key ends the list, so the numbering must have
                        ' no gaps.
                        strX = iniFile.GetString("AutoCad.Format.F" & iList, CStr(i), "")
                        Dim treffad As Boolean = False
                        Do While strX <> ""
                            ' InStr is one-based: for 420,297 it returns 4, so Substring(0, 3)
                            ' gives 420 and Substring(4) gives 297. Entries without a comma are
                            ' skipped.
                            iPos2 = InStr(strX, ",")
                            If iPos2 > 0 Then
                                ilX = CInt(strX.Substring(0, iPos2 - 1))
                                ilY = CInt(strX.Substring(iPos2))

                                ' Both dimensions must lie within the tolerance in the listed
                                ' order, so 297,420 does not match a 420 x 297 sheet. Example:
                                ' with tolerance 1, paper of 419.6 x 297.2 matches 420,297. All
                                ' entries are scanned even after a hit.
                                If Math.Abs(ilX - size1) <= tolerance And Math.Abs(ilY - size2) <= tolerance Then
                                    treffad = True
                                End If
                            End If
                            i = i + 1
                            strX = iniFile.GetString("AutoCad.Format.F" & iList, CStr(i), "")
                        Loop

                        ' As in the layer check, only the first failing layout counts an error;
                        ' the others are appended to its list.
                        If (treffad = False) Then
                            If noErrors = 0 Then
                                strError = strError & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande layouter är i fel format: " & odaLayout.Name
                                noErrors = noErrors + 1
                            Else
                                strError = strError & ", " & odaLayout.Name
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                If noErrors = 0 Then
                    strError = strError & CheckFailed
                    noErrors = noErrors + 1
                End If
            End Try
            ' When every layout passes, nothing follows the label yet, so the green cell completes
            ' the row. Otherwise the open red list, or CheckFailed's text, is closed here.
            If noErrors = 0 Then
                strError = strError & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga layouter i godkänt format.</font></td></tr>"
            Else
                strError = strError & ".</font></td></tr>"
            End If
            If noErrors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & strError
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noErrors

    End Sub

    ''' <summary>
    ''' Takes block names from keys 1, 2, ... of AutoCad.Blocktype.F&lt;iList&gt; and finds
    ''' same-named document blocks, ignoring case. Each match is checked against the name's .Type
    ''' key: XREF requires IsXRef to be True, and INSERT requires it to be False. A found block with
    ''' an empty or other Type is not checked but still counts as found.
    ''' </summary>
    Private Sub CheckBlockType(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim noErrors As Integer = 0
        Dim strError As String
        strError = ""


        If iniFile.GetString("AutoCad.Blocktype", "AutoCad.Blocktype.F" & iList, "False") = "True" Then
            Dim lBlockFound As Boolean
            lBlockFound = False
            Dim iCounter As Integer
            iCounter = 1
            Dim sBlockName As String
            sBlockName = iniFile.GetString("AutoCad.Blocktype.F" & iList, CStr(iCounter), "")
            Dim strType As String
            ' Keys are read in order until the first empty one; names that match no block are
            ' passed over without a message.
            While Not sBlockName = ""
                For Each blk As OdaX.IAcadBlock In odaApp.ActiveDocument.Blocks
                    If UCase(sBlockName) = UCase(blk.Name) Then
                        lBlockFound = True
                        strType = iniFile.GetString("AutoCad.Blocktype.F" & iList, CStr(iCounter) & ".Type", "")
                        If Not strType = "" Then
                            If UCase(strType) = "XREF" Then
                                ' Messages are joined with <br> inside one cell; the separator is
                                ' added before each XREF or INSERT check.
                                If strError <> "" Then
                                    strError = strError & "<br>"
                                End If
                                If Not blk.IsXRef Then
                                    ' Only the first wrong type counts an error, though each wrong
                                    ' block gets its own message.
                                    If noErrors = 0 Then
                                        noErrors = noErrors + 1
                                    End If
                                    strError = strError & "<font color=red><img src=cancel.gif>Block " & sBlockName & " har infogningsteknik Insert.</font>"
                                Else
                                    If ShowAll Then
                                        strError = strError & "<font color=green><img src=ok.gif>Block " & sBlockName & " har infogningsteknik XRef.</font>"
                                    End If
                                End If
                            ElseIf UCase(strType) = "INSERT" Then
                                If strError <> "" Then
                                    strError = strError & "<br>"
                                End If
                                If blk.IsXRef Then
                                    If noErrors = 0 Then
                                        noErrors = noErrors + 1
                                    End If
                                    strError = strError & "<font color=red><img src=cancel.gif>Block " & sBlockName & " har infogningsteknik XRef.</font>"
                                Else
                                    If ShowAll Then
                                        strError = strError & "<font color=green><img src=ok.gif>Block " & sBlockName & " har infogningsteknik Insert.</font>"
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                iCounter = iCounter + 1
                sBlockName = iniFile.GetString("AutoCad.Blocktype.F" & iList, CStr(iCounter), "")
            End While
            ' With no configured block present at all, the row becomes a single red message and
            ' one error. Otherwise the gathered messages are wrapped in the labelled cell.
            If Not lBlockFound Then
                strError = "<tr><td class=""nmiddle""><b>Blocktyp (infogningsteknik)</b></td>" & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade inget block att kontrollera infogningsteknik på.</font></td></tr>"
                noErrors = noErrors + 1
            Else
                strError = "<tr><td class=""nmiddle""><b>Blocktyp (infogningsteknik)</b></td>" & "<td class=""wmiddle"">" & strError & "</td></tr>"
            End If
            If noErrors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & strError
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noErrors
    End Sub

    ''' <summary>
    ''' For each document block, every configured name under keys 1, 2, ... of
    ''' AutoCad.Attributes.F&lt;iList&gt; is compared case-insensitively, so messages follow the
    ''' document's block order. A matching block must define an attribute tag for each of its
    ''' &lt;n&gt;.Value.1, &lt;n&gt;.Value.2, ... keys, which are read until the first empty one.
    ''' </summary>
    Private Sub CheckAttributes(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)
        Dim noErrors As Integer = 0
        Dim strError As String
        strError = ""
        Dim rc As Boolean
        If iniFile.GetString("AutoCad.Attributes", "AutoCad.Attributes.F" & iList, "False") = "True" Then
            Dim lBlockFound As Boolean
            lBlockFound = False
            Dim sBlockNamn As String
            Dim sBlockAttrib As String
            Dim iCounter, iCounterAt, iCounter2 As Integer
            For Each blk As OdaX.IAcadBlock In odaApp.ActiveDocument.Blocks
                iCounter = 1
                sBlockNamn = iniFile.GetString("AutoCad.Attributes.F" & iList, CStr(iCounter), "")
                While Not sBlockNamn = ""
                    If UCase(sBlockNamn) = UCase(blk.Name) Then
                        lBlockFound = True
                        If strError <> "" Then
                            strError = strError & "<br>"
                        End If
                        iCounterAt = 1
                        sBlockAttrib = iniFile.GetString("AutoCad.Attributes.F" & iList, CStr(iCounter) & ".Value." & CStr(iCounterAt), "")
                        ' rc starts True, so a listed block with no Value keys passes.
                        rc = True
                        While Not sBlockAttrib = ""
                            rc = False
                            ' Each required tag is looked up among the block definition's
                            ' AcDbAttributeDefinition entities, comparing TagString
                            ' case-insensitively; other entities are ignored.
                            For iCounter2 = 0 To blk.Count - 1
                                If CType(blk.Item(iCounter2), OdaX.IAcadEntity).ObjectName = "AcDbAttributeDefinition" Then
                                    If UCase(CType(blk.Item(iCounter2), OdaX.AcadEntity).TagString) = UCase(sBlockAttrib) Then
                                        rc = True
                                    End If
                                End If
                            Next
                            ' The first missing tag marks the block wrong and stops checking its
                            ' remaining tags; only the first wrong block counts an error.
                            If Not rc Then
                                If noErrors = 0 Then
                                    noErrors = noErrors + 1
                                End If
                                strError = strError & "<font color=red><img src=cancel.gif>Block " & sBlockNamn & " felaktigt.</font>"
                                Exit While
                            Else
                                iCounterAt = iCounterAt + 1
                                sBlockAttrib = iniFile.GetString("AutoCad.Attributes.F" & iList, CStr(iCounter) & ".Value." & CStr(iCounterAt), "")
                            End If
                        End While
                        ' rc is still True here only when every listed tag was found.
                        If rc AndAlso ShowAll Then
                            strError = strError & "<font color=green><img src=ok.gif>Block " & sBlockNamn & " ok.</font>"
                        End If
                    End If
                    iCounter = iCounter + 1
                    sBlockNamn = iniFile.GetString("AutoCad.Attributes.F" & iList, CStr(iCounter), "")
                End While
            Next
            ' As in the block type check, a single red message forms the row when no listed block
            ' exists in the document.
            If Not lBlockFound Then
                strError = "<tr><td class=""nmiddle""><b>Attribut i blocket</b></td>" & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade inget block att kontrollera attribut på.</font></td></tr>"
                noErrors = noErrors + 1
            Else
                strError = "<tr><td class=""nmiddle""><b>Attribut i blocket</b></td>" & "<td class=""wmiddle"">" & strError & "</td></tr>"
            End If
            If noErrors <> 0 Or ShowAll Then
                ReportList(iPos) = ReportList(iPos) & strError
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + noErrors
        End If
        noOfglobalErrors = noOfglobalErrors + noErrors
    End Sub

End Class
