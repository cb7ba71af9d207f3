' Stand-in for the CAD system's TeighaX automation objects: it opens a drawing written in the
' stand-in's plain text form (a *.dwg text file, described in README.md) and answers from what the
' drawing holds. A real DWG file can't be read here; opening one throws.
Imports System.Globalization
Imports System.IO
Imports OdaX

Namespace TeighaX

    Public Interface OdaHostApp
        ReadOnly Property Application As AcadApplication
        Sub OriginalFileType(ByVal document As Object, ByRef version As Object)
    End Interface

    Public Class OdaHostAppClass
        Implements OdaHostApp

        Public ReadOnly Property Application As AcadApplication = New AcadApplication Implements OdaHostApp.Application

        ''' <summary>
        ''' Gives the file format number that the drawing's DWG line names.
        ''' </summary>
        Public Sub OriginalFileType(ByVal document As Object, ByRef version As Object) Implements OdaHostApp.OriginalFileType
            version = DirectCast(document, AcadDocument).Version
        End Sub
    End Class

    Public Class AcadApplication
        Public ReadOnly Property Documents As New AcadDocuments(Me)
        Public Property ActiveDocument As AcadDocument

        Public Sub Quit()
            ' Only the active document is closed, and Close only clears ActiveDocument; the real
            ' Quit ends the CAD application.
            If ActiveDocument IsNot Nothing Then ActiveDocument.Close()
        End Sub
    End Class

    Public Class AcadDocuments
        Private ReadOnly app As AcadApplication

        Public Sub New(ByVal application As AcadApplication)
            app = application
        End Sub

        ''' <summary>
        ''' Reads the drawing and makes it the active document.
        ''' </summary>
        Public Function Open(ByVal fileName As String) As AcadDocument
            ' The new document replaces the active one without closing it, and no list of open
            ' documents is kept, while the real Documents collection holds every document opened.
            app.ActiveDocument = New AcadDocument(app, fileName)
            Return app.ActiveDocument
        End Function
    End Class

    Public Interface IAcadDocument
        ReadOnly Property Layouts As IAcadLayouts
        ReadOnly Property Blocks As IAcadBlocks
        ReadOnly Property ModelSpace As IAcadModelSpace
        ReadOnly Property Path As String
        Function GetVariable(ByVal name As String) As Object
    End Interface

    Public Class AcadDocument
        Implements IAcadDocument

        Private ReadOnly app As AcadApplication
        Private ReadOnly layoutList As New AcadCollection
        Private ReadOnly blockList As New AcadCollection
        Private ReadOnly variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private activeLayerName As String = ""

        Public ReadOnly Property Version As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property Path As String Implements IAcadDocument.Path
        Public ReadOnly Property Layers As New List(Of AcadLayer)
        Public ReadOnly Property TextStyles As New List(Of AcadTextStyle)
        Public Property ActiveLayout As IAcadLayout

        ''' <summary>
        ''' Builds the document from the drawing at fileName: one item a line, fields separated by
        ''' a Tab, the first item a DWG line. Anything else throws.
        ''' </summary>
        Public Sub New(ByVal application As AcadApplication, ByVal fileName As String)
            Dim lines = File.ReadAllLines(fileName, Text.Encoding.UTF8)
            Dim first As Boolean = True
            app = application
            Name = IO.Path.GetFileName(fileName)
            Path = IO.Path.GetDirectoryName(IO.Path.GetFullPath(fileName))
            For Each line As String In lines
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                Dim f() As String = line.Split(ControlChars.Tab)
                If first Then
                    If f(0) <> "DWG" Then Throw New InvalidDataException(fileName & " is not a drawing.")
                    Version = Integer.Parse(f(1), CultureInfo.InvariantCulture)
                    first = False
                    Continue For
                End If
                Select Case f(0)
                    Case "VAR"
                        Dim number As Double
                        If Double.TryParse(f(2), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                            ' Each numeric value is kept as a Double, TILEMODE and INSUNITS
                            ' included, while the real GetVariable returns those two as integers.
                            variables(f(1)) = number
                        Else
                            variables(f(1)) = f(2)
                        End If
                        If f(1).ToUpperInvariant() = "CLAYER" Then activeLayerName = f(2)
                    Case "LAYER"
                        Layers.Add(New AcadLayer With {.Name = f(1)})
                    Case "STYLE"
                        TextStyles.Add(New AcadTextStyle With {.Name = f(1), .FontFile = f(2), .TypeFace = If(f.Length > 3, f(3), "")})
                    Case "LAYOUT"
                        layoutList.Items.Add(New AcadLayout With {.Name = f(1), .Block = New AcadBlock With {.Name = f(1)},
                                             .Width = ParseNumber(f(2)), .Height = ParseNumber(f(3))})
                    Case "TEXT", "MTEXT"
                        LayoutBlock(f(1)).Entities.Add(New AcadEntity With {.ObjectName = If(f(0) = "TEXT", "AcDbText", "AcDbMText"),
                                                       .StyleName = f(2), .Height = ParseNumber(f(3))})
                    Case "PLINE"
                        LayoutBlock(f(1)).Entities.Add(New AcadEntity With {.ObjectName = "AcDbPolyline", .Layer = f(2), .Closed = f(3) = "1"})
                    Case "BLOCK"
                        blockList.Items.Add(New AcadBlock With {.Name = f(1)})
                    Case "ATTDEF"
                        FindBlock(f(1)).Entities.Add(New AcadEntity With {.ObjectName = "AcDbAttributeDefinition", .TagString = f(2)})
                    Case "XREF"
                        blockList.Items.Add(New AcadBlock With {.Name = f(1), .IsXRef = True, .Path = f(2), .isFromOverlayReference = f(3) = "1",
                                            .isUnloaded = f(4) = "1"})
                    Case "INSERT"
                        Dim reference As New AcadEntity With {.ObjectName = "AcDbBlockReference", .Name = f(2)}
                        For i As Integer = 3 To f.Length - 1
                            Dim eq As Integer = f(i).IndexOf("="c)
                            reference.Attributes.Add(New AcadEntity With {.ObjectName = "AcDbAttribute", .TagString = f(i).Substring(0, eq), .TextString = f(i).Substring(eq + 1)})
                        Next
                        LayoutBlock(f(1)).Entities.Add(reference)
                    Case Else
                        Throw New InvalidDataException("Unknown item " & f(0) & " in " & fileName & ".")
                End Select
            Next
            If first Then Throw New InvalidDataException(fileName & " is not a drawing.")
            If layoutList.Count > 0 Then ActiveLayout = DirectCast(layoutList.Items(0), IAcadLayout)
        End Sub

        Private Shared Function ParseNumber(ByVal text As String) As Double
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function

        Private Function FindLayout(ByVal layoutName As String) As IAcadLayout
            For Each layout As IAcadLayout In layoutList
                If String.Equals(layout.Name, layoutName, StringComparison.OrdinalIgnoreCase) Then Return layout
            Next
            Return Nothing
        End Function

        Private Function LayoutBlock(ByVal layoutName As String) As AcadBlock
            Dim layout As IAcadLayout = FindLayout(layoutName)
            If layout Is Nothing Then Throw New InvalidDataException("No layout " & layoutName & ".")
            Return DirectCast(layout.Block, AcadBlock)
        End Function

        Private Function FindBlock(ByVal blockName As String) As AcadBlock
            For Each block As AcadBlock In blockList
                If String.Equals(block.Name, blockName, StringComparison.OrdinalIgnoreCase) Then Return block
            Next
            Throw New InvalidDataException("No block " & blockName & ".")
        End Function

        Public ReadOnly Property Layouts As IAcadLayouts Implements IAcadDocument.Layouts
            Get
                Return layoutList
            End Get
        End Property

        Public ReadOnly Property Blocks As IAcadBlocks Implements IAcadDocument.Blocks
            Get
                Return blockList
            End Get
        End Property

        ''' <summary>
        ''' The block of the layout named Model.
        ''' </summary>
        Public ReadOnly Property ModelSpace As IAcadModelSpace Implements IAcadDocument.ModelSpace
            Get
                ' A drawing without a layout named Model gives Nothing here, whereas a real
                ' drawing always has model space.
                Dim model As IAcadLayout = FindLayout("Model")
                Return If(model Is Nothing, Nothing, DirectCast(model.Block, IAcadModelSpace))
            End Get
        End Property

        ''' <summary>
        ''' The block of the active layout.
        ''' </summary>
        Public ReadOnly Property PaperSpace As IAcadPaperSpace
            Get
                Return If(ActiveLayout Is Nothing, Nothing, DirectCast(ActiveLayout.Block, IAcadPaperSpace))
            End Get
        End Property

        ''' <summary>
        ''' The layer that CLAYER names.
        ''' </summary>
        Public ReadOnly Property ActiveLayer As AcadLayer
            Get
                ' Each call builds a fresh AcadLayer from the CLAYER text, even for a name no
                ' LAYER item declares, while the real property returns the layer object held by
                ' the drawing.
                Return New AcadLayer With {.Name = activeLayerName}
            End Get
        End Property

        ''' <summary>
        ''' A number is given as a Double, any other value as its text; an unset variable throws.
        ''' </summary>
        Public Function GetVariable(ByVal name As String) As Object Implements IAcadDocument.GetVariable
            If Not variables.ContainsKey(name) Then Throw New ArgumentException("Unknown variable " & name & ".")
            Return variables(name)
        End Function

        Public Sub Close()
            If app.ActiveDocument Is Me Then app.ActiveDocument = Nothing
        End Sub
    End Class

End Namespace
