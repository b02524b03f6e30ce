' Stand-in for Excel (Microsoft.Office.Interop.Excel): no interop package is available, so this
' small in-memory model takes the host's place. It is not the real product.
' Cell formats, validation, conditional formats and hyperlinks.
Imports System.Collections.ObjectModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>Where a format object keeps its settings: in the cells of a range, or in a table of its own.</summary>
    Friend NotInheritable Class PropBag
        Private ReadOnly src As Range, prefix As String, unsetIsNull As Boolean
        Private ReadOnly own As New Dictionary(Of String, Object)

        Friend Sub New(src As Range, prefix As String)
            Me.src = src
            Me.prefix = prefix
        End Sub

        Friend Sub New(Optional unsetIsNull As Boolean = False)
            Me.unsetIsNull = unsetIsNull
        End Sub

        Friend Function [Get](name As String, def As Object) As Object
            If src IsNot Nothing Then Return src.ReadStyle(prefix & name, def)
            Dim v As Object = Nothing
            If own.TryGetValue(name, v) Then Return v
            Return If(unsetIsNull, DBNull.Value, def)
        End Function

        Friend Sub [Set](name As String, value As Object)
            If src IsNot Nothing Then src.WriteStyle(prefix & name, value) Else own(name) = value
        End Sub
    End Class

    Public Class Font
        Friend ReadOnly B As PropBag
        Friend DefName As String = "Calibri", DefSize As Double = 11

        Friend Sub New(b As PropBag)
            Me.B = b
        End Sub

        Public Property Bold As Object
            Get
                Return B.Get("Bold", False)
            End Get
            Set(value As Object)
                B.Set("Bold", value)
            End Set
        End Property

        Public Property Italic As Object
            Get
                Return B.Get("Italic", False)
            End Get
            Set(value As Object)
                B.Set("Italic", value)
            End Set
        End Property

        Public Property Color As Object
            Get
                Return B.Get("Color", 0)
            End Get
            Set(value As Object)
                B.Set("Color", value)
            End Set
        End Property

        Public Property Name As Object
            Get
                Return B.Get("Name", DefName)
            End Get
            Set(value As Object)
                B.Set("Name", value)
            End Set
        End Property

        Public Property Size As Object
            Get
                Return B.Get("Size", DefSize)
            End Get
            Set(value As Object)
                B.Set("Size", value)
            End Set
        End Property

        Public Property Underline As Object
            Get
                Return B.Get("Underline", XlUnderlineStyle.xlUnderlineStyleNone)
            End Get
            Set(value As Object)
                B.Set("Underline", value)
            End Set
        End Property
    End Class

    Public Class Interior
        Friend ReadOnly B As PropBag

        Friend Sub New(b As PropBag)
            Me.B = b
        End Sub

        ''' <summary>Setting a colour gives a solid fill, as in Excel.</summary>
        Public Property Color As Object
            Get
                Return B.Get("Color", &HFFFFFF)
            End Get
            Set(value As Object)
                B.Set("Color", value)
                B.Set("Pattern", Constants.xlSolid)
            End Set
        End Property

        Public Property ColorIndex As Object
            Get
                Return B.Get("ColorIndex", Constants.xlNone)
            End Get
            Set(value As Object)
                B.Set("ColorIndex", value)
                If CInt(value) <> Constants.xlNone Then B.Set("Pattern", Constants.xlSolid)
            End Set
        End Property

        Public Property Pattern As Object
            Get
                Return B.Get("Pattern", Constants.xlNone)
            End Get
            Set(value As Object)
                B.Set("Pattern", value)
            End Set
        End Property
    End Class

    Public Class Border
        Friend ReadOnly B As PropBag, Twin As PropBag

        ''' <summary>twin is the neighbouring cells' facing edge, which is the same line in Excel.</summary>
        Friend Sub New(b As PropBag, Optional twin As PropBag = Nothing)
            Me.B = b
            Me.Twin = twin
        End Sub

        Private Sub Put(name As String, value As Object)
            B.Set(name, value)
            If Twin IsNot Nothing Then Twin.Set(name, value)
        End Sub

        Public Property Color As Object
            Get
                Return B.Get("Color", 0)
            End Get
            Set(value As Object)
                Put("Color", value)
            End Set
        End Property

        Public Property LineStyle As Object
            Get
                Return B.Get("LineStyle", XlLineStyle.xlLineStyleNone)
            End Get
            Set(value As Object)
                Put("LineStyle", value)
            End Set
        End Property

        Public Property Weight As Object
            Get
                Return B.Get("Weight", 2)
            End Get
            Set(value As Object)
                Put("Weight", value)
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly rg As Range
        Private ReadOnly own As New Dictionary(Of Integer, Border)

        Friend Sub New(rg As Range)
            Me.rg = rg
        End Sub

        ''' <summary>An edge of the range; Excel's older xlLeft/xlTop/xlBottom/xlRight also name the edges.</summary>
        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Dim i As Integer = Index
                Select Case i
                    Case Constants.xlLeft : i = XlBordersIndex.xlEdgeLeft
                    Case Constants.xlTop : i = XlBordersIndex.xlEdgeTop
                    Case Constants.xlBottom : i = XlBordersIndex.xlEdgeBottom
                    Case Constants.xlRight : i = XlBordersIndex.xlEdgeRight
                End Select
                If rg Is Nothing OrElse (i = XlBordersIndex.xlInsideVertical AndAlso rg.NC = 1) OrElse (i = XlBordersIndex.xlInsideHorizontal AndAlso rg.NR = 1) Then
                    If Not own.ContainsKey(i) Then own(i) = New Border(New PropBag())
                    Return own(i)
                End If
                Dim r = rg.R, c = rg.C, nr = rg.NR, nc = rg.NC, r2 = r + nr - 1, c2 = c + nc - 1
                Select Case i
                    Case XlBordersIndex.xlEdgeLeft : Return Edge(r, c, nr, 1, XlBordersIndex.xlEdgeLeft, r, c - 1, XlBordersIndex.xlEdgeRight)
                    Case XlBordersIndex.xlEdgeTop : Return Edge(r, c, 1, nc, XlBordersIndex.xlEdgeTop, r - 1, c, XlBordersIndex.xlEdgeBottom)
                    Case XlBordersIndex.xlEdgeBottom : Return Edge(r2, c, 1, nc, XlBordersIndex.xlEdgeBottom, r2 + 1, c, XlBordersIndex.xlEdgeTop)
                    Case XlBordersIndex.xlEdgeRight : Return Edge(r, c2, nr, 1, XlBordersIndex.xlEdgeRight, r, c2 + 1, XlBordersIndex.xlEdgeLeft)
                    Case XlBordersIndex.xlInsideVertical : Return Edge(r, c, nr, nc - 1, XlBordersIndex.xlEdgeRight, r, c + 1, XlBordersIndex.xlEdgeLeft)
                    Case XlBordersIndex.xlInsideHorizontal : Return Edge(r, c, nr - 1, nc, XlBordersIndex.xlEdgeBottom, r + 1, c, XlBordersIndex.xlEdgeTop)
                End Select
                Return New Border(New PropBag(rg, "Bd" & i & "."))
            End Get
        End Property

        Private Function Edge(r As Integer, c As Integer, nr As Integer, nc As Integer, key As Integer, tr As Integer, tc As Integer, tkey As Integer) As Border
            Dim twin As PropBag = Nothing
            If tr >= 1 AndAlso tc >= 1 AndAlso tr + nr - 1 <= MaxRows AndAlso tc + nc - 1 <= MaxCols Then
                twin = New PropBag(New Range(rg.Sheet, tr, tc, nr, nc), "Bd" & tkey & ".")
            End If
            Return New Border(New PropBag(New Range(rg.Sheet, r, c, nr, nc), "Bd" & key & "."), twin)
        End Function
    End Class

    Public Class Validation
        Friend Rg As Range, VType As Integer
        Public Property AlertStyle As Integer = 1
        Public Property [Operator] As Integer = XlFormatConditionOperator.xlBetween
        Public Property Formula1 As String = ""
        Public Property Formula2 As String = ""
        Public Property IgnoreBlank As Boolean = True
        Public Property IMEMode As Integer
        Public Property InputTitle As String = ""
        Public Property InputMessage As String = ""
        Public Property ErrorTitle As String = ""
        Public Property ErrorMessage As String = ""
        Public Property ShowInput As Boolean = True
        Public Property ShowError As Boolean = True

        Public ReadOnly Property Type As Integer
            Get
                Return VType
            End Get
        End Property

        ''' <summary>
        ''' Add overwrites any validation the cells already have. Excel's Add raises an error on
        ''' cells that already carry validation, so callers there must Delete first; code that works
        ''' here may still fail against Excel.
        ''' </summary>
        Public Sub Add(Type As Integer, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing,
                       Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
            VType = Type
            If Given(AlertStyle) Then Me.AlertStyle = CInt(AlertStyle)
            If Given([Operator]) Then Me.Operator = CInt([Operator])
            If Given(Formula1) Then Me.Formula1 = CStr(Formula1)
            If Given(Formula2) Then Me.Formula2 = CStr(Formula2)
            Rg.WriteStyle("Validation", Me)
        End Sub

        Public Sub Delete()
            Rg.ClearStyle("Validation")
            VType = 0
        End Sub
    End Class

    ''' <summary>A conditional format; its Font and Interior read DBNull for what it does not set.</summary>
    Public Class FormatCondition
        Public Property Type As Integer
        Public Property [Operator] As Integer
        Public Property Formula1 As String = ""
        Public Property Formula2 As String = ""
        Public Property TextOperator As Integer
        Public Property TextOperandType As Integer
        Public Property NumberFormat As Object = ""
        Public Property NumberFormatLocal As Object = ""
        Public ReadOnly Property AppliesTo As Range
        Public ReadOnly Property Font As New Font(New PropBag(True))
        Public ReadOnly Property Interior As New Interior(New PropBag(True))
        Public ReadOnly Property Borders As New Borders(Nothing)

        Friend Sub New(appliesTo As Range)
            Me.AppliesTo = appliesTo
        End Sub
    End Class

    Public Class FormatConditions
        Inherits ReadOnlyCollection(Of FormatCondition)
        Private ReadOnly rg As Range

        Friend Sub New(rg As Range)
            MyBase.New(rg.Sheet.Conds.FindAll(Function(f) f.AppliesTo.Intersects(rg)))
            Me.rg = rg
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As FormatCondition
            Get
                Return Pick(Me, Index, Nothing)
            End Get
        End Property

        ''' <summary>A formula without "=" gets one, as in Excel.</summary>
        Public Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing,
                            Optional Formula2 As Object = Nothing) As FormatCondition
            Dim f As New FormatCondition(rg.Cells) With {.Type = Type, .Formula1 = AsFormula(Formula1), .Formula2 = AsFormula(Formula2)}
            If Type = XlFormatConditionType.xlCellValue Then f.Operator = If(Given([Operator]), CInt([Operator]), XlFormatConditionOperator.xlBetween)
            rg.Sheet.Conds.Add(f)
            rg.Sheet.Touch()
            Return f
        End Function

        Private Shared Function AsFormula(o As Object) As String
            If Not Given(o) Then Return ""
            Return If(CStr(o).StartsWith("="), CStr(o), "=" & CStr(o))
        End Function
    End Class

    Public Class Areas
        Private ReadOnly rg As Range

        Friend Sub New(rg As Range)
            Me.rg = rg
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return 1
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Range
            Get
                Return Pick({rg.Cells}, Index, Nothing)
            End Get
        End Property
    End Class

    Public Class Characters
        Private ReadOnly rg As Range, start As Integer, length As Integer

        Friend Sub New(rg As Range, start As Integer, length As Integer)
            Me.rg = rg
            Me.start = start
            Me.length = length
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Dim t = rg.Text
                Dim n = If(TypeOf t Is String, CStr(t).Length, 0) - start + 1
                Return Math.Max(0, If(length < 0, n, Math.Min(length, n)))
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                ' This gives the Font of the whole range, so a format set through
                ' Characters(Start, Length).Font reaches every character of the cells. In Excel it
                ' reaches only the chosen characters.
                Return rg.Font
            End Get
        End Property
    End Class

    Public Class Hyperlink
        Public Property Address As String = ""
        Public Property SubAddress As String = ""
        Public Property ScreenTip As String = ""
        Public Property TextToDisplay As String = ""
        Public ReadOnly Property Range As Range

        Friend Sub New(anchor As Range)
            Range = anchor
        End Sub
    End Class

    Public Class Hyperlinks
        Inherits ReadOnlyCollection(Of Hyperlink)
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet, rg As Range)
            MyBase.New(sheet.Links.FindAll(Function(h) rg Is Nothing OrElse h.Range.Intersects(rg)))
            Me.sheet = sheet
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Hyperlink
            Get
                Return Pick(Me, Index, Nothing)
            End Get
        End Property

        ''' <summary>Replaces any link on the anchor; the cell shows TextToDisplay, or the address when it was empty.</summary>
        Public Function Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing,
                            Optional TextToDisplay As Object = Nothing) As Object
            Dim a = DirectCast(Anchor, Range).Cells
            Dim link As New Hyperlink(a) With {.Address = If(Address, ""), .SubAddress = If(Given(SubAddress), CStr(SubAddress), ""),
                                              .ScreenTip = If(Given(ScreenTip), CStr(ScreenTip), "")}
            If Given(TextToDisplay) Then
                link.TextToDisplay = CStr(TextToDisplay)
            Else
                link.TextToDisplay = CStr(a.Item(1, 1).Text)
                If link.TextToDisplay = "" Then link.TextToDisplay = If(link.Address <> "", link.Address, link.SubAddress)
            End If
            sheet.Links.RemoveAll(Function(h) h.Range.Intersects(a))
            sheet.Links.Add(link)
            sheet.SetCell(a.R, a.C, link.TextToDisplay, False)
            Return link
        End Function
    End Class

End Namespace
