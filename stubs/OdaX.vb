' Stand-in for the CAD system's OdaX automation types: only the members that the program calls,
' holding what TeighaX.AcadDocument reads from a drawing in the stand-in's text form.
Namespace OdaX

    Public Interface IAcadEntity
        ReadOnly Property ObjectName As String
    End Interface

    Public Interface IAcadText
        Inherits IAcadEntity
        ReadOnly Property StyleName As String
        ReadOnly Property Height As Double
    End Interface

    Public Interface IAcadMText
        Inherits IAcadEntity
        ReadOnly Property StyleName As String
        ReadOnly Property Height As Double
    End Interface

    Public Interface IAcadLWPolyline
        Inherits IAcadEntity
        ReadOnly Property Layer As String
        ReadOnly Property Closed As Boolean
    End Interface

    Public Interface IAcadBlockReference
        Inherits IAcadEntity
        ReadOnly Property Name As String
        Function GetAttributes() As Object
    End Interface

    Public Interface IAcadAttributeReference
        Inherits IAcadEntity
        ReadOnly Property TagString As String
        ReadOnly Property TextString As String
    End Interface

    ''' <summary>
    ''' One drawing item: its ObjectName tells which of the interfaces hold for it.
    ''' </summary>
    Public Class AcadEntity
        Implements IAcadText, IAcadMText, IAcadLWPolyline, IAcadBlockReference, IAcadAttributeReference

        ''' <summary>
        ''' Every entity implements every interface here, so a cast to the wrong one succeeds and
        ''' reads empty or zero properties; a real OdaX entity supports only the interfaces of its
        ''' own kind, so such a cast fails.
        ''' </summary>
        Public Property ObjectName As String Implements IAcadEntity.ObjectName
        Public Property StyleName As String Implements IAcadText.StyleName, IAcadMText.StyleName
        Public Property Height As Double Implements IAcadText.Height, IAcadMText.Height
        Public Property Layer As String Implements IAcadLWPolyline.Layer
        Public Property Closed As Boolean Implements IAcadLWPolyline.Closed
        Public Property Name As String Implements IAcadBlockReference.Name
        Public Property TagString As String Implements IAcadAttributeReference.TagString
        Public Property TextString As String Implements IAcadAttributeReference.TextString
        Public ReadOnly Attributes As New List(Of AcadEntity)

        Public Function GetAttributes() As Object Implements IAcadBlockReference.GetAttributes
            Return Attributes.ToArray()
        End Function
    End Class

    Public Interface IAcadBlock
        Inherits IEnumerable
        ReadOnly Property Name As String
        ReadOnly Property IsXRef As Boolean
        ReadOnly Property Count As Integer
        Function Item(ByVal index As Object) As Object
    End Interface

    Public Interface IAcadModelSpace
        Inherits IAcadBlock
    End Interface

    Public Interface IAcadPaperSpace
        Inherits IAcadBlock
    End Interface

    Public Interface IOdaBlock
        Inherits IAcadBlock
        ReadOnly Property Path As String
        ReadOnly Property isUnloaded As Boolean
        ReadOnly Property isFromOverlayReference As Boolean
    End Interface

    ''' <summary>
    ''' A block definition, an external reference or the block of a layout, with its entities in
    ''' drawing order.
    ''' </summary>
    Public Class AcadBlock
        Implements IOdaBlock, IAcadModelSpace, IAcadPaperSpace

        Public ReadOnly Entities As New List(Of AcadEntity)
        Public Property Name As String Implements IAcadBlock.Name
        Public Property IsXRef As Boolean Implements IAcadBlock.IsXRef
        Public Property Path As String Implements IOdaBlock.Path
        Public Property isUnloaded As Boolean Implements IOdaBlock.isUnloaded
        Public Property isFromOverlayReference As Boolean Implements IOdaBlock.isFromOverlayReference

        Public ReadOnly Property Count As Integer Implements IAcadBlock.Count
            Get
                Return Entities.Count
            End Get
        End Property

        Public Function Item(ByVal index As Object) As Object Implements IAcadBlock.Item
            Return Entities(CInt(index))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.GetEnumerator()
        End Function
    End Class

    Public Interface IAcadBlocks
        Inherits IEnumerable
    End Interface

    Public Interface IAcadLayouts
        Inherits IEnumerable
        ReadOnly Property Count As Integer
    End Interface

    ''' <summary>
    ''' The document's layouts or block definitions, in drawing order.
    ''' </summary>
    Public Class AcadCollection
        Implements IAcadLayouts, IAcadBlocks

        Public ReadOnly Items As New List(Of Object)

        Public ReadOnly Property Count As Integer Implements IAcadLayouts.Count
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Interface IAcadLayout
        ReadOnly Property Name As String
        ReadOnly Property Block As IAcadBlock
        Sub GetPaperSize(ByRef width As Double, ByRef height As Double)
    End Interface

    Public Class AcadLayout
        Implements IAcadLayout

        Public Property Name As String Implements IAcadLayout.Name
        Public Property Block As IAcadBlock Implements IAcadLayout.Block
        Public Property Width As Double
        Public Property Height As Double

        Public Sub GetPaperSize(ByRef width As Double, ByRef height As Double) Implements IAcadLayout.GetPaperSize
            width = Me.Width
            height = Me.Height
        End Sub
    End Class

    Public Interface IAcadTextStyle
        ReadOnly Property Name As String
        ReadOnly Property FontFile As String
        Sub GetFont(ByRef typeFace As String, ByRef bold As Boolean, ByRef italic As Boolean, ByRef charset As Long, ByRef pitchAndFamily As Long)
    End Interface

    Public Class AcadTextStyle
        Implements IAcadTextStyle

        Public Property Name As String Implements IAcadTextStyle.Name
        Public Property FontFile As String Implements IAcadTextStyle.FontFile
        Public Property TypeFace As String = ""

        ''' <summary>
        ''' Gives the TrueType face name, or an empty one for an SHX font.
        ''' </summary>
        Public Sub GetFont(ByRef typeFace As String, ByRef bold As Boolean, ByRef italic As Boolean, ByRef charset As Long, ByRef pitchAndFamily As Long) Implements IAcadTextStyle.GetFont
            ' Bold, italic, charset and pitchAndFamily are always False or 0 here, whatever the
            ' style, while the real GetFont reports the style's own font settings.
            typeFace = Me.TypeFace
            bold = False
            italic = False
            charset = 0
            pitchAndFamily = 0
        End Sub
    End Class

    Public Class AcadLayer
        Public Property Name As String
    End Class

End Namespace
