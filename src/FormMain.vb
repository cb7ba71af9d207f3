Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These arrays are declared without bounds, so each one stays Nothing until it is ReDim'd or
    ''' assigned. Calling UBound or reading Length before that throws.
    ''' </summary>
    Dim DirList1() As String                            ' Lista med kataloger på nivå 1
    ''' <summary>
    ''' The suffix 1, 2 or 3 ties each array to the same directory level as the DirList, FileList,
    ''' FileListAll, FileListErrors, ReportList and LayerList arrays that carry that suffix.
    ''' </summary>
    Dim DirList2() As String                            ' -- " -- 2
    Dim DirList3() As String                            ' -- " -- 3
    Dim FileList1() As String                           ' Lista med filer som inte följer standarden, nivå 1
    Dim FileList2() As String                           ' -- " -- 2
    Dim FileList3() As String                           ' -- " -- 3
    Dim FileListAll1() As String                        ' Samtliga filer
    Dim FileListAll2() As String                        ' -- " --
    Dim FileListAll3() As String                        ' -- " --
    ''' <summary>
    ''' After a plain ReDim every element of these Integer arrays is 0. ReDim Preserve keeps the
    ''' earlier values and zeroes only the added elements.
    ''' </summary>
    Dim FileListErrors1() As Integer                    ' Lista med flaggor som indikerar om filer innehåller fel (densitet);
    Dim FileListErrors2() As Integer                    ' -- " --
    Dim FileListErrors3() As Integer                    ' -- " --
    Dim ReportList1() As String                         ' Lista som används för att generera rapport
    Dim ReportList2() As String                         ' -- " --
    Dim ReportList3() As String                         ' -- " --
    Dim DirListFromFilesystem() As String               ' Lista med kataloger från filsystem
    Dim FileListFromFilesystem() As String              ' Lista med filer från filsystem
    Dim LayerList1() As String                          ' Lista med lager från DWG-filer
    Dim LayerList2() As String                          ' Lista med lager från DWG-filer
    Dim LayerList3() As String                          ' Lista med lager från DWG-filer
    Dim LayerListIni1() As String                       ' Lista med lager från sammanställning (åtkomligt via ini-filen)
    Dim LayerListIni2() As String                       ' Lista med lager från sammanställning (åtkomligt via ini-filen)
    Dim LayerListIni3() As String                       ' Lista med lager från sammanställning (åtkomligt via ini-filen)
    ''' <summary>
    ''' This line only declares the variable and creates no instance. iniFile stays Nothing until an
    ''' IniFile is assigned to it.
    ''' </summary>
    Dim iniFile As IniFile                              ' Deklarerar en instans iniFile av IniFile
    ''' <summary>
    ''' htmlString is Nothing until it is first assigned. Appending to it with &amp; still works,
    ''' because Visual Basic treats a Nothing string as empty when concatenating.
    ''' </summary>
    Private htmlString As String                        ' Deklarerar en sträng för att behålla html-koden
    ''' <summary>
    ''' As a form field this count starts at 0. It keeps its value from one use of the form to the
    ''' next unless code sets it back.
    ''' </summary>
    Private noOfglobalErrors As Integer
    ' The start of the report cell of a check that could not be carried out; the caller closes it.
    Private Const CheckFailed As String = "<td class=""wmiddle""><font color=red><img src=cancel.gif>Kontrollen kunde inte genomföras"
    ' Variabler vars värden skall sparas mellan anrop
    Private ShowAll As Boolean
    ''' <summary>
    ''' Like ShowAll and isNotCrypt, this flag starts as False and keeps its value between calls, so
    ''' each run inherits the previous setting until it is assigned again.
    ''' </summary>
    Private XrefReport As Boolean                       ' Flagga som styr om en klassisk kontrollrapport genereras eller en Comprima Freelance XRef-rapport
    Private isNotCrypt As Boolean
    ' Variables used in the ODA controller
    Private odaHost As TeighaX.OdaHostApp
    ''' <summary>
    ''' Both ODA references stay Nothing until they are assigned, so any call through them must come
    ''' after that assignment.
    ''' </summary>
    Private odaApp As TeighaX.AcadApplication

    ''' <summary>
    ''' InitializeComponent must run before anything else touches the form. Until then every control
    ''' field is Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base Form still releases its window handle and child controls
        ' even if disposing the component container throws.
        Try
            ' Components are disposed only on an explicit Dispose call. On the finalizer path,
            ' where disposing is False, other managed objects may already be finalized and must
            ' not be touched.
            If disposing AndAlso components IsNot Nothing Then
                ' InitializeComponent never assigns components, so the container stays Nothing and
                ' the Nothing check is what keeps this call from throwing.
                components.Dispose()
            End If
        Finally
            ' Passing disposing on unchanged lets the base Form make the same split between an
            ' explicit Dispose and finalization.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.ButtonFolder = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TextBoxFolder = New System.Windows.Forms.TextBox
        Me.ButtonStart = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.TextBoxIni = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonIni = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.ProgressBar3 = New System.Windows.Forms.ProgressBar
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.CheckBoxOnlyErrors = New System.Windows.Forms.CheckBox
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.TextBoxProject = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBoxControl = New System.Windows.Forms.GroupBox
        Me.ComboBoxCheck = New System.Windows.Forms.ComboBox
        Me.RadioButtonFolder = New System.Windows.Forms.RadioButton
        Me.RadioButtonIni = New System.Windows.Forms.RadioButton
        Me.ButtonAbout = New System.Windows.Forms.Button
        Me.LabelControl = New System.Windows.Forms.Label
        Me.CheckBoxCrypt = New System.Windows.Forms.CheckBox
        Me.ButtonCrypt = New System.Windows.Forms.Button
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.SaveFileDialog2 = New System.Windows.Forms.SaveFileDialog
        Me.CheckBoxXRef = New System.Windows.Forms.CheckBox
        Me.GroupBoxControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonFolder
        '
        Me.ButtonFolder.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ButtonFolder.Location = New System.Drawing.Point(474, 32)
        Me.ButtonFolder.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonFolder.Name = "ButtonFolder"
        Me.ButtonFolder.Size = New System.Drawing.Size(66, 20)
        Me.ButtonFolder.TabIndex = 0
        Me.ButtonFolder.Tag = ""
        Me.ButtonFolder.Text = "&Bläddra..."
        Me.ButtonFolder.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(135, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Välj toppkatalog för kontroll"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Ini-filer (*.ini)|*.ini|Alla filer (*.*)|*.* "
        Me.OpenFileDialog1.Title = "Välj kravspecifikation"
        '
        'TextBoxFolder
        '
        Me.TextBoxFolder.Location = New System.Drawing.Point(16, 32)
        Me.TextBoxFolder.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxFolder.Name = "TextBoxFolder"
        Me.TextBoxFolder.ReadOnly = True
        Me.TextBoxFolder.Size = New System.Drawing.Size(454, 20)
        Me.TextBoxFolder.TabIndex = 1
        Me.TextBoxFolder.TabStop = False
        '
        'ButtonStart
        '
        Me.ButtonStart.Location = New System.Drawing.Point(205, 328)
        Me.ButtonStart.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.Size = New System.Drawing.Size(128, 28)
        Me.ButtonStart.TabIndex = 6
        Me.ButtonStart.Text = "&Starta kontroll..."
        Me.ButtonStart.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(14, 379)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(525, 19)
        Me.ProgressBar1.Step = 25
        Me.ProgressBar1.TabIndex = 10
        '
        'TextBoxIni
        '
        Me.TextBoxIni.Location = New System.Drawing.Point(16, 72)
        Me.TextBoxIni.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxIni.Name = "TextBoxIni"
        Me.TextBoxIni.ReadOnly = True
        Me.TextBoxIni.Size = New System.Drawing.Size(454, 20)
        Me.TextBoxIni.TabIndex = 2
        Me.TextBoxIni.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 56)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Välj kravspecifikation"
        '
        'ButtonIni
        '
        Me.ButtonIni.Location = New System.Drawing.Point(474, 70)
        Me.ButtonIni.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonIni.Name = "ButtonIni"
        Me.ButtonIni.Size = New System.Drawing.Size(66, 20)
        Me.ButtonIni.TabIndex = 1
        Me.ButtonIni.Text = "B&läddra..."
        Me.ButtonIni.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 363)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Kontroll av kataloger"
        '
        'ProgressBar3
        '
        Me.ProgressBar3.Location = New System.Drawing.Point(14, 454)
        Me.ProgressBar3.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgressBar3.Name = "ProgressBar3"
        Me.ProgressBar3.Size = New System.Drawing.Size(525, 19)
        Me.ProgressBar3.Step = 50
        Me.ProgressBar3.TabIndex = 12
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 438)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Kontroll av filinnehåll"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 400)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Kontroll av filnamn"
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(14, 417)
        Me.ProgressBar2.Margin = New System.Windows.Forms.Padding(2)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(525, 19)
        Me.ProgressBar2.Step = 25
        Me.ProgressBar2.TabIndex = 11
        '
        'CheckBoxOnlyErrors
        '
        Me.CheckBoxOnlyErrors.AutoSize = True
        Me.CheckBoxOnlyErrors.Location = New System.Drawing.Point(15, 285)
        Me.CheckBoxOnlyErrors.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxOnlyErrors.Name = "CheckBoxOnlyErrors"
        Me.CheckBoxOnlyErrors.Size = New System.Drawing.Size(160, 17)
        Me.CheckBoxOnlyErrors.TabIndex = 4
        Me.CheckBoxOnlyErrors.Text = "&Visa endast felen i rapporten"
        Me.CheckBoxOnlyErrors.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Location = New System.Drawing.Point(470, 517)
        Me.ButtonClose.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(66, 28)
        Me.ButtonClose.TabIndex = 9
        Me.ButtonClose.Text = "&Avsluta"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'TextBoxProject
        '
        Me.TextBoxProject.Location = New System.Drawing.Point(14, 111)
        Me.TextBoxProject.Margin = New System.Windows.Forms.Padding(2)
        Me.TextBoxProject.Name = "TextBoxProject"
        Me.TextBoxProject.Size = New System.Drawing.Size(456, 20)
        Me.TextBoxProject.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 95)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(123, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Ange namn på projektet:"
        '
        'GroupBoxControl
        '
        Me.GroupBoxControl.Controls.Add(Me.ComboBoxCheck)
        Me.GroupBoxControl.Controls.Add(Me.RadioButtonFolder)
        Me.GroupBoxControl.Controls.Add(Me.RadioButtonIni)
        Me.GroupBoxControl.Location = New System.Drawing.Point(15, 152)
        Me.GroupBoxControl.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxControl.Name = "GroupBoxControl"
        Me.GroupBoxControl.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxControl.Size = New System.Drawing.Size(297, 105)
        Me.GroupBoxControl.TabIndex = 3
        Me.GroupBoxControl.TabStop = False
        Me.GroupBoxControl.Text = "Kontrollera filer..."
        '
        'ComboBoxCheck
        '
        Me.ComboBoxCheck.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCheck.FormattingEnabled = True
        Me.ComboBoxCheck.Location = New System.Drawing.Point(21, 69)
        Me.ComboBoxCheck.Margin = New System.Windows.Forms.Padding(2)
        Me.ComboBoxCheck.Name = "ComboBoxCheck"
        Me.ComboBoxCheck.Size = New System.Drawing.Size(223, 21)
        Me.ComboBoxCheck.TabIndex = 2
        Me.ComboBoxCheck.Visible = False
        '
        'RadioButtonFolder
        '
        Me.RadioButtonFolder.AutoSize = True
        Me.RadioButtonFolder.Location = New System.Drawing.Point(6, 47)
        Me.RadioButtonFolder.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButtonFolder.Name = "RadioButtonFolder"
        Me.RadioButtonFolder.Size = New System.Drawing.Size(216, 17)
        Me.RadioButtonFolder.TabIndex = 1
        Me.RadioButtonFolder.TabStop = True
        Me.RadioButtonFolder.Text = "E&ndast i vald katalog; välj kontroll nedan"
        Me.RadioButtonFolder.UseVisualStyleBackColor = True
        '
        'RadioButtonIni
        '
        Me.RadioButtonIni.AutoSize = True
        Me.RadioButtonIni.Checked = True
        Me.RadioButtonIni.Location = New System.Drawing.Point(6, 25)
        Me.RadioButtonIni.Margin = New System.Windows.Forms.Padding(2)
        Me.RadioButtonIni.Name = "RadioButtonIni"
        Me.RadioButtonIni.Size = New System.Drawing.Size(212, 17)
        Me.RadioButtonIni.TabIndex = 0
        Me.RadioButtonIni.TabStop = True
        Me.RadioButtonIni.Text = "&Enligt katalogstruktur i kravspecifikation"
        Me.RadioButtonIni.UseVisualStyleBackColor = True
        '
        'ButtonAbout
        '
        Me.ButtonAbout.Location = New System.Drawing.Point(14, 517)
        Me.ButtonAbout.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonAbout.Name = "ButtonAbout"
        Me.ButtonAbout.Size = New System.Drawing.Size(141, 28)
        Me.ButtonAbout.TabIndex = 7
        Me.ButtonAbout.Text = "&Om DWG-kontrollanten..."
        Me.ButtonAbout.UseVisualStyleBackColor = True
        '
        'LabelControl
        '
        Me.LabelControl.AutoSize = True
        Me.LabelControl.Location = New System.Drawing.Point(14, 492)
        Me.LabelControl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LabelControl.Name = "LabelControl"
        Me.LabelControl.Size = New System.Drawing.Size(0, 13)
        Me.LabelControl.TabIndex = 19
        '
        'CheckBoxCrypt
        '
        Me.CheckBoxCrypt.AutoSize = True
        Me.CheckBoxCrypt.Location = New System.Drawing.Point(207, 285)
        Me.CheckBoxCrypt.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxCrypt.Name = "CheckBoxCrypt"
        Me.CheckBoxCrypt.Size = New System.Drawing.Size(178, 17)
        Me.CheckBoxCrypt.TabIndex = 5
        Me.CheckBoxCrypt.Text = "&Kravspecifikationen är krypterad"
        Me.CheckBoxCrypt.UseVisualStyleBackColor = True
        '
        'ButtonCrypt
        '
        Me.ButtonCrypt.Location = New System.Drawing.Point(332, 517)
        Me.ButtonCrypt.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonCrypt.Name = "ButtonCrypt"
        Me.ButtonCrypt.Size = New System.Drawing.Size(134, 28)
        Me.ButtonCrypt.TabIndex = 8
        Me.ButtonCrypt.Text = "K&ryptera/Dekryptera..."
        Me.ButtonCrypt.UseVisualStyleBackColor = True
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.Filter = "Ini-filer (*.ini)|*.ini|Alla filer (*.*)|*.* "
        Me.OpenFileDialog2.Title = "Välj kravspecifikation"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "ini"
        Me.SaveFileDialog1.Filter = "Ini-filer (*.ini)|*.ini|Alla filer (*.*)|*.* "
        Me.SaveFileDialog1.OverwritePrompt = False
        Me.SaveFileDialog1.Title = "Spara kravspecifikation som"
        '
        'SaveFileDialog2
        '
        Me.SaveFileDialog2.DefaultExt = "html"
        Me.SaveFileDialog2.Filter = "Html-filer (*.html)|*.html|Alla filer (*.*)|*.* "
        Me.SaveFileDialog2.Title = "Spara rapport som"
        '
        'CheckBoxXRef
        '
        Me.CheckBoxXRef.AutoSize = True
        Me.CheckBoxXRef.Location = New System.Drawing.Point(429, 285)
        Me.CheckBoxXRef.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxXRef.Name = "CheckBoxXRef"
        Me.CheckBoxXRef.Size = New System.Drawing.Size(86, 17)
        Me.CheckBoxXRef.TabIndex = 20
        Me.CheckBoxXRef.Text = "&XRef-rapport"
        Me.CheckBoxXRef.UseVisualStyleBackColor = True
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(551, 556)
        Me.ControlBox = False
        Me.Controls.Add(Me.CheckBoxXRef)
        Me.Controls.Add(Me.ButtonCrypt)
        Me.Controls.Add(Me.CheckBoxCrypt)
        Me.Controls.Add(Me.LabelControl)
        Me.Controls.Add(Me.ButtonAbout)
        Me.Controls.Add(Me.GroupBoxControl)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBoxProject)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.CheckBoxOnlyErrors)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ProgressBar3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonIni)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxIni)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ButtonStart)
        Me.Controls.Add(Me.TextBoxFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonFolder)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DWG-kontrollanten"
        Me.GroupBoxControl.ResumeLayout(False)
        Me.GroupBoxControl.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' The controls are declared WithEvents so that any Handles clause attaches when
    ''' InitializeComponent assigns the field. Renaming a field here without updating the Handles
    ''' clauses that name it breaks compilation.
    ''' </summary>
    Friend WithEvents ButtonFolder As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Unlike the other dialogs, FolderBrowserDialog1 gets no settings in InitializeComponent, so
    ''' its description and root folder keep the library defaults.
    ''' </summary>
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    ''' <summary>
    ''' The filter lists ini files first. With the default FilterIndex of 1, the dialog opens
    ''' filtered to *.ini.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' TextBoxFolder is ReadOnly with TabStop False, so the user cannot type a path into it. Its
    ''' text changes only through code.
    ''' </summary>
    Friend WithEvents TextBoxFolder As System.Windows.Forms.TextBox
    Friend WithEvents ButtonStart As System.Windows.Forms.Button
    ''' <summary>
    ''' ProgressBar1 and ProgressBar2 have a Step of 25 and the default Maximum of 100, so four
    ''' PerformStep calls fill them. ProgressBar3 has a Step of 50, so two calls fill it, and a
    ''' fifth or third call stops at 100.
    ''' </summary>
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' TextBoxIni is read-only and skipped by Tab in the same way as TextBoxFolder, while
    ''' TextBoxProject stays editable.
    ''' </summary>
    Friend WithEvents TextBoxIni As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonIni As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
