' Checks the active drawing against approved lists and adds HTML table rows to one file's report.
' CheckText walks every layout, reading model space directly and making each paper layout active
' before reading its paper space. In each space it tests text and mtext entities, first for
' approved fonts and then, separately, for approved heights. CheckLayernames compares layer names
' with a supplied list. Every check writes into slot iPos of ReportList and FileListErrors, adds
' its error count to noOfglobalErrors, and writes passing rows only when ShowAll is set.
Option Strict Off
Option Explicit On

Imports System
Partial Public Class FormMain
	Inherits System.Windows.Forms.Form


    ' ############################################################################################
    '  DENNA SUBRUTIN GÖR ENDAST FONT KONTROLL
    ' ############################################################################################
    Private Sub CheckText(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal iList As Integer, ByVal iPos As Integer)

        ' ReportList and FileListErrors are arrays, so writes to their iPos element reach the
        ' caller even though they are passed ByVal. The font half and the size half reuse these
        ' locals. Each half counts at most one error, because the counter only rises when the
        ' first offending item opens the red result cell.
        Dim strFont, strFontList As String
        Dim iNoOfErrors As Integer
        Dim i As Integer

        ' Entities are assigned to these typed variables only after their ObjectName has been
        ' tested, so the typed properties are read from matching objects.
        Dim itxt As OdaX.IAcadText
        Dim mtxt As OdaX.IAcadMText

        Dim txtstyle As OdaX.IAcadTextStyle

        Dim FontName As String = ""
        Dim bBold As Boolean
        Dim bItalic As Boolean
        Dim iCharSet As Long
        Dim iPitch As Long

        Dim iRet As Integer
        ' Under Option Strict Off, entities are handled late-bound through this Object, and
        ' ObjectName is resolved at run time.
        Dim x As Object

        ' Holds the distinct offending font names already written into the row, so a repeated font
        ' is not listed twice. Because it starts empty, UBound returns -1 and the duplicate search
        ' runs zero times.
        Dim arrFontList() As String = {}
        Dim bIsFoundInArray As Boolean
        Dim bIsFontApproved As Boolean

        Dim dFontSize As Double
        Dim fTol As Double

        ' LTSCALE comes back as Object and is only used to divide model-space heights in the size
        ' check.
        Dim ltscale As Object

        Dim entity As Object

        Dim modelSpace As OdaX.IAcadModelSpace
        Dim layouts As OdaX.IAcadLayouts
        Dim layout As OdaX.IAcadLayout
        Dim paperSpace As OdaX.IAcadPaperSpace


        ' The font check runs only when this list's key reads exactly "True". The default "False"
        ' turns the check off when the key is missing.
        If iniFile.GetString("AutoCad.Text", "AutoCad.Text.Font.F" & iList, "False") = "True" Then

            ' ######################
            ' KONTROLLERA TEXTFONT
            ' ######################
            strFont = ""
            iNoOfErrors = 0
            ' The row opens with its label cell; one result cell and the closing tags are added
            ' after the walk.
            strFontList = "<tr><td class=""nmiddle""><b>Fonter (godkända)</b></td>"

            ' An exception here ends the walk without a report of its own, and the row is closed
            ' with whatever was found up to that point.
            Try

                ' Model space is read directly. Any other layout is made active first, since
                ' PaperSpace returns the paper space of the active layout.
                layouts = odaApp.ActiveDocument.Layouts

                For Each layout In layouts

                    If layout.Name.ToUpper = "MODEL" Then

                        ' FÖR ALLA ENTITY I SPACEN...
                        modelSpace = odaApp.ActiveDocument.ModelSpace
                        ' Only AcDbText and AcDbMText entities take part. Any other entity leaves
                        ' bIsFoundInArray False and is passed over by the test at the end of the
                        ' loop body.
                        For Each x In modelSpace


                            ' Here bIsFoundInArray first marks that the entity is text; further
                            ' down it is reused to mean the font name is already in arrFontList.
                            bIsFoundInArray = False
                            ' OM OBJEKTET ÄR EN TEXT
                            '------------------------
                            If x.ObjectName = "AcDbText" Then

                                bIsFoundInArray = True

                                itxt = x

                                ' LETA UPP FONTEN OCH KONTROLLERA MOT FONTLIST
                                '----------------------------------------------
                                bIsFontApproved = False
                                ' The entity's style name is matched against the text styles
                                ' without regard to case, and the search stops at the first match.
                                For Each txtstyle In odaApp.ActiveDocument.TextStyles

                                    If UCase(itxt.StyleName) = UCase(txtstyle.Name) Then


                                        ' GetFont fills its arguments by reference; only FontName
                                        ' is used afterwards.
                                        txtstyle.GetFont(FontName, bBold, bItalic, iCharSet, iPitch)

                                        ' OBS! SOM FONTNAMN ANVÄNDES INTE TextStyle.Font.Name utan TextStyle.FontFile
                                        '-------------------------------------------------------------------------------------
                                        If FontName = "" Then
                                            ' When the typeface is empty, the font file name is
                                            ' used instead. For "romans.shx", InStr finds ".SHX"
                                            ' at position 7 and Substring(0, 6) keeps "romans"; a
                                            ' file name without the extension is used whole.
                                            iRet = InStr(UCase(txtstyle.FontFile), ".SHX", CompareMethod.Text)
                                            If iRet > 0 Then
                                                FontName = txtstyle.FontFile.Substring(0, iRet - 1) ' DRAR IFRÅN .SHX
                                            Else
                                                FontName = txtstyle.FontFile
                                            End If

                                        End If


                                        ' Approved names are read from this list's section under
                                        ' keys 1, 2, 3 and so on, stopping at the first empty
                                        ' value. The comparison ignores case, and a match ends the
                                        ' scan at once.
                                        i = 1
                                        strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Do While strFont <> ""

                                            If UCase(strFont) = UCase(FontName) Then
                                                bIsFontApproved = True
                                                Exit Do
                                            End If

                                            i = i + 1
                                            strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Loop

                                        ' Leaving the style loop here keeps FontName from the
                                        ' first matching style.
                                        Exit For  ' STRUNTA I ÖVRIGA TEXTSTYLES

                                    End If
                                Next

                            End If

                            ' OM OBJEKTET ÄR EN MTEXT
                            '------------------------
                            If x.ObjectName = "AcDbMText" Then

                                bIsFoundInArray = True

                                ' MText goes through the same style lookup, extension stripping
                                ' and approved-name scan as single-line text.
                                mtxt = x

                                ' LETA UPP FONTEN OCH KONTROLLERA MOT FONTLIST
                                '----------------------------------------------
                                bIsFontApproved = False


                                For Each txtstyle In odaApp.ActiveDocument.TextStyles

                                    If UCase(mtxt.StyleName) = UCase(txtstyle.Name) Then

                                        txtstyle.GetFont(FontName, bBold, bItalic, iCharSet, iPitch)

                                        If FontName = "" Then
                                            iRet = InStr(UCase(txtstyle.FontFile), ".SHX", CompareMethod.Text)
                                            If iRet > 0 Then
                                                FontName = txtstyle.FontFile.Substring(0, iRet - 1) ' DRAR IFRÅN .SHX
                                            Else
                                                FontName = txtstyle.FontFile
                                            End If

                                        End If


                                        i = 1
                                        strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Do While strFont <> ""

                                            If UCase(strFont) = UCase(FontName) Then
                                                bIsFontApproved = True
                                                Exit Do
                                            End If

                                            i = i + 1
                                            strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Loop

                                        Exit For  ' STRUNTA I ÖVRIGA TEXTSTYLES

                                    End If
                                Next

                            End If

                            ' NU FORTSÄTTER FONTKONTROLLEN 
                            '------------------------------
                            If bIsFoundInArray And Not bIsFontApproved Then
                                ' From here bIsFoundInArray means "already listed". The scan over
                                ' arrFontList does not stop early, and a new name grows the array
                                ' by one with ReDim Preserve.
                                bIsFoundInArray = False
                                For i = 0 To UBound(arrFontList)
                                    If arrFontList(i) = FontName Then
                                        bIsFoundInArray = True
                                    End If
                                Next i
                                If Not bIsFoundInArray Then
                                    ReDim Preserve arrFontList(UBound(arrFontList) + 1)
                                    arrFontList(UBound(arrFontList)) = FontName
                                End If

                                ' The first offending font opens the red cell and sets the count
                                ' to 1, and later fonts add ", name" only when new. For example,
                                ' unapproved fonts romans, romans, txt give ": romans, txt" and
                                ' one error. Names are HTML-encoded before going into the report.
                                If iNoOfErrors = 0 Then
                                    strFontList = strFontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fonter: " & System.Net.WebUtility.HtmlEncode(FontName)
                                    iNoOfErrors = iNoOfErrors + 1
                                Else

                                    If bIsFoundInArray = False Then
                                        strFontList = strFontList & ", " & System.Net.WebUtility.HtmlEncode(FontName)
                                    End If
                                End If

                            End If

                        Next x


                    Else
                        ' Setting ActiveLayout changes the document. After the walk, the document
                        ' is left on the last paper layout visited.
                        odaApp.ActiveDocument.ActiveLayout = layout

                        paperSpace = odaApp.ActiveDocument.PaperSpace

                        ' Repeats the model-space logic for the paper space of the now active
                        ' layout. It shares arrFontList and the counter, so a font is listed once
                        ' across all layouts.
                        For Each x In paperSpace


                            bIsFoundInArray = False
                            ' OM OBJEKTET ÄR EN TEXT
                            '------------------------
                            If x.ObjectName = "AcDbText" Then

                                bIsFoundInArray = True

                                itxt = x

                                ' LETA UPP FONTEN OCH KONTROLLERA MOT FONTLIST
                                '----------------------------------------------
                                bIsFontApproved = False
                                For Each txtstyle In odaApp.ActiveDocument.TextStyles

                                    If UCase(itxt.StyleName) = UCase(txtstyle.Name) Then


                                        txtstyle.GetFont(FontName, bBold, bItalic, iCharSet, iPitch)

                                        ' OBS! SOM FONTNAMN ANVÄNDES INTE TextStyle.Font.Name utan TextStyle.FontFile
                                        '-------------------------------------------------------------------------------------
                                        If FontName = "" Then
                                            iRet = InStr(UCase(txtstyle.FontFile), ".SHX", CompareMethod.Text)
                                            If iRet > 0 Then
                                                FontName = txtstyle.FontFile.Substring(0, iRet - 1) ' DRAR IFRÅN .SHX
                                            Else
                                                FontName = txtstyle.FontFile
                                            End If

                                        End If


                                        i = 1
                                        strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Do While strFont <> ""

                                            If UCase(strFont) = UCase(FontName) Then
                                                bIsFontApproved = True
                                                Exit Do
                                            End If

                                            i = i + 1
                                            strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Loop

                                        Exit For  ' STRUNTA I ÖVRIGA TEXTSTYLES

                                    End If
                                Next

                            End If

                            ' OM OBJEKTET ÄR EN MTEXT
                            '------------------------
                            If x.ObjectName = "AcDbMText" Then

                                bIsFoundInArray = True

                                mtxt = x

                                ' LETA UPP FONTEN OCH KONTROLLERA MOT FONTLIST
                                '----------------------------------------------
                                bIsFontApproved = False


                                For Each txtstyle In odaApp.ActiveDocument.TextStyles

                                    If UCase(mtxt.StyleName) = UCase(txtstyle.Name) Then

                                        txtstyle.GetFont(FontName, bBold, bItalic, iCharSet, iPitch)

                                        If FontName = "" Then
                                            iRet = InStr(UCase(txtstyle.FontFile), ".SHX", CompareMethod.Text)
                                            If iRet > 0 Then
                                                FontName = txtstyle.FontFile.Substring(0, iRet - 1) ' DRAR IFRÅN .SHX
                                            Else
                                                FontName = txtstyle.FontFile
                                            End If

                                        End If


                                        i = 1
                                        strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Do While strFont <> ""

                                            If UCase(strFont) = UCase(FontName) Then
                                                bIsFontApproved = True
                                                Exit Do
                                            End If

                                            i = i + 1
                                            strFont = iniFile.GetString("AutoCad.Text.Font.F" & iList, i, "")
                                        Loop

                                        Exit For  ' STRUNTA I ÖVRIGA TEXTSTYLES

                                    End If
                                Next

                            End If

                            ' NU FORTSÄTTER FONTKONTROLLEN 
                            '------------------------------
                            If bIsFoundInArray And Not bIsFontApproved Then
                                bIsFoundInArray = False
                                For i = 0 To UBound(arrFontList)
                                    If arrFontList(i) = FontName Then
                                        bIsFoundInArray = True
                                    End If
                                Next i
                                If Not bIsFoundInArray Then
                                    ReDim Preserve arrFontList(UBound(arrFontList) + 1)
                                    arrFontList(UBound(arrFontList)) = FontName
                                End If

                                If iNoOfErrors = 0 Then
                                    strFontList = strFontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fonter: " & System.Net.WebUtility.HtmlEncode(FontName)
                                    iNoOfErrors = iNoOfErrors + 1
                                Else

                                    If bIsFoundInArray = False Then
                                        strFontList = strFontList & ", " & System.Net.WebUtility.HtmlEncode(FontName)
                                    End If
                                End If

                            End If

                        Next x

                    End If

                Next layout

            Catch ex As Exception

            End Try

            ' With no offending font, the green cell closes the row. Otherwise only a period and
            ' the closing tags are added to the open red cell.
            If iNoOfErrors = 0 Then ' ALLT GODKÄNT
                strFontList = strFontList & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga fonter godkända.</font></td></tr>"
            Else
                strFontList = strFontList & ".</font></td></tr>"
            End If


            ' The row is added when it reports an error, or when ShowAll asks for passing rows
            ' too.
            If Not (iNoOfErrors = 0 And Not ShowAll) Then
                ReportList(iPos) = ReportList(iPos) & strFontList
            End If

            FileListErrors(iPos) = FileListErrors(iPos) + iNoOfErrors


        End If


        ' This runs even when the font check is off; iNoOfErrors then still holds its default of
        ' zero, so the total is unchanged.
        noOfglobalErrors = noOfglobalErrors + iNoOfErrors

        ' #######################################
        ' KONTROLLERA TEXTSTORLEK
        ' #######################################
        iNoOfErrors = 0
        strFont = ""
        strFontList = ""
        ' Counter, row text and arrFontList are reset, so offending fonts from above do not hide
        ' offending sizes. ReDim to -1 leaves an empty array whose UBound is -1.
        ReDim arrFontList(-1)
        ' The size check has its own switch key, read the same way as the font switch.
        If iniFile.GetString("AutoCad.Text", "AutoCad.Text.Size.F" & iList, "False") = "True" Then

            strFontList = strFontList & "<tr><td class=""nmiddle""><b>Fontstorlekar (godkända)</b></td>"


            Try

                ' The setting text is converted implicitly to Double, and the default "0" demands
                ' an exact match after rounding. If the text cannot be converted, the exception
                ' skips the whole walk, and the check fails.
                fTol = iniFile.GetString("AutoCad.Text.Size.F" & iList, "Tolerance", "0")

                layouts = odaApp.ActiveDocument.Layouts

                For Each layout In layouts

                    If layout.Name.ToUpper = "MODEL" Then
                        ' LTSCALE is read only for model space: model-space heights are divided by
                        ' it, while paper-space heights are used as they are.
                        ltscale = odaApp.ActiveDocument.GetVariable("LTSCALE")

                        ' FÖR ALLA ENTITY I SPACEN...
                        modelSpace = odaApp.ActiveDocument.ModelSpace
                        For Each entity In modelSpace

                            bIsFoundInArray = False
                            bIsFontApproved = False

                            ' OM OBJEKTET ÄR EN TEXT
                            '------------------------
                            If entity.ObjectName = "AcDbText" Then

                                bIsFoundInArray = True

                                ' Height is divided by LTSCALE and rounded to one decimal; for
                                ' example, a height of 250 with LTSCALE 100 is checked as 2.5.
                                itxt = entity

                                ' kontrollera så höjden är inom toleransramarna
                                '-----------------------------------------------
                                dFontSize = Math.Round(itxt.Height / ltscale, 1)


                                ' Every approved size under keys 1, 2, 3 and so on is compared,
                                ' with no stop at a match. A size passes when it lies within fTol
                                ' of any entry; with tolerance 0 that means an exact match of the
                                ' rounded value, such as 2.5 against "2.5". Each entry goes
                                ' through CDbl, so a non-numeric entry throws and sends control to
                                ' the Catch below.
                                i = 1
                                strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Do While strFont <> ""

                                    If System.Math.Abs(dFontSize - CDbl(strFont)) <= fTol Then
                                        bIsFontApproved = True

                                    End If

                                    i = i + 1
                                    strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Loop


                            End If


                            ' OM OBJEKTET ÄR EN MTEXT
                            '------------------------
                            If entity.ObjectName = "AcDbMText" Then

                                bIsFoundInArray = True

                                ' MText heights are scaled and rounded the same way before the
                                ' same scan.
                                mtxt = entity

                                ' kontrollera så höjden är inom toleransramarna
                                '-----------------------------------------------
                                dFontSize = Math.Round(mtxt.Height / ltscale, 1)

                                i = 1
                                strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Do While strFont <> ""

                                    If System.Math.Abs(dFontSize - CDbl(strFont)) <= fTol Then
                                        bIsFontApproved = True
                                    End If

                                    i = i + 1
                                    strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Loop


                            End If

                            ' NU FORTSÄTTER STORLKEKONTROLLEN om nodvändigt
                            '-------------------------------------------
                            If bIsFoundInArray And Not bIsFontApproved Then
                                ' Sizes are kept as text in arrFontList: the Double is stored
                                ' through an implicit conversion and compared with CStr. The same
                                ' rounded size therefore matches and is listed once.
                                bIsFoundInArray = False
                                For i = 0 To UBound(arrFontList)
                                    If arrFontList(i) = CStr(dFontSize) Then
                                        bIsFoundInArray = True
                                    End If
                                Next i
                                If Not bIsFoundInArray Then
                                    ReDim Preserve arrFontList(UBound(arrFontList) + 1)
                                    arrFontList(UBound(arrFontList)) = dFontSize
                                End If

                                ' As with fonts, the first offending size opens the red cell and
                                ' sets the count to 1; later distinct sizes are appended in their
                                ' text form. Sizes are numbers and are not HTML-encoded.
                                If iNoOfErrors = 0 Then
                                    strFontList = strFontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fontstorlekar: " & dFontSize
                                    iNoOfErrors = iNoOfErrors + 1
                                Else
                                    If bIsFoundInArray = False Then
                                        strFontList = strFontList & ", " & dFontSize
                                    End If
                                End If

                            End If

                        Next entity

                    Else

                        odaApp.ActiveDocument.ActiveLayout = layout

                        paperSpace = odaApp.ActiveDocument.PaperSpace
                        ' Paper-space heights are rounded without dividing by LTSCALE, so a height
                        ' of 2.54 is checked as 2.5.
                        For Each entity In paperSpace

                            bIsFoundInArray = False
                            bIsFontApproved = False

                            ' OM OBJEKTET ÄR EN TEXT
                            '------------------------
                            If entity.ObjectName = "AcDbText" Then

                                bIsFoundInArray = True

                                itxt = entity

                                ' kontrollera så höjden är inom toleransramarna
                                '-----------------------------------------------
                                dFontSize = Math.Round(itxt.Height, 1)

                                i = 1
                                strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Do While strFont <> ""

                                    If System.Math.Abs(dFontSize - CDbl(strFont)) <= fTol Then
                                        bIsFontApproved = True

                                    End If

                                    i = i + 1
                                    strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Loop


                            End If


                            ' OM OBJEKTET ÄR EN MTEXT
                            '------------------------
                            If entity.ObjectName = "AcDbMText" Then

                                ' Paper-space MText is also checked on its raw height rounded to
                                ' one decimal.
                                bIsFoundInArray = True

                                mtxt = entity

                                ' kontrollera så höjden är inom toleransramarna
                                '-----------------------------------------------
                                dFontSize = Math.Round(mtxt.Height, 1)

                                i = 1
                                strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Do While strFont <> ""

                                    If System.Math.Abs(dFontSize - CDbl(strFont)) <= fTol Then
                                        bIsFontApproved = True
                                    End If

                                    i = i + 1
                                    strFont = iniFile.GetString("AutoCad.Text.Size.F" & iList, i, "")
                                Loop


                            End If

                            ' NU FORTSÄTTER STORLKEKONTROLLEN om nodvändigt
                            '-------------------------------------------
                            If bIsFoundInArray And Not bIsFontApproved Then
                                bIsFoundInArray = False
                                For i = 0 To UBound(arrFontList)
                                    If arrFontList(i) = CStr(dFontSize) Then
                                        bIsFoundInArray = True
                                    End If
                                Next i
                                If Not bIsFoundInArray Then
                                    ReDim Preserve arrFontList(UBound(arrFontList) + 1)
                                    arrFontList(UBound(arrFontList)) = dFontSize
                                End If

                                If iNoOfErrors = 0 Then
                                    strFontList = strFontList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Hittade följande ej godkända fontstorlekar: " & dFontSize
                                    iNoOfErrors = iNoOfErrors + 1
                                Else
                                    If bIsFoundInArray = False Then
                                        strFontList = strFontList & ", " & dFontSize
                                    End If
                                End If

                            End If

                        Next entity
                    End If
                Next layout



            Catch ex As Exception
                ' If the walk fails before any offending size, the shared CheckFailed text is
                ' added and counted as one error. If an error was already recorded, the row keeps
                ' the sizes found so far.
                If iNoOfErrors = 0 Then
                    strFontList = strFontList & CheckFailed
                    iNoOfErrors = iNoOfErrors + 1
                End If
            End Try

            ' After a failure with no prior errors, the count is 1, so the row is closed with the
            ' period and tags after the CheckFailed text.
            If iNoOfErrors = 0 Then ' ALLT GODKÄNT
                strFontList = strFontList & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga fontstorlekar godkända.</font></td></tr>"
            Else
                strFontList = strFontList & ".</font></td></tr>"
            End If

            If Not (iNoOfErrors = 0 And Not ShowAll) Then
                ReportList(iPos) = ReportList(iPos) & strFontList
            End If
            FileListErrors(iPos) = FileListErrors(iPos) + iNoOfErrors
        End If


        ' Adds the size check's count. This is zero when the check is off, since the counter was
        ' reset before the switch was read.
        noOfglobalErrors = noOfglobalErrors + iNoOfErrors


    End Sub


    ' ##################################################
    ' KONTROLLERA LEVERENSLAGERNAMN
    ' ##################################################
    Private Sub CheckLayernames(ByVal ReportList() As String, ByVal FileListErrors() As Integer, ByVal LayerList() As String, ByVal iList As Integer, ByVal iPos As Integer)

        ' CheckLayernames compares every layer of the active drawing with LayerList by exact,
        ' case-sensitive equality and lists unmatched names in one red cell. Like the text checks,
        ' it counts at most one error and adds it to both error totals.
        Dim bIsFound As Boolean
        Dim iNoOfErrors As Integer
        Dim strLayerList As String
        Dim i, ii As Integer
        Dim tmp As String

        iNoOfErrors = 0
        strLayerList = "<tr><td class=""nmiddle""><b>Lager (godkända)</b></td>"

        ' FÖR ALLA LAGER
        '--------------------
        For i = 0 To odaApp.ActiveDocument.Layers.Count - 1

            bIsFound = False
            ' Layers are walked by zero-based index. The name is read once here for the comparison
            ' and read again through Item(i) for the report text.
            tmp = odaApp.ActiveDocument.Layers.Item(i).Name

            ' OM INTE INNEHÅLLER EXTERN REF-INFO (LAYERNAMN INNEHÅLLER "|"
            '-------------------------------------------------------------
            If InStr(tmp, "|") = 0 Then

                ' Layers whose names contain "|" are skipped before this search. For example, with
                ' LayerList {"0"}, layers "0", "Walls" and "X|Walls" give ": Walls" and one error.
                ' An empty LayerList makes every layer without "|" unapproved.
                For ii = 0 To LayerList.Length - 1

                    If tmp = LayerList(ii) Then
                        bIsFound = True
                        Exit For
                    End If

                Next ii

                If Not bIsFound Then
                    ' Unlike the text checks, no duplicate search is made: each unapproved layer
                    ' is appended as it comes, HTML-encoded.
                    If iNoOfErrors = 0 Then
                        strLayerList = strLayerList & "<td class=""wmiddle""><font color=red><img src=cancel.gif>Följande lager är ej godkända: " & System.Net.WebUtility.HtmlEncode(odaApp.ActiveDocument.Layers.Item(i).Name)
                        iNoOfErrors = iNoOfErrors + 1
                    Else
                        strLayerList = strLayerList & ", " & System.Net.WebUtility.HtmlEncode(odaApp.ActiveDocument.Layers.Item(i).Name)
                    End If
                End If
            End If
        Next i


        ' The passing text speaks of checked layers because layers with "|" were not examined.
        If iNoOfErrors = 0 Then ' ALLT GODKÄNT
            strLayerList = strLayerList & "<td class=""wmiddle""><font color=green><img src=ok.gif>Samtliga kontrollerade lager godkända.</font></td></tr>"
        Else
            strLayerList = strLayerList & ".</font></td></tr>"
        End If

        ' As in the text checks, a passing row is written only when ShowAll is set.
        If Not (iNoOfErrors = 0 And Not ShowAll) Then
            ReportList(iPos) = ReportList(iPos) & strLayerList
        End If

        FileListErrors(iPos) = FileListErrors(iPos) + iNoOfErrors

        ' The same count goes to both the per-file slot and the global total.
        noOfglobalErrors = noOfglobalErrors + iNoOfErrors

    End Sub


End Class
