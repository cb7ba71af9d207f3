Imports System.Reflection

' Windows Forms under Mono, and the settings folder that each test points at, are for one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives FormMain as the program does: a per-user settings folder in a temporary folder, the
''' form's private fields and methods reached by reflection, and modal dialogs read and closed.
''' </summary>
Public Class Driver
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Form As New DWG_kontrollanten.FormMain

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder)
    End Sub

    Public ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(Folder, "DWG-kontrollanten", "Settings.ini")
        End Get
    End Property

    ''' <summary>
    ''' Writes a file under the temporary folder, making its folders, and gives its full path.
    ''' </summary>
    Public Function Write(ByVal name As String, ParamArray lines() As String) As String
        Dim file As String = Path.Combine(Folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' A control (WithEvents, so a property) or a private field of the form.
    ''' </summary>
    Public Function Control(Of T)(ByVal name As String) As T
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim member As PropertyInfo = GetType(DWG_kontrollanten.FormMain).GetProperty(name, flags)
        If member IsNot Nothing Then Return CType(member.GetValue(Form), T)
        Return CType(GetType(DWG_kontrollanten.FormMain).GetField(name, flags).GetValue(Form), T)
    End Function

    Public Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(DWG_kontrollanten.FormMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Form, value)
    End Sub

    Public Function Invoke(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(DWG_kontrollanten.FormMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Form, args)
    End Function

    ''' <summary>
    ''' Runs action; each modal dialog that it opens is read and closed. Gives the texts of the
    ''' dialogs' controls.
    ''' </summary>
    Public Function WithDialogs(ByVal action As Action) As String
        Dim seen As New Text.StringBuilder
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If open IsNot Form AndAlso open.Modal Then
                                           seen.Append(Texts(open))
                                           open.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return seen.ToString()
    End Function

    Private Shared Function Texts(ByVal parent As Control) As String
        Dim s As String = parent.Text & vbLf
        ' Mono draws a message box's text itself, not in a child control.
        Dim message As FieldInfo = parent.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If message IsNot Nothing Then s &= CStr(message.GetValue(parent)) & vbLf
        For Each child As Control In parent.Controls
            s &= Texts(child)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Sets the form up as ButtonStart_Click does before its checks: every list empty, the
    ''' specification read, no errors counted and the report begun.
    ''' </summary>
    Public Sub Prepare(ByVal spec As String, ByVal showAll As Boolean)
        For Each name As String In {"DirList", "FileList", "FileListAll", "ReportList", "LayerList", "LayerListIni"}
            For i As Integer = 1 To 3
                SetField(name & i, New String() {})
            Next
        Next
        For i As Integer = 1 To 3
            SetField("FileListErrors" & i, New Integer() {})
        Next
        SetField("DirListFromFilesystem", New String() {})
        SetField("FileListFromFilesystem", New String() {})
        Control(Of TextBox)("TextBoxIni").Text = spec
        SetField("iniFile", New DWG_kontrollanten.IniFile(spec, False))
        SetField("ShowAll", showAll)
        SetField("noOfglobalErrors", 0)
        SetField("htmlString", "")
    End Sub

    Public Shared Function CountOf(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
