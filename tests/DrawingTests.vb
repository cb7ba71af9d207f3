Imports TeighaX

''' <summary>
''' The drawing content check, run as ButtonStart_Click runs it, through the CAD stand-in, on
''' drawings in folder top/A (list 1) and top/B (list 2).
''' </summary>
Public Class DrawingTests

    ''' <summary>
    ''' Writes a drawing in the stand-in's text form; fields are given separated by commas.
    ''' </summary>
    Private Shared Sub Drawing(ByVal d As Driver, ByVal name As String, ParamArray items() As String)
        ' Each comma becomes a Tab, the stub's field separator, so "VAR,LTSCALE,50" becomes the
        ' three fields VAR, LTSCALE and 50; an item can't hold a literal comma.
        d.Write(Path.Combine("top", name), items.Select(Function(item) item.Replace(",", vbTab)).ToArray())
    End Sub

    ''' <summary>
    ''' The spec's switch lines for a check: [AutoCad] AutoCad.X=True and [AutoCad.X]
    ''' AutoCad.X.F1=True (and F2), then the settings of each list given.
    ''' </summary>
    Private Shared Function Check(ByVal name As String, ByVal sub1 As String, ByVal lists As Integer, ParamArray settings() As String) As String()
        ' For Check("Versions", ".Minversion", 2, "Version=27") the lines are [AutoCad],
        ' AutoCad.Versions=True, [AutoCad.Versions], AutoCad.Versions.Minversion.F1=True, the same
        ' for F2, then [AutoCad.Versions.Minversion.F1] and [AutoCad.Versions.Minversion.F2], each
        ' followed by Version=27.
        Dim lines As New List(Of String) From {"[AutoCad]", "AutoCad." & name & "=True", "[AutoCad." & name & "]"}
        For i As Integer = 1 To lists
            lines.Add("AutoCad." & name & sub1 & ".F" & i & "=True")
        Next
        ' Every list gets the same settings, so with two lists list 2 is checked against the same
        ' values as list 1.
        For i As Integer = 1 To lists
            lines.Add("[AutoCad." & name & sub1 & ".F" & i & "]")
            lines.AddRange(settings)
        Next
        Return lines.ToArray()
    End Function

    ''' <summary>
    ''' Runs CheckAutoCad as ButtonStart_Click does, after LoadFoldersAndFiles.
    ''' </summary>
    Private Shared Sub Run(ByVal d As Driver, ByVal showAll As Boolean, ParamArray checks()() As String)
        d.Write("f1.txt", "/A/")
        d.Write("f2.txt", "/B/")
        ' Checks sharing a name, such as the two Versions checks, each repeat their [AutoCad] and
        ' [AutoCad.X] headers in the spec.
        Dim spec As New List(Of String) From {"[Folders]", "F1=f1.txt", "F2=f2.txt", "[Checks]", "AutoCad=True"}
        For Each lines As String() In checks
            spec.AddRange(lines)
        Next
        d.Prepare(d.Write("spec.ini", spec.ToArray()), showAll)
        d.Invoke("LoadFoldersAndFiles", Path.Combine(d.Folder, "top"), False, 0)
        ' A new TeighaX host is set straight into the form's odaHost and odaApp fields, its own
        ' Application in odaApp, so CheckAutoCad opens the text drawings through the stub.
        Dim host As New OdaHostAppClass
        d.SetField("odaHost", host)
        d.SetField("odaApp", host.Application)
        d.Invoke("CheckAutoCad")
    End Sub

    Private Shared Function Report(ByVal d As Driver, ByVal list As Integer) As String
        ' The list's strings are joined with line feeds so that one Contains or CountOf searches
        ' all of its rows.
        Return String.Join(vbLf, d.Control(Of String())("ReportList" & list))
    End Function

    Private Shared Function Errors(ByVal d As Driver, ByVal list As Integer) As Integer()
        ' One count per file of the list, so {6} means a single drawing with six errors.
        Return d.Control(Of Integer())("FileListErrors" & list)
    End Function

    ''' <summary>
    ''' The report rows and the error count of one drawing in list 1, whatever order the folder gives.
    ''' </summary>
    Private Shared Function Row(ByVal d As Driver, ByVal file As String) As String
        Return d.Control(Of String())("ReportList1")(Index(d, file))
    End Function

    Private Shared Function ErrorsOf(ByVal d As Driver, ByVal file As String) As Integer
        Return Errors(d, 1)(Index(d, file))
    End Function

    Private Shared Function Index(ByVal d As Driver, ByVal file As String) As Integer
        ' Matching "/" & file works whatever the top folder is; no match gives -1, and Row and
        ' ErrorsOf then throw on the array index.
        Return Array.FindIndex(d.Control(Of String())("FileListAll1"), Function(f) f.EndsWith("/" & file))
    End Function

    ''' <summary>
    ''' Six checks on two lists: TILEMODE 0, minimum version 27, versions 27 or 32, scale 1:100 or
    ''' 1:50, INSUNITS 6 described as millimeter, and paper sizes 420x297 or 594x420 with
    ''' Model=False.
    ''' </summary>
    Private Shared ReadOnly SimpleChecks()() As String = {
        Check("Mode", "", 2, "Tilemode=0"),
        Check("Versions", ".Minversion", 2, "Version=27"),
        Check("Versions", ".AllowedVersions", 2, "1=27", "2=32"),
        Check("Scale", "", 2, "1=1:100", "2=1:50"),
        Check("Units", "", 2, "Insunits=6", "Description=millimeter"),
        Check("Format", "", 2, "Model=False", "1=420,297", "2=594,420")}

    <Fact>
    Public Sub ContentCheckReportsEachDrawing()
        Using d As New Driver
            ' pass.dwg meets all six: 32 is at least 27 and allowed, LTSCALE 50 matches 1:50,
            ' INSUNITS is 6, and its only paper layout A3 is 420 by 297.
            Drawing(d, "A/pass.dwg", "DWG,32", "VAR,TILEMODE,0", "VAR,LTSCALE,50", "VAR,INSUNITS,6", "LAYOUT,Model,0,0", "LAYOUT,A3,420,297")
            ' fail.dwg breaks each check: TILEMODE 1, version 24 below 27 and not listed, LTSCALE
            ' 1 matching neither scale, INSUNITS 4, and layout A1 at 841 by 594.
            Drawing(d, "B/fail.dwg", "DWG,24", "VAR,TILEMODE,1", "VAR,LTSCALE,1", "VAR,INSUNITS,4", "LAYOUT,Model,0,0", "LAYOUT,A1,841,594")
            Run(d, True, SimpleChecks)
            Assert.Equal({0}, Errors(d, 1))
            ' With showAll on, each passing check leaves one ok.gif, so six checks give six.
            Assert.Equal(6, Driver.CountOf(Report(d, 1), "ok.gif"))
            Assert.Equal({6}, Errors(d, 2))
            ' The global total sums both lists: 0 from list 1 plus 6 from list 2.
            Assert.Equal(6, d.Control(Of Integer)("noOfglobalErrors"))
            Dim failed As String = Report(d, 2)
            Assert.Contains(Path.Combine(d.Folder, "top/B/fail.dwg"), failed)
            For Each message As String In {"<b>Sparad i Layout</b></td><td class=""wmiddle""><img src=cancel.gif><font color=red>Nej",
                                           "Filen är sparad i en för gammal version.", "Filen är sparad i en ej tillåten version.",
                                           "Felaktig linjeskala (1).", "Felaktig enhet (millimeter).", "Följande layouter är i fel format: A1."}
                Assert.Contains(message, failed)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A file that is not a drawing is reported as one error, and the next file is still checked.
    ''' </summary>
    <Fact>
    Public Sub FileThatCannotBeOpenedIsOneError()
        Using d As New Driver
            ' Its first line holds no Tab, so its only field is not DWG and the stub's
            ' AcadDocument throws InvalidDataException while opening it.
            d.Write("top/A/broken.dwg", "AC1032 binary")
            Drawing(d, "A/pass.dwg", "DWG,32", "VAR,TILEMODE,0", "LAYOUT,Model,0,0")
            Run(d, True, Check("Mode", "", 1, "Tilemode=0"))
            Assert.Contains("<font color=red><img src=cancel.gif>Filen kunde inte öppnas.</font>", Row(d, "broken.dwg"))
            ' The run goes on to pass.dwg after the failure, and its Mode row shows Ja because
            ' TILEMODE is 0.
            Assert.Contains("Ja", Row(d, "pass.dwg"))
            Assert.Equal(1, ErrorsOf(d, "broken.dwg"))
            Assert.Equal(0, ErrorsOf(d, "pass.dwg"))
            Assert.Equal(1, d.Control(Of Integer)("noOfglobalErrors"))
        End Using
    End Sub

    <Fact>
    Public Sub ShowAllOffLeavesPassingRowsOutButCountsErrors()
        Using d As New Driver
            Drawing(d, "A/pass.dwg", "DWG,32", "VAR,TILEMODE,0", "VAR,LTSCALE,50", "VAR,INSUNITS,6", "LAYOUT,Model,0,0", "LAYOUT,A3,420,297")
            Drawing(d, "B/fail.dwg", "DWG,32", "VAR,TILEMODE,1", "VAR,LTSCALE,50", "VAR,INSUNITS,6", "LAYOUT,Model,0,0", "LAYOUT,A3,420,297")
            Run(d, False, SimpleChecks)
            ' With the header cell removed, any bold name cell left would be a file row, and with
            ' showAll off the passing drawing must add none.
            Assert.DoesNotContain("<tr><td class=""nmiddle""><b>", Report(d, 1).Replace("<b>Fil</td>", ""))
            Assert.Equal({0}, Errors(d, 1))
            ' fail.dwg differs from pass.dwg only in TILEMODE, so its row holds just the Mode
            ' failure, with no ok.gif for the five checks it passes, and one error.
            Assert.DoesNotContain("ok.gif", Report(d, 2))
            Assert.Contains("Sparad i Layout", Report(d, 2))
            Assert.Equal({1}, Errors(d, 2))
            Assert.Equal(1, d.Control(Of Integer)("noOfglobalErrors"))
        End Using
    End Sub

    ''' <summary>
    ''' Allowed layers from the list file (xref layers left out), mandatory layers, closed
    ''' polygons on them and the active layer.
    ''' </summary>
    <Fact>
    Public Sub LayerRules()
        Using d As New Driver
            ' The list mixes names with and without |-separated text, a /// line and an empty
            ' line; the test expects 0, A-WALL and A-DOOR to be accepted.
            d.Write("layers.txt", "0|Standard", "///", "", "A-WALL|Väggar", "A-DOOR")
            ' BASE|A-ROOF is an xref layer, so it is not reported as unapproved and does not
            ' satisfy the mandatory A-ROOF; X-BAD is both unlisted and the CLAYER value.
            Drawing(d, "A/plan.dwg", "DWG,32", "VAR,CLAYER,X-BAD", "LAYER,0", "LAYER,A-WALL", "LAYER,X-BAD", "LAYER,BASE|A-ROOF", "LAYER,A-DOOR",
                    "LAYOUT,Model,0,0", "PLINE,Model,A-WALL,1", "PLINE,Model,A-DOOR,1", "PLINE,Model,a-door,0")
            Drawing(d, "A/zok.dwg", "DWG,32", "VAR,CLAYER,0", "LAYER,0", "LAYER,A-WALL", "LAYER,A-DOOR", "LAYER,A-ROOF",
                    "LAYOUT,Model,0,0", "PLINE,Model,A-WALL,1", "PLINE,Model,A-DOOR,1")
            Run(d, True, {"[AutoCad]", "AutoCad.Layers=True", "[AutoCad.Layers]", "AutoCad.Layers.Allowed.F1=True", "AutoCad.Layers.Mandatory.F1=True",
                          "AutoCad.Layers.MandatoryPolygons.F1=True", "AutoCad.Layers.Active.F1=True", "[AutoCad.Layers.Allowed.F1]", "File=layers.txt",
                          "[AutoCad.Layers.Mandatory.F1]", "1=A-WALL", "2=A-DOOR", "3=A-ROOF", "[AutoCad.Layers.Active.F1]", "Layer=0"})
            Dim plan As String = Row(d, "plan.dwg")
            Assert.Contains("Följande lager är ej godkända: X-BAD.", plan)
            Assert.Contains("Följande obligatoriska lager saknas: A-ROOF.", plan)
            ' A-DOOR is listed despite its closed polyline, because of the open one on a-door;
            ' A-ROOF, absent from plan.dwg, is not listed here.
            Assert.Contains("Följande lager saknar eller har öppen polygon: A-DOOR.", plan)
            Assert.Contains("Filen har felaktigt aktivt lager (X-BAD).", plan)
            ' One error for each failed sub-check: allowed, mandatory, polygons and active layer.
            Assert.Equal(4, ErrorsOf(d, "plan.dwg"))
            ' zok.dwg fails only on A-ROOF, which layers.txt lacks and which has no polyline; its
            ' CLAYER 0 and the other mandatory layers pass.
            Assert.Contains("Följande lager är ej godkända: A-ROOF.", Row(d, "zok.dwg"))
            Assert.Contains("Följande lager saknar eller har öppen polygon: A-ROOF.", Row(d, "zok.dwg"))
            Assert.Equal(2, ErrorsOf(d, "zok.dwg"))
        End Using
    End Sub

    ''' <summary>
    ''' Fonts by SHX file or TrueType face; sizes within the tolerance, model space heights
    ''' divided by LTSCALE and paper space heights as they are.
    ''' </summary>
    <Fact>
    Public Sub TextRules()
        Using d As New Driver
            ' With LTSCALE 10, model heights 25 and 26 become 2.5 and 2.6, both within 2.5 ± 0.2;
            ' paper height 3.45 is within 3.5 ± 0.2, but 5 matches no size and is reported
            ' unchanged.
            Drawing(d, "A/plan.dwg", "DWG,32", "VAR,LTSCALE,10", "STYLE,Standard,romans.shx", "STYLE,Bad,simplex.SHX", "STYLE,TT,arial.ttf,Arial",
                    "LAYOUT,Model,0,0", "LAYOUT,P1,420,297", "TEXT,Model,standard,25", "MTEXT,Model,Bad,26", "MTEXT,P1,TT,3.45", "TEXT,P1,Standard,5")
            Drawing(d, "A/zok.dwg", "DWG,32", "VAR,LTSCALE,10", "STYLE,Standard,romans.shx", "LAYOUT,Model,0,0", "TEXT,Model,Standard,35")
            Run(d, True, Check("Text", ".Font", 1, "1=ROMANS", "2=arial"), Check("Text", ".Size", 1, "1=2.5", "2=3.5", "Tolerance=0.2"))
            Dim plan As String = Row(d, "plan.dwg")
            ' romans.shx passes as ROMANS and the TrueType style by its face Arial against arial,
            ' so case and the .shx ending don't matter; simplex.SHX is reported without its
            ' ending.
            Assert.Contains("Hittade följande ej godkända fonter: simplex.", plan)
            Assert.Contains("Hittade följande ej godkända fontstorlekar: 5.", plan)
            Assert.Equal(2, ErrorsOf(d, "plan.dwg"))
            ' 35 divided by LTSCALE 10 gives 3.5, an allowed size, so zok.dwg has no errors.
            Assert.Equal(0, ErrorsOf(d, "zok.dwg"))
        End Using
        ' A tolerance that is no number stops the size check, and the drawing fails it.
        Using d As New Driver
            Drawing(d, "A/plan.dwg", "DWG,32", "VAR,LTSCALE,10", "STYLE,Standard,romans.shx", "LAYOUT,Model,0,0", "TEXT,Model,Standard,25")
            ' showAll is off here, yet the row must appear, since a check that can't run counts as
            ' a failure.
            Run(d, False, Check("Text", ".Size", 1, "1=2.5", "Tolerance=0.2 mm"))
            Assert.Contains("<font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras.", Row(d, "plan.dwg"))
            Assert.Equal(1, ErrorsOf(d, "plan.dwg"))
        End Using
    End Sub

    ''' <summary>
    ''' Block type (an xref or an insert, as each listed block demands) and the attribute tags that
    ''' listed blocks define.
    ''' </summary>
    <Fact>
    Public Sub BlockAndAttributeRules()
        Using d As New Driver
            ' TITLE and NOTE are ordinary blocks defining SHEET and TEXT; BASE is an attached,
            ' loaded xref.
            Drawing(d, "A/plan.dwg", "DWG,32", "LAYOUT,Model,0,0", "BLOCK,TITLE", "ATTDEF,TITLE,SHEET,Blad", "BLOCK,NOTE", "ATTDEF,NOTE,TEXT,Text",
                    "XREF,BASE,..\X\base.dwg,0,0")
            Drawing(d, "A/zok.dwg", "DWG,32", "LAYOUT,Model,0,0", "BLOCK,GRID")
            ' The spec's title finds the block TITLE, so block names are matched regardless of
            ' case, while the messages keep the spec's spelling.
            Run(d, True, Check("Blocktype", "", 1, "1=title", "1.Type=Insert", "2=BASE", "2.Type=INSERT", "3=NOTE", "3.Type=XREF"),
                Check("Attributes", "", 1, "1=TITLE", "1.Value.1=sheet", "2=NOTE", "2.Value.1=TEXT", "2.Value.2=DATE"))
            Dim plan As String = Row(d, "plan.dwg")
            ' Each listed block reports its actual technique: TITLE Insert as demanded, BASE XRef
            ' though INSERT is demanded, NOTE Insert though XREF is demanded.
            Assert.Contains("Block title har infogningsteknik Insert.", plan)
            Assert.Contains("Block BASE har infogningsteknik XRef.", plan)
            Assert.Contains("Block NOTE har infogningsteknik Insert.", plan)
            Assert.Contains("Block TITLE ok.", plan)
            Assert.Contains("Block NOTE felaktigt.", plan)
            Dim other As String = Row(d, "zok.dwg")
            Assert.Contains("Hittade inget block att kontrollera infogningsteknik på.", other)
            Assert.Contains("Hittade inget block att kontrollera attribut på.", other)
            ' Two errors though two blocks fail the type: one from Blocktype, one from Attributes,
            ' where NOTE defines TEXT but not DATE.
            Assert.Equal(2, ErrorsOf(d, "plan.dwg"))
            ' GRID is in neither list, so each check finds no block and counts one error.
            Assert.Equal(2, ErrorsOf(d, "zok.dwg"))
        End Using
    End Sub

    ''' <summary>
    ''' An xref's file must exist where its relative path leads from the drawing's folder; its
    ''' levels back, type and loading are checked too, with at most one error a drawing.
    ''' </summary>
    <Fact>
    Public Sub XRefRules()
        Using d As New Driver
            ' From both top/A and top/B, ..\X\base.dwg leads to this file.
            Drawing(d, "X/base.dwg", "DWG,32")
            ' GONE breaks all four rules: ..\..\Y from top/A leads to a Y beside top that holds no
            ' gone.dwg, goes two levels back against a maximum of one, is an overlay and is
            ' unloaded.
            Drawing(d, "A/plan.dwg", "DWG,32", "LAYOUT,Model,0,0", "LAYOUT,P1,420,297", "XREF,BASE,..\X\base.dwg,0,0",
                    "XREF,GONE,..\..\Y\gone.dwg,1,1", "INSERT,Model,BASE", "INSERT,P1,BASE")
            Drawing(d, "B/zok.dwg", "DWG,32", "LAYOUT,Model,0,0", "XREF,BASE,..\X\base.dwg,0,0")
            Run(d, False, Check("XRef", "", 2, "MustExist=True", "Path=Relative", "MaxLevelsBack=1", "MinLevelsBack=1", "Type=Attachment",
                                "AcceptUnloaded=False"))
            Dim plan As String = Report(d, 1)
            ' BASE meets every rule, so with showAll off it gets no entry.
            Assert.DoesNotContain("<u>BASE:</u>", plan)
            Assert.Contains("<u>GONE:</u><br><font color=red><img src=cancel.gif>" & d.Folder & "\Y\gone.dwg existerar ej.</font>" &
                            "<br><font color=red><img src=cancel.gif>För många katalognivåer (2).</font>" &
                            "<br><font color=red><img src=cancel.gif>Ej av typ attachment.</font>" &
                            "<br><font color=red><img src=cancel.gif>Ej laddad (unloaded) i ritningen.</font><br>Xref finns på layouter: </td>", plan)
            ' GONE's four failures count as one error for the drawing.
            Assert.Equal({1}, Errors(d, 1))
            Assert.Equal({0}, Errors(d, 2))
            ' Only the table end follows list 2's header row, since the BASE in zok.dwg passes and
            ' passing rows are left out.
            Assert.Equal("", Report(d, 2).Substring(Report(d, 2).IndexOf("</b></td></tr>") + 14).Replace("</table>", ""))
        End Using
    End Sub

    ''' <summary>
    ''' The number of layouts, a layout named as the file, and per layout the title block's value
    ''' against the layout name, the frame, the title block and the attribute values.
    ''' </summary>
    <Fact>
    Public Sub LayoutRules()
        Using d As New Driver
            ' P1 holds FRAME and TITLE with SHEET p1, Plan holds only TITLE with SHEET P:2, and
            ' Model holds nothing.
            Drawing(d, "A/plan.dwg", "DWG,32", "LAYOUT,Model,0,0", "LAYOUT,P1,420,297", "LAYOUT,Plan,420,297", "BLOCK,TITLE", "BLOCK,FRAME",
                    "INSERT,P1,FRAME", "INSERT,P1,TITLE,SHEET=p1", "INSERT,Plan,TITLE,SHEET=P:2")
            Run(d, True, Check("Layouts", ".Maximum", 1, "Maximum=1"), Check("Layouts", ".Filename", 1),
                Check("AttributeValueLayout", "", 1, "1=TITLE", "1.Layout=sheet"),
                Check("Frame", "", 1, "1=FRAME", "1.Layout=True"), Check("Stamp", "", 1, "1=TITLE", "1.Layout=True"),
                Check("AttributeValues", "", 1, "1=title", "1.Check.1=SHEET", "1.Value.1=^P\d$", "1.Value.1.Description=P och en siffra",
                      "1.Check.2=DATE", "1.Value.2=."))
            Dim plan As String = Report(d, 1)
            ' The count 2 covers P1 and Plan only, so Model is not counted toward the maximum of
            ' 1.
            Assert.Contains("Filen har för många layouter (2).", plan)
            ' Plan matches the file name plan.dwg regardless of case and extension.
            Assert.Contains("Layout Plan matchar filnamnet.", plan)
            ' p1 matches the layout name P1 regardless of case, while P:2 does not match Plan.
            Assert.Contains("<font color=green><img src=ok.gif>Layout P1, TITLE: SHEET matchar layoutnamnet.</font><br>" &
                            "<font color=red><img src=cancel.gif>Layout Plan, TITLE: SHEET matchar inte layoutnamnet.</font>", plan)
            Assert.Contains("<font color=green><img src=ok.gif>P1: FRAME<br><font color=red><img src=cancel.gif>Plan: Layouten saknar godkänd ritningsram.</font>", plan)
            Assert.Contains("<font color=green><img src=ok.gif>P1: TITLE<br><font color=green><img src=ok.gif>Plan: TITLE</td>", plan)
            ' ^P\d$ rejects p1 as well as P:2, so this value test is case-sensitive, unlike the
            ' layout name match; neither TITLE insert has DATE.
            Assert.Contains("<u>P1, TITLE:</u><br><font color=red><img src=cancel.gif>SHEET är felaktigt (P och en siffra)</font><br>" &
                            "<font color=red><img src=cancel.gif>DATE hittades ej.<br><u>Plan, TITLE:</u>", plan)
            ' Four errors: too many layouts, SHEET against the layout name, the missing frame and
            ' the attribute values; the file name and stamp checks pass.
            Assert.Equal({4}, Errors(d, 1))
        End Using
    End Sub

End Class
