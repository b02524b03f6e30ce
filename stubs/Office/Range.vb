' Stand-in for Excel (Microsoft.Office.Interop.Excel): no interop package is available, so this
' small in-memory model takes the host's place. It is not the real product.
' Range: a rectangular block of one worksheet's cells; no formulas are calculated.
Imports System.Collections
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' A block of cells (R, C, NR rows, NC columns). Its Rows and Columns are the same block seen as
    ''' rows or as columns: that decides what Count, Item(i) and For Each give.
    ''' </summary>
    Public Class Range
        Implements IEnumerable
        Friend ReadOnly Sheet As Worksheet, R As Integer, C As Integer, NR As Integer, NC As Integer
        Private ReadOnly mode As Integer

        Friend Sub New(sheet As Worksheet, r As Integer, c As Integer, nr As Integer, nc As Integer, Optional mode As Integer = 0)
            If r < 1 OrElse c < 1 OrElse nr < 1 OrElse nc < 1 OrElse r + nr - 1 > MaxRows OrElse c + nc - 1 > MaxCols Then
                Throw XlError("Application-defined or object-defined error")
            End If
            Me.Sheet = sheet
            Me.R = r
            Me.C = c
            Me.NR = nr
            Me.NC = nc
            Me.mode = mode
        End Sub

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Sheet.Book.App
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If mode = 1 Then Return NR
                If mode = 2 Then Return NC
                Return CInt(CLng(NR) * NC)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, R, C, NR, NC)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R, C, NR, NC, 1)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, R, C, NR, NC, 2)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, R, 1, NR, MaxCols)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, C, MaxRows, NC)
            End Get
        End Property

        ''' <summary>Item(row, column) is a cell relative to the block; Item(i) the i-th row, column or cell.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If XlRef.Given(ColumnIndex) Then
                    Dim col = If(TypeOf ColumnIndex Is String, XlRef.ColNumber(CStr(ColumnIndex)), CInt(ColumnIndex))
                    Return New Range(Sheet, R + CInt(RowIndex) - 1, C + col - 1, 1, 1)
                End If
                Dim i = CInt(RowIndex)
                If mode = 1 Then Return New Range(Sheet, R + i - 1, C, 1, NC)
                If mode = 2 Then Return New Range(Sheet, R, C + i - 1, NR, 1)
                Return New Range(Sheet, R + (i - 1) \ NC, C + (i - 1) Mod NC, 1, 1)
            End Get
        End Property

        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If mode = 1 OrElse mode = 2 Then
                For i = 1 To Count
                    Yield Item(i)
                Next
            Else
                For i = 0 To NR - 1
                    For j = 0 To NC - 1
                        Yield New Range(Sheet, R + i, C + j, 1, 1)
                    Next
                Next
            End If
        End Function

        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True,
                                         Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1,
                                         Optional External As Object = False, Optional RelativeTo As Object = Nothing) As String
            Get
                Dim ra = Flag(RowAbsolute, True), ca = Flag(ColumnAbsolute, True)
                Dim r2 = R + NR - 1, c2 = C + NC - 1, s As String
                If ReferenceStyle = XlReferenceStyle.xlR1C1 Then
                    Dim b = TryCast(RelativeTo, Range)
                    Dim rp = Function(n As Integer) Part("R", n, ra OrElse b Is Nothing, If(b Is Nothing, 0, b.R))
                    Dim cp = Function(n As Integer) Part("C", n, ca OrElse b Is Nothing, If(b Is Nothing, 0, b.C))
                    If NC = MaxCols Then
                        s = rp(R) & If(NR > 1, ":" & rp(r2), "")
                    ElseIf NR = MaxRows Then
                        s = cp(C) & If(NC > 1, ":" & cp(c2), "")
                    Else
                        s = rp(R) & cp(C) & If(NR > 1 OrElse NC > 1, ":" & rp(r2) & cp(c2), "")
                    End If
                Else
                    Dim rs = If(ra, "$", ""), cs = If(ca, "$", "")
                    If NC = MaxCols Then
                        s = rs & R & ":" & rs & r2
                    ElseIf NR = MaxRows Then
                        s = cs & XlRef.ColName(C) & ":" & cs & XlRef.ColName(c2)
                    Else
                        s = cs & XlRef.ColName(C) & rs & R & If(NR > 1 OrElse NC > 1, ":" & cs & XlRef.ColName(c2) & rs & r2, "")
                    End If
                End If
                ' The book name in brackets fails SheetRef's plain-word pattern, so this stub
                ' always quotes the prefix, as in '[Book1]Sheet1'!$A$1. Excel leaves plain names
                ' unquoted: [Book1]Sheet1!$A$1.
                If Flag(External, False) Then s = XlRef.SheetRef("[" & Sheet.Book.Name & "]" & Sheet.Name) & "!" & s
                Return s
            End Get
        End Property

        Private Shared Function Part(letter As String, n As Integer, absolute As Boolean, base As Integer) As String
            If absolute Then Return letter & n
            Return If(n = base, letter, letter & "[" & (n - base) & "]")
        End Function

        Private Shared Function Flag(o As Object, def As Boolean) As Boolean
            Return If(XlRef.Given(o), CBool(o), def)
        End Function

        ' ---- values and formulas

        ''' <summary>One cell gives its value; a larger block a 1-based Object(,) array, as in Excel.</summary>
        Private Function PerCell(f As Func(Of Integer, Integer, Object)) As Object
            If NR = 1 AndAlso NC = 1 Then Return f(R, C)
            Dim a = DirectCast(Array.CreateInstance(GetType(Object), {NR, NC}, {1, 1}), Object(,))
            For i = 1 To NR
                For j = 1 To NC
                    a(i, j) = f(R + i - 1, C + j - 1)
                Next
            Next
            Return a
        End Function

        ''' <summary>A scalar goes into every cell, an array cell by cell; then SheetChange fires once.</summary>
        Private Sub Assign(value As Object, r1c1 As Boolean)
            Dim arr = TryCast(value, Array)
            For i = 0 To NR - 1
                For j = 0 To NC - 1
                    Dim v = value
                    ' When the array is smaller than the block, this stub empties the cells past
                    ' its end, where Excel puts #N/A in them. A one-dimensional array is repeated
                    ' down every row, as in Excel.
                    If arr IsNot Nothing AndAlso arr.Rank = 2 Then
                        Dim ii = arr.GetLowerBound(0) + i, jj = arr.GetLowerBound(1) + j
                        v = If(ii <= arr.GetUpperBound(0) AndAlso jj <= arr.GetUpperBound(1), arr.GetValue(ii, jj), Nothing)
                    ElseIf arr IsNot Nothing Then
                        Dim jj = arr.GetLowerBound(0) + j
                        v = If(jj <= arr.GetUpperBound(0), arr.GetValue(jj), Nothing)
                    End If
                    Sheet.SetCell(R + i, C + j, v, r1c1)
                Next
            Next
            Sheet.Book.App.OnSheetChange(Cells)
        End Sub

        Private Function CellValue(r As Integer, c As Integer, asValue2 As Boolean) As Object
            Dim d = Sheet.Cell(r, c), v As Object = Nothing
            If d Is Nothing OrElse Not d.TryGetValue("V", v) Then Return Nothing
            If asValue2 AndAlso TypeOf v Is Date Then Return CDate(v).ToOADate()
            If asValue2 AndAlso TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function

        Private Function FormulaText(r As Integer, c As Integer, r1c1 As Boolean) As Object
            Dim d = Sheet.Cell(r, c), f As Object = Nothing
            If d IsNot Nothing AndAlso d.TryGetValue("F", f) Then Return If(r1c1, XlRef.ToR1C1(CStr(f), r, c), CStr(f))
            Dim v = CellValue(r, c, False)
            If v Is Nothing Then Return ""
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            If TypeOf v Is Date Then Return CDate(v).ToString(If(CDate(v).TimeOfDay.Ticks = 0, "M/d/yyyy", "M/d/yyyy H:mm:ss"), CultureInfo.InvariantCulture)
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function TextOf(d As Dictionary(Of String, Object)) As String
            Dim v As Object = Nothing, nf As Object = Nothing
            If d Is Nothing OrElse Not d.TryGetValue("V", v) OrElse v Is Nothing Then Return ""
            If TypeOf v Is String Then Return CStr(v)
            If TypeOf v Is Integer Then Return ErrorNames.First(Function(n) ErrorCode(n) = CInt(v))
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            d.TryGetValue("NumberFormat", nf)
            Dim fmt = If(nf Is Nothing, "General", CStr(nf))
            If TypeOf v Is Date AndAlso fmt = "General" Then Return CDate(v).ToShortDateString()
            If fmt = "General" OrElse fmt = "@" Then Return CDbl(v).ToString("G11", CultureInfo.CurrentCulture)
            Try
                ' The Excel format code goes to VB's Format, which does not read every Excel code
                ' (colour tags such as [Red], for one) as Excel does. Such a code may show other
                ' text here than in Excel, or fall back to CStr.
                Return Strings.Format(v, fmt)
            Catch ex As Exception
                Return CStr(v)
            End Try
        End Function

        Public Property Value As Object
            Get
                Return PerCell(Function(r, c) CellValue(r, c, False))
            End Get
            Set(value As Object)
                Assign(value, False)
            End Set
        End Property

        ''' <summary>Like Value, but dates and currency come as Double.</summary>
        Public Property Value2 As Object
            Get
                Return PerCell(Function(r, c) CellValue(r, c, True))
            End Get
            Set(value As Object)
                Assign(value, False)
            End Set
        End Property

        Public Property Formula As Object
            Get
                Return PerCell(Function(r, c) FormulaText(r, c, False))
            End Get
            Set(value As Object)
                Assign(value, False)
            End Set
        End Property

        Public Property FormulaR1C1 As Object
            Get
                Return PerCell(Function(r, c) FormulaText(r, c, True))
            End Get
            Set(value As Object)
                Assign(value, True)
            End Set
        End Property

        ''' <summary>True or False when every cell agrees; DBNull when the block is mixed.</summary>
        Public ReadOnly Property HasFormula As Object
            Get
                Return Agg(Function(d) d IsNot Nothing AndAlso d.ContainsKey("F"))
            End Get
        End Property

        ''' <summary>The displayed text (DBNull when the cells show different texts).</summary>
        Public ReadOnly Property Text As Object
            Get
                Return Agg(AddressOf TextOf)
            End Get
        End Property

        ' ---- formats, kept per cell under a key

        ''' <summary>f of every cell (f(Nothing) for an empty one): the common answer, or DBNull if they differ.</summary>
        Private Function Agg(f As Func(Of Dictionary(Of String, Object), Object)) As Object
            Dim values = Sheet.StoredIn(Me).ConvertAll(Function(d) f(d))
            If values.Count < CLng(NR) * NC Then values.Add(f(Nothing))
            For Each v In values
                If Not Same(v, values(0)) Then Return DBNull.Value
            Next
            Return values(0)
        End Function

        Private Shared Function Same(a As Object, b As Object) As Boolean
            If TypeOf a Is ValueType AndAlso TypeOf b Is ValueType AndAlso IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a) = CDbl(b)
            Return Object.Equals(a, b)
        End Function

        Friend Function ReadStyle(key As String, def As Object) As Object
            Return Agg(Function(d) If(d IsNot Nothing AndAlso d.ContainsKey(key), d(key), def))
        End Function

        Friend Sub WriteStyle(key As String, value As Object)
            For i = R To R + NR - 1
                For j = C To C + NC - 1
                    Sheet.CellAt(i, j)(key) = value
                Next
            Next
            Sheet.Touch()
        End Sub

        Friend Sub ClearStyle(prefix As String)
            For Each d In Sheet.StoredIn(Me)
                For Each k In d.Keys.Where(Function(x) x.StartsWith(prefix)).ToList()
                    d.Remove(k)
                Next
            Next
            Sheet.Prune()
            Sheet.Touch()
        End Sub

        Public ReadOnly Property Font As Font
            Get
                Return New Font(New PropBag(Me, "Font.")) With {.DefName = Sheet.Book.App.StandardFont}
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(New PropBag(Me, "Interior."))
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        Public Property NumberFormat As Object
            Get
                Return ReadStyle("NumberFormat", "General")
            End Get
            Set(value As Object)
                WriteStyle("NumberFormat", value)
            End Set
        End Property

        Public Property NumberFormatLocal As Object
            Get
                ' This gives the same text as NumberFormat. Excel translates NumberFormatLocal
                ' into the user's locale, with local separators and words, so the two differ there
                ' outside English settings.
                Return NumberFormat
            End Get
            Set(value As Object)
                NumberFormat = value
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return ReadStyle("HorizontalAlignment", 1)
            End Get
            Set(value As Object)
                WriteStyle("HorizontalAlignment", value)
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Return ReadStyle("VerticalAlignment", Constants.xlBottom)
            End Get
            Set(value As Object)
                WriteStyle("VerticalAlignment", value)
            End Set
        End Property

        Public Property WrapText As Object
            Get
                Return ReadStyle("WrapText", False)
            End Get
            Set(value As Object)
                WriteStyle("WrapText", value)
            End Set
        End Property

        Public Property IndentLevel As Object
            Get
                Return ReadStyle("IndentLevel", 0)
            End Get
            Set(value As Object)
                WriteStyle("IndentLevel", value)
            End Set
        End Property

        Public Property Orientation As Object
            Get
                Return ReadStyle("Orientation", XlOrientation.xlHorizontal)
            End Get
            Set(value As Object)
                WriteStyle("Orientation", value)
            End Set
        End Property

        Public Property Locked As Object
            Get
                Return ReadStyle("Locked", True)
            End Get
            Set(value As Object)
                WriteStyle("Locked", value)
            End Set
        End Property

        ''' <summary>The cell's validation, or a blank one (Type 0) to Add to.</summary>
        Public ReadOnly Property Validation As Validation
            Get
                ' A cell with no validation gets a blank object whose Type reads 0. In Excel,
                ' reading Type on such a cell raises an error, which some callers use as the test
                ' for "no validation".
                Dim v = If(TryCast(ReadStyle("Validation", Nothing), Validation), New Validation)
                v.Rg = Me
                Return v
            End Get
        End Property

        Public Function HasDataValidation() As Boolean
            Return TypeOf ReadStyle("Validation", Nothing) Is Validation
        End Function

        Public ReadOnly Property FormatConditions As FormatConditions
            Get
                Return New FormatConditions(Me)
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Sheet, Me)
            End Get
        End Property

        Public ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Get
                Return New Characters(Me, If(XlRef.Given(Start), CInt(Start), 1), If(XlRef.Given(Length), CInt(Length), -1))
            End Get
        End Property

        Public ReadOnly Property Areas As Areas
            Get
                Return New Areas(Me)
            End Get
        End Property

        ' ---- merged blocks

        Friend Function Overlap(o As Range) As Long
            Dim h = Math.Min(R + NR, o.R + o.NR) - Math.Max(R, o.R), w = Math.Min(C + NC, o.C + o.NC) - Math.Max(C, o.C)
            Return If(h > 0 AndAlso w > 0, CLng(h) * w, 0L)
        End Function

        Friend Function Intersects(o As Range) As Boolean
            Return o.Sheet Is Sheet AndAlso Overlap(o) > 0
        End Function

        ''' <summary>True when every cell is in a merged block, False when none is, DBNull otherwise.</summary>
        Public Property MergeCells As Object
            Get
                Dim covered = Sheet.Merges.Sum(Function(m) m.Overlap(Me))
                If covered = 0 Then Return False
                If covered = CLng(NR) * NC Then Return True
                Return DBNull.Value
            End Get
            Set(value As Object)
                If CBool(value) Then Merge() Else UnMerge()
            End Set
        End Property

        ''' <summary>The merged block holding this range, or the range itself.</summary>
        Public ReadOnly Property MergeArea As Range
            Get
                Return If(Sheet.Merges.Find(Function(m) m.Overlap(Me) = CLng(NR) * NC), Cells)
            End Get
        End Property

        ''' <summary>Only the top-left value is kept, as in Excel.</summary>
        Public Sub Merge(Optional Across As Object = Nothing)
            If Flag(Across, False) Then
                For Each rw As Range In Rows
                    rw.Merge()
                Next
                Return
            End If
            UnMerge()
            If NR = 1 AndAlso NC = 1 Then Return
            ' Values in cells other than the top-left are dropped with no confirmation. Excel asks
            ' first when its alerts are on.
            For i = R To R + NR - 1
                For j = C To C + NC - 1
                    Dim d = Sheet.Cell(i, j)
                    If d IsNot Nothing AndAlso (i <> R OrElse j <> C) Then
                        d.Remove("V")
                        d.Remove("F")
                    End If
                Next
            Next
            Sheet.Prune()
            Sheet.Merges.Add(Cells)
        End Sub

        Public Sub UnMerge()
            Sheet.Merges.RemoveAll(Function(m) m.Intersects(Me))
            Sheet.Touch()
        End Sub

        ' ---- layout

        ''' <summary>For whole rows or whole columns only, as in Excel.</summary>
        Public Property Hidden As Object
            Get
                Dim hiddenLines = HiddenSet(), first = If(NC = MaxCols, R, C), n = If(NC = MaxCols, NR, NC)
                Dim count = hiddenLines.Where(Function(x) x >= first AndAlso x < first + n).Count()
                If count = 0 Then Return False
                If count = n Then Return True
                Return DBNull.Value
            End Get
            Set(value As Object)
                Dim hiddenLines = HiddenSet(), first = If(NC = MaxCols, R, C), n = If(NC = MaxCols, NR, NC)
                For i = first To first + n - 1
                    If CBool(value) Then hiddenLines.Add(i) Else hiddenLines.Remove(i)
                Next
                Sheet.Touch()
            End Set
        End Property

        Private Function HiddenSet() As HashSet(Of Integer)
            If NC = MaxCols Then Return Sheet.HiddenRows
            If NR = MaxRows Then Return Sheet.HiddenCols
            Throw XlError("Unable to get the Hidden property of the Range class")
        End Function

        Public ReadOnly Property Height As Double
            Get
                Return Sheet.RowsHeight(R, NR)
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Return Sheet.ColsWidth(C, NC)
            End Get
        End Property

        Public ReadOnly Property Top As Double
            Get
                Return Sheet.RowsHeight(1, R - 1)
            End Get
        End Property

        Public ReadOnly Property Left As Double
            Get
                Return Sheet.ColsWidth(1, C - 1)
            End Get
        End Property

        ''' <summary>Only on the active sheet; the top-left cell becomes the active cell, then SheetSelectionChange fires.</summary>
        Public Sub [Select]()
            If Sheet.Book.App.ActiveSheet IsNot Sheet Then Throw XlError("Select method of Range class failed")
            Sheet.Sel = Cells
            Sheet.Act = New Range(Sheet, R, C, 1, 1)
            Sheet.Book.App.OnSelectionChange(Cells)
        End Sub
    End Class

    Friend Module XlRef
        Friend Const MaxRows As Integer = 1048576, MaxCols As Integer = 16384
        ''' <summary>A typed error value is kept as Excel gives it back, an Integer code; numbers are Doubles.</summary>
        Friend ReadOnly ErrorNames As String() = {"#NULL!", "#DIV/0!", "#VALUE!", "#REF!", "#NAME?", "#NUM!", "#N/A"}
        Private ReadOnly A1 As New Regex("(?<![A-Za-z0-9_.])(\$?)([A-Za-z]{1,3})(\$?)([0-9]{1,7})(?![A-Za-z0-9_(.!])")
        Private ReadOnly RC As New Regex("(?<![A-Za-z0-9_.])[Rr](\[-?[0-9]+\]|[0-9]+)?[Cc](\[-?[0-9]+\]|[0-9]+)?(?![A-Za-z0-9_(.!])")
        Private ReadOnly Quoted As New Regex("(""[^""]*""|'[^']*')")

        Function ErrorCode(name As String) As Integer
            Return &H800A0000 + {2000, 2007, 2015, 2023, 2029, 2036, 2042}(Array.IndexOf(ErrorNames, name))
        End Function

        Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

        Function XlError(message As String) As Exception
            Return New COMException(message, &H800A03EC)
        End Function

        ''' <summary>An item of a collection: by 1-based position, or by name when Index is text.</summary>
        Function Pick(Of T)(items As IList(Of T), index As Object, name As Func(Of T, String)) As T
            If TypeOf index Is String AndAlso name IsNot Nothing Then
                For Each x In items
                    If String.Equals(name(x), CStr(index), StringComparison.OrdinalIgnoreCase) Then Return x
                Next
            ElseIf CInt(index) >= 1 AndAlso CInt(index) <= items.Count Then
                Return items(CInt(index) - 1)
            End If
            Throw New COMException("Subscript out of range", &H8002000B)
        End Function

        Function LeafName(path As String) As String
            Return path.Substring(path.LastIndexOfAny({"\"c, "/"c}) + 1)
        End Function

        Function ColName(n As Integer) As String
            Dim s = ""
            Do While n > 0
                s = ChrW(65 + (n - 1) Mod 26) & s
                n = (n - 1) \ 26
            Loop
            Return s
        End Function

        Function ColNumber(s As String) As Integer
            Dim n = 0
            For Each ch In s.ToUpperInvariant()
                n = n * 26 + AscW(ch) - 64
            Next
            Return n
        End Function

        ''' <summary>A sheet name as a formula writes it, quoted when it is not a plain word.</summary>
        Function SheetRef(name As String) As String
            Return If(Regex.IsMatch(name, "^[\p{L}_][\p{L}\p{N}_.]*$"), name, "'" & name.Replace("'", "''") & "'")
        End Function

        ''' <summary>The formula's references rewritten relative to row r, column c (quoted text left alone).</summary>
        Function ToR1C1(f As String, r As Integer, c As Integer) As String
            Return Outside(f, A1, Function(m)
                                      Dim col = ColNumber(m.Groups(2).Value), row = CLng(m.Groups(4).Value)
                                      If col > MaxCols OrElse row < 1 OrElse row > MaxRows Then Return m.Value
                                      Return If(m.Groups(3).Value = "$", "R" & row, If(row = r, "R", "R[" & (row - r) & "]")) &
                                             If(m.Groups(1).Value = "$", "C" & col, If(col = c, "C", "C[" & (col - c) & "]"))
                                  End Function)
        End Function

        Function ToA1(f As String, r As Integer, c As Integer) As String
            Return Outside(f, RC, Function(m)
                                      Dim ra As Boolean, ca As Boolean
                                      Dim row = Offset(m.Groups(1).Value, r, ra), col = Offset(m.Groups(2).Value, c, ca)
                                      Return If(ca, "$", "") & ColName(col) & If(ra, "$", "") & row
                                  End Function)
        End Function

        Private Function Offset(g As String, base As Integer, ByRef absolute As Boolean) As Integer
            absolute = g <> "" AndAlso Not g.StartsWith("[")
            If g = "" Then Return base
            If absolute Then Return CInt(g)
            Return base + CInt(g.Trim("["c, "]"c))
        End Function

        Private Function Outside(f As String, rx As Regex, eval As MatchEvaluator) As String
            Dim parts = Quoted.Split(f)
            For i = 0 To parts.Length - 1
                If Not Quoted.IsMatch(parts(i)) Then parts(i) = rx.Replace(parts(i), eval)
            Next
            Return String.Concat(parts)
        End Function
    End Module

End Namespace
