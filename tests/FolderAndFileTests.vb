''' <summary>
''' The folder structure, file name and duplicate checks, run as ButtonStart_Click runs them on a
''' tree made in a temporary folder.
''' </summary>
Public Class FolderAndFileTests

    ''' <summary>
    ''' top/A/B and top/C are approved by the folder lists, top/X is not.
    ''' </summary>
    Private Shared Function MakeTree(ByVal d As Driver, ParamArray specLines() As String) As String
        Dim top As String = Path.Combine(d.Folder, "top")
        For Each file As String In {"A/B/K-100.dwg", "A/B/bad.dwg", "A/B/notes.txt", "C/K-100.dwg", "X/stray.dwg"}
            d.Write(Path.Combine("top", file), "DWG" & vbTab & "27")
        Next
        d.Write("f1.txt", "/A/B/")
        d.Write("f2.txt", "/C/")
        d.Prepare(d.Write("spec.ini", specLines), True)
        Return top
    End Function

    Private Shared ReadOnly Spec() As String = {"[Folders]", "F1=f1.txt", "F2=f2.txt", "[Checks]", "Folders=True", "Files=True",
        "[Files]", "Files.Name.F1=True", "Files.Doubles=True", "[Files.Name.F1]", "Filename=^K-\d{3}\.dwg$", "Description=K-nnn"}

    <Fact>
    Public Sub FolderStructureCheckReportsUnapprovedFolders()
        Using d As New Driver
            Dim top As String = MakeTree(d, Spec)
            d.Invoke("LoadFoldersAndFiles", top, False, 0)
            Dim args() As Object = {top, False}
            d.Invoke("CheckFolders", args)
            Assert.True(CBool(args(1)))
            Dim html As String = d.Control(Of String)("htmlString")
            Assert.Contains("<img src=cancel.gif>" & Path.Combine(top, "X") & "/</font>", html)
            Assert.Equal(1, Driver.CountOf(html, "cancel.gif"))
            Assert.Equal(1, d.Control(Of Integer)("noOfglobalErrors"))
        End Using
    End Sub

    <Fact>
    Public Sub FileCheckReportsBadNamesFilesOutsideApprovedFoldersAndDuplicates()
        Using d As New Driver
            Dim top As String = MakeTree(d, Spec)
            d.Invoke("LoadFoldersAndFiles", top, False, 0)
            d.Invoke("CheckFiles", top, False, 0)
            Dim html As String = d.Control(Of String)("htmlString")
            Assert.Contains("Filnamn som inte är godkända:</b><br><font color=red><img src=cancel.gif>" & Path.Combine(top, "A/B/bad.dwg") & " (K-nnn)</font>", html)
            Assert.Contains("Dessa kontrolleras ej vidare:</b><br><font color=red><img src=cancel.gif>" & Path.Combine(top, "X/stray.dwg") & "</font>", html)
            Assert.Contains("Dubletter finns av följande filer:</b><br><font color=red><img src=cancel.gif>K-100.dwg</font>", html)
            Assert.Equal(3, Driver.CountOf(html, "cancel.gif"))
            Assert.Equal(3, d.Control(Of Integer)("noOfglobalErrors"))
        End Using
        ' A folder in two lists counts its files twice, and the files outside them are still found.
        Using d As New Driver
            Dim top As String = MakeTree(d, "[Folders]", "F1=f1.txt", "F2=f1.txt", "[Checks]", "Files=True")
            d.Invoke("LoadFoldersAndFiles", top, False, 0)
            d.Invoke("CheckFiles", top, False, 0)
            Dim html As String = d.Control(Of String)("htmlString")
            Assert.Contains("<img src=cancel.gif>" & Path.Combine(top, "X/stray.dwg") & "</font>", html)
            Assert.Equal(2, d.Control(Of Integer)("noOfglobalErrors"))
        End Using
    End Sub

    ''' <summary>
    ''' No folder of the tree matching the folder lists stops the run; in single-folder mode list 3
    ''' is checked by its own rule, and neither duplicates nor other folders are looked at.
    ''' </summary>
    <Fact>
    Public Sub NoMatchingFolderAndSingleFolderModeWithList3()
        Using d As New Driver
            Dim top As String = MakeTree(d, "[Folders]", "F1=f3.txt")
            d.Write("f3.txt", "/Z/")
            d.Invoke("LoadFoldersAndFiles", top, False, 0)
            Dim args() As Object = {top, False}
            d.Invoke("CheckFolders", args)
            Assert.False(CBool(args(1)))
        End Using
        Using d As New Driver
            Dim top As String = MakeTree(d, "[Files]", "Files.Name.F3=True", "Files.Doubles=True", "[Files.Name.F3]", "Filename=^K-\d{3}\.dwg$")
            Dim folder As String = Path.Combine(top, "A", "B")
            d.Invoke("LoadFoldersAndFiles", folder, True, 3)
            d.Invoke("CheckFiles", folder, True, 3)
            Dim html As String = d.Control(Of String)("htmlString")
            Assert.Contains("<img src=cancel.gif>" & Path.Combine(folder, "bad.dwg") & "</font>", html)
            Assert.Equal(1, Driver.CountOf(html, "cancel.gif"))
            Assert.Equal(1, d.Control(Of Integer)("noOfglobalErrors"))
        End Using
    End Sub

End Class
