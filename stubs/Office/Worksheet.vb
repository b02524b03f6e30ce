' Stand-in for Excel (Microsoft.Office.Interop.Excel): no interop package is available, so this
' small in-memory model takes the host's place. It is not the real product.
' Worksheets, their sparse cell store, and shapes.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Cell1 or Cell2 given as a Range is used only for its position, and the block is built on
    ''' this sheet even when that Range belongs to another sheet; Excel instead fails with error
    ''' 1004 when either one lies on a different sheet.
    ''' </summary>
    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        ''' <summary>The cells that hold a value, formula or format, keyed by position; each maps a key ("V", "F", "Font.Bold"...) to its setting.</summary>
        Friend ReadOnly Data As New Dictionary(Of Long, Dictionary(Of String, Object))
        Friend ReadOnly Merges As New List(Of Range), Conds As New List(Of FormatCondition), Links As New List(Of Hyperlink)
        Friend ReadOnly HiddenRows As New HashSet(Of Integer), HiddenCols As New HashSet(Of Integer)
        Friend ReadOnly ShapeList As New List(Of Shape)
        Friend Sel As Range, Act As Range
        Private lastShapeId As Integer

        Public Property Name As String
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        ''' <summary>
        ''' This stub lets StandardHeight be set, but in Excel it is read-only. Every row here has
        ''' this one height, or 0 when hidden, because no row keeps a height of its own.
        ''' </summary>
        Public Property StandardHeight As Double = 13.5
        Public Property StandardWidth As Double = 8.43

        Friend Sub New(book As Workbook, name As String)
            Me.Book = book
            Me.Name = name
            lastShapeId = 1024 * book.SheetCount
            Sel = New Range(Me, 1, 1, 1, 1)
            Act = Sel
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return Book.SheetList.IndexOf(Me) + 1
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Book.App
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols, 2)
            End Get
        End Property

        ''' <summary>An address ("A1", "$A$1:$B$3", "A:C", "2:4", a defined name), or the block spanning two cells or addresses.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim a = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range).Cells, Parse(CStr(Cell1)))
                If Not Given(Cell2) Then Return a
                Dim b = If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range).Cells, Parse(CStr(Cell2)))
                Dim r = Math.Min(a.R, b.R), c = Math.Min(a.C, b.C)
                Return New Range(Me, r, c, Math.Max(a.R + a.NR, b.R + b.NR) - r, Math.Max(a.C + a.NC, b.C + b.NC) - c)
            End Get
        End Property

        Private Function Parse(address As String) As Range
            Dim t = address.Trim().TrimStart("="c)
            Dim nm = Book.NameList.Find(t)
            If nm IsNot Nothing Then t = nm.RefersTo.TrimStart("="c)
            Dim bang = t.LastIndexOf("!"c)
            If bang >= 0 Then
                Dim target = Book.Worksheets.FirstOrDefault(Function(s) String.Equals(s.Name, t.Substring(0, bang).Trim("'"c).Replace("''", "'"), StringComparison.OrdinalIgnoreCase))
                If target Is Nothing OrElse (target IsNot Me AndAlso nm Is Nothing) Then Throw XlError("Method 'Range' of object '_Worksheet' failed")
                Return target.Parse(t.Substring(bang + 1))
            End If
            Dim m = Regex.Match(t.Replace("$", ""), "^([A-Za-z]{1,3})?([0-9]{1,7})?(:([A-Za-z]{1,3})?([0-9]{1,7})?)?$")
            If Not m.Success OrElse (Not m.Groups(3).Success AndAlso (m.Groups(1).Value = "" OrElse m.Groups(2).Value = "")) Then
                Throw XlError("Method 'Range' of object '_Worksheet' failed")
            End If
            Dim a = Side(m.Groups(1).Value, m.Groups(2).Value)
            Return If(m.Groups(3).Success, Range(a, Side(m.Groups(4).Value, m.Groups(5).Value)), a)
        End Function

        Private Function Side(col As String, row As String) As Range
            If col = "" AndAlso row = "" Then Throw XlError("Method 'Range' of object '_Worksheet' failed")
            If col = "" Then Return New Range(Me, CInt(row), 1, 1, MaxCols)
            If row = "" Then Return New Range(Me, 1, ColNumber(col), MaxRows, 1)
            Return New Range(Me, CInt(row), ColNumber(col), 1, 1)
        End Function

        ''' <summary>The block spanning every cell that holds something (merged blocks too), or A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 = MaxRows, c1 = MaxCols, r2 = 0, c2 = 0
                Dim spans = Data.Keys.Select(Function(k) New Range(Me, CInt(k \ MaxCols) + 1, CInt(k Mod MaxCols) + 1, 1, 1)).Concat(Merges)
                For Each s In spans
                    r1 = Math.Min(r1, s.R) : c1 = Math.Min(c1, s.C) : r2 = Math.Max(r2, s.R + s.NR - 1) : c2 = Math.Max(c2, s.C + s.NC - 1)
                Next
                Return If(r2 = 0, New Range(Me, 1, 1, 1, 1), New Range(Me, r1, c1, r2 - r1 + 1, c2 - c1 + 1))
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(Me)
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me, Nothing)
            End Get
        End Property

        ''' <summary>The sheet's ChartObjects, or with Index one of them.</summary>
        Public Function ChartObjects(Optional Index As Object = Nothing) As Object
            Dim all As New ChartObjects(Me)
            Return If(Given(Index), all.Item(Index), all)
        End Function

        ''' <summary>Activates the sheet's workbook too; SheetActivate fires when the active sheet changes.</summary>
        Public Sub Activate()
            If Visible <> XlSheetVisibility.xlSheetVisible Then Throw XlError("Activate method of Worksheet class failed")
            Book.Activate()
            If Book.ActiveSheetObj IsNot Me Then
                Book.ActiveSheetObj = Me
                Book.App.OnSheetActivate(Me)
            End If
        End Sub

        ''' <summary>
        ''' This passes the call on to the workbook's PrintOut, while Excel's Worksheet.PrintOut
        ''' prints this sheet alone.
        ''' </summary>
        Public Sub PrintOut()
            Book.PrintOut()
        End Sub

        Friend Shared Function Key(r As Integer, c As Integer) As Long
            Return CLng(r - 1) * MaxCols + (c - 1)
        End Function

        Friend Function Cell(r As Integer, c As Integer) As Dictionary(Of String, Object)
            Dim d As Dictionary(Of String, Object) = Nothing
            Data.TryGetValue(Key(r, c), d)
            Return d
        End Function

        Friend Function CellAt(r As Integer, c As Integer) As Dictionary(Of String, Object)
            Dim d = Cell(r, c)
            If d Is Nothing Then
                d = New Dictionary(Of String, Object)
                Data(Key(r, c)) = d
            End If
            Return d
        End Function

        Friend Function StoredIn(rg As Range) As List(Of Dictionary(Of String, Object))
            If CLng(rg.NR) * rg.NC > Data.Count Then
                Return Data.Where(Function(kv) rg.Overlap(New Range(Me, CInt(kv.Key \ MaxCols) + 1, CInt(kv.Key Mod MaxCols) + 1, 1, 1)) > 0).
                            Select(Function(kv) kv.Value).ToList()
            End If
            Dim list As New List(Of Dictionary(Of String, Object))
            For r = rg.R To rg.R + rg.NR - 1
                For c = rg.C To rg.C + rg.NC - 1
                    If Cell(r, c) IsNot Nothing Then list.Add(Cell(r, c))
                Next
            Next
            Return list
        End Function

        Friend Sub Prune()
            For Each k In Data.Where(Function(kv) kv.Value.Count = 0).Select(Function(kv) kv.Key).ToList()
                Data.Remove(k)
            Next
        End Sub

        Friend Sub Touch()
            Book.Saved = False
        End Sub

        ''' <summary>Stores what was typed: text starting with "=" is a formula, "" empties the cell, number text becomes a number.</summary>
        Friend Sub SetCell(r As Integer, c As Integer, v As Object, r1c1 As Boolean)
            Dim d = CellAt(r, c), s = TryCast(v, String), x As Double
            d.Remove("V")
            d.Remove("F")
            If s IsNot Nothing AndAlso s.Length > 1 AndAlso s.StartsWith("=") Then
                d("F") = If(r1c1, ToA1(s, r, c), s)
            ElseIf Array.IndexOf(ErrorNames, s) >= 0 Then
                d("V") = ErrorCode(s)
            ElseIf s <> "" Then
                Dim nf As Object = Nothing
                d.TryGetValue("NumberFormat", nf)
                ' Only plain number text becomes a number here. Excel also converts text such as
                ' dates or TRUE/FALSE into dates or Booleans, but this stub keeps such text as a
                ' string.
                d("V") = If(CStr(nf) <> "@" AndAlso Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, x), CObj(x), s)
            ElseIf s Is Nothing AndAlso v IsNot Nothing AndAlso Not TypeOf v Is DBNull Then
                d("V") = If(TypeOf v Is Integer, CObj(CDbl(v)), v)
            End If
            Prune()
            Touch()
        End Sub

        Friend Function RowHeight(r As Integer) As Double
            Return If(HiddenRows.Contains(r), 0, StandardHeight)
        End Function

        ''' <summary>Column width in points: characters of an 8-pixel digit plus 5 pixels of padding.</summary>
        Friend Function ColWidth(c As Integer) As Double
            Return If(HiddenCols.Contains(c), 0, Math.Round(StandardWidth * 8 + 5) * 0.75)
        End Function

        Friend Function RowsHeight(first As Integer, n As Integer) As Double
            Return (n - HiddenRows.Where(Function(x) x >= first AndAlso x < first + n).Count()) * StandardHeight
        End Function

        Friend Function ColsWidth(first As Integer, n As Integer) As Double
            Return (n - HiddenCols.Where(Function(x) x >= first AndAlso x < first + n).Count()) * ColWidth(0)
        End Function

        Friend Function RowAt(y As Double) As Integer
            Dim r = 1, acc = RowHeight(1)
            Do While y >= acc AndAlso r < MaxRows
                r += 1
                acc += RowHeight(r)
            Loop
            Return r
        End Function

        Friend Function ColAt(x As Double) As Integer
            Dim c = 1, acc = ColWidth(1)
            Do While x >= acc AndAlso c < MaxCols
                c += 1
                acc += ColWidth(c)
            Loop
            Return c
        End Function

        ''' <summary>Shape ids run in a block of 1024 of each sheet's own (from 1025 on the first sheet made, 2049 on the second...); the name counts with them: "Picture 1", "Chart 2"...</summary>
        Friend Function AddShape(s As Shape, prefix As String) As Shape
            lastShapeId += 1
            s.ShapeId = lastShapeId
            s.Name = prefix & " " & (lastShapeId Mod 1024)
            ShapeList.Add(s)
            Touch()
            Return s
        End Function
    End Class

    Public Class Shape
        Friend ReadOnly Sheet As Worksheet, ShapeType As MsoShapeType
        Friend ShapeId As Integer
        Public Property Name As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single

        Friend Sub New(sheet As Worksheet, type As MsoShapeType)
            Me.Sheet = sheet
            ShapeType = type
        End Sub

        Public ReadOnly Property ID As Integer
            Get
                Return ShapeId
            End Get
        End Property

        Public ReadOnly Property Type As MsoShapeType
            Get
                Return ShapeType
            End Get
        End Property

        Public ReadOnly Property TopLeftCell As Range
            Get
                Return New Range(Sheet, Sheet.RowAt(Top), Sheet.ColAt(Left), 1, 1)
            End Get
        End Property

        Public ReadOnly Property BottomRightCell As Range
            Get
                Return New Range(Sheet, Sheet.RowAt(Top + Height), Sheet.ColAt(Left + Width), 1, 1)
            End Get
        End Property

        Public ReadOnly Property ZOrderPosition As Integer
            Get
                Return Sheet.ShapeList.IndexOf(Me) + 1
            End Get
        End Property
    End Class

    Public Class Shapes
        Inherits ReadOnlyCollection(Of Shape)
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            MyBase.New(sheet.ShapeList)
            Me.sheet = sheet
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Shape
            Get
                Return Pick(Me, Index, Function(s) s.Name)
            End Get
        End Property

        ''' <summary>The file is not read, so a negative Width or Height (Excel's "original size") gives 0.</summary>
        Public Function AddPicture(Filename As String, LinkToFile As Object, SaveWithDocument As Object,
                                   Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Dim s As New Shape(sheet, If(CBool(LinkToFile), MsoShapeType.msoLinkedPicture, MsoShapeType.msoPicture)) With {
                .Left = Left, .Top = Top, .Width = Math.Max(0, Width), .Height = Math.Max(0, Height)}
            Return sheet.AddShape(s, "Picture")
        End Function
    End Class

End Namespace
