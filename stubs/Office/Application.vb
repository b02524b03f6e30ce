' Stand-in for Excel (Microsoft.Office.Interop.Excel): no interop package is available, so this
' small in-memory model takes the host's place. It is not the real product.
' The application, its workbooks, windows, names and add-ins.
Imports System.Collections.ObjectModel
Imports System.Globalization

Namespace Microsoft.Office.Interop.Excel

    Public Interface _Application
        Property Version As String
    End Interface

    ''' <summary>
    ''' The host. Like Excel it raises its events when the workbooks change; DoubleClick and
    ''' FollowHyperlink stand for the two user gestures that Excel has no method for.
    ''' </summary>
    Public Class Application
        Implements _Application

        Public Event SheetActivate(Sh As Object)
        Public Event SheetBeforeDoubleClick(Sh As Object, Target As Range, ByRef Cancel As Boolean)
        Public Event SheetChange(Sh As Object, Target As Range)
        Public Event SheetFollowHyperlink(Sh As Object, Target As Hyperlink)
        Public Event SheetSelectionChange(Sh As Object, Target As Range)
        Public Event WorkbookActivate(Wb As Workbook)
        Public Event WorkbookBeforeClose(Wb As Workbook, ByRef Cancel As Boolean)
        Public Event WorkbookBeforePrint(Wb As Workbook, ByRef Cancel As Boolean)
        Public Event WorkbookBeforeSave(Wb As Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)

        Friend ReadOnly Books As New List(Of Workbook), Mru As New List(Of Workbook)
        Friend BookCount As Integer
        ''' <summary>What OnKey set: key → procedure ("" disables the key).</summary>
        Public ReadOnly KeyMap As New Dictionary(Of String, String)

        ''' <summary>
        ''' Fixed at "16.0" in this stub, whereas Excel reports the version actually installed;
        ''' Workbook's constructor reads it to choose how many sheets a new book gets.
        ''' </summary>
        Public Property Version As String = "16.0" Implements _Application.Version
        Public Property Visible As Boolean = True
        ''' <summary>False while a cell is being edited.</summary>
        Public Property Ready As Boolean = True
        ''' <summary>
        ''' A fixed number in this stub, unlike Excel, where Hwnd is the handle of its main window.
        ''' </summary>
        Public Property Hwnd As Integer = &H20A0C
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayStatusBar As Boolean = True
        Public Property DisplayFormulaBar As Boolean = True
        Public Property MoveAfterReturnDirection As XlDirection = XlDirection.xlDown
        Public Property ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1
        Public Property StandardFont As String = "Calibri"
        Public ReadOnly Property COMAddIns As New Microsoft.Office.Core.COMAddIns
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars
        Public ReadOnly Property AddIns As New AddIns
        Public ReadOnly Property Workbooks As Workbooks

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return If(Mru.Count > 0, Mru(0), Nothing)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorkbook?.ActiveSheetObj
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return ActiveWorkbook?.ActiveSheetObj.Act
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return ActiveWorkbook?.ActiveSheetObj.Sel
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return ActiveWorkbook?.ActiveSheetObj.Cells
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveWorkbook?.Worksheets
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return ActiveWorkbook?.NameList
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveWorkbook?.Win
            End Get
        End Property

        ''' <summary>One window per open workbook, the active one first.</summary>
        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(Mru.ConvertAll(Function(b) b.Win))
            End Get
        End Property

        Public ReadOnly Property International(Index As XlApplicationInternational) As Object
            Get
                Select Case Index
                    Case XlApplicationInternational.xlDecimalSeparator : Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    Case XlApplicationInternational.xlThousandsSeparator : Return CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
                    Case XlApplicationInternational.xlListSeparator : Return CultureInfo.CurrentCulture.TextInfo.ListSeparator
                End Select
                ' Any index other than the three separators gives Nothing in this stub, where
                ' Excel answers many more international settings. The separators come from the
                ' .NET current culture, not from Excel's own options.
                Return Nothing
            End Get
        End Property

        ''' <summary>A Procedure of Missing or Nothing gives the key back its Excel meaning.</summary>
        Public Sub OnKey(Key As String, Optional Procedure As Object = Nothing)
            ' This stub only records the mapping in KeyMap, and no key press ever runs the
            ' procedure, unlike Excel.
            If Given(Procedure) Then KeyMap(Key) = CStr(Procedure) Else KeyMap.Remove(Key)
        End Sub

        ''' <summary>Host call: the user double-clicks Target. Returns the handlers' Cancel.</summary>
        Public Function DoubleClick(Target As Range) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent SheetBeforeDoubleClick(Target.Worksheet, Target, cancel)
            Return cancel
        End Function

        ''' <summary>Host call: the user follows a hyperlink.</summary>
        Public Sub FollowHyperlink(link As Hyperlink)
            RaiseEvent SheetFollowHyperlink(link.Range.Worksheet, link)
        End Sub

        Friend Sub OnSheetActivate(sh As Worksheet)
            RaiseEvent SheetActivate(sh)
        End Sub

        Friend Sub OnSheetChange(target As Range)
            RaiseEvent SheetChange(target.Worksheet, target)
        End Sub

        Friend Sub OnSelectionChange(target As Range)
            RaiseEvent SheetSelectionChange(target.Worksheet, target)
        End Sub

        Friend Sub Activated(wb As Workbook)
            Mru.Remove(wb)
            Mru.Insert(0, wb)
            RaiseEvent WorkbookActivate(wb)
        End Sub

        Friend Function BeforeClose(wb As Workbook) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent WorkbookBeforeClose(wb, cancel)
            Return cancel
        End Function

        Friend Function BeforeSave(wb As Workbook, saveAsUI As Boolean) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent WorkbookBeforeSave(wb, saveAsUI, cancel)
            Return cancel
        End Function

        Friend Function BeforePrint(wb As Workbook) As Boolean
            Dim cancel As Boolean = False
            RaiseEvent WorkbookBeforePrint(wb, cancel)
            Return cancel
        End Function

        Friend Sub Closed(wb As Workbook)
            Dim wasActive = ActiveWorkbook Is wb
            Books.Remove(wb)
            Mru.Remove(wb)
            If wasActive AndAlso Mru.Count > 0 Then RaiseEvent WorkbookActivate(Mru(0))
        End Sub
    End Class

    Public Class Workbooks
        Inherits ReadOnlyCollection(Of Workbook)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            MyBase.New(app.Books)
            Me.app = app
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Workbook
            Get
                Return Pick(Me, Index, Function(b) b.Name)
            End Get
        End Property

        ''' <summary>A new book (Book1, Book2, ...), which becomes the active one.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            ' Template is ignored in this stub; in Excel it names a file or sheet type that the
            ' new book is based on.
            app.BookCount += 1
            Return Opened(New Workbook(app, "Book" & app.BookCount, Nothing))
        End Function

        ''' <summary>Its contents are not read; a book already open from that path is activated instead.</summary>
        Public Function Open(Filename As String) As Workbook
            Dim wb = app.Books.Find(Function(b) String.Equals(b.FullName, Filename, StringComparison.OrdinalIgnoreCase))
            Return Opened(If(wb, New Workbook(app, LeafName(Filename), Filename)))
        End Function

        Private Function Opened(wb As Workbook) As Workbook
            If Not app.Books.Contains(wb) Then app.Books.Add(wb)
            wb.Activate()
            Return wb
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application, Win As Window, SheetList As New List(Of Worksheet), NameList As New Names
        Friend ActiveSheetObj As Worksheet, SheetCount As Integer
        Private _name As String, path As String, printed As Integer

        Public Property Saved As Boolean = True
        Public ReadOnly Property Worksheets As Sheets

        ''' <summary>A new book has one sheet from Excel 2013 (version 15) on, three before.</summary>
        Friend Sub New(app As Application, name As String, path As String)
            Me.App = app
            _name = name
            Me.path = path
            Win = New Window(Me)
            Worksheets = New Sheets(Me)
            ' Excel's SheetsInNewWorkbook setting is not modelled here, so only the version
            ' decides the count.
            For i = 1 To If(Val(app.Version) >= 15, 1, 3)
                SheetCount += 1
                SheetList.Add(New Worksheet(Me, "Sheet" & SheetCount))
            Next
            ActiveSheetObj = SheetList(0)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>The path given to SaveAs or Open; the name until then.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return If(path, _name)
            End Get
        End Property

        ''' <summary>Host-facing: how often the book was printed (not counting prints a handler cancelled).</summary>
        Public ReadOnly Property PrintCount As Integer
            Get
                Return printed
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(New List(Of Window) From {Win})
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return App
            End Get
        End Property

        Public Sub Activate()
            If App.ActiveWorkbook IsNot Me AndAlso App.Books.Contains(Me) Then App.Activated(Me)
        End Sub

        Public Sub Save()
            ' No file is written in this stub and only Saved changes, whereas Excel writes the
            ' book to disk.
            If Not App.BeforeSave(Me, False) Then Saved = True
        End Sub

        ''' <summary>Stands for the user's Save As, so handlers see SaveAsUI True.</summary>
        Public Sub SaveAs(Filename As Object)
            ' As with Save, nothing is written to disk here; only the path and the name change.
            If App.BeforeSave(Me, True) Then Return
            path = CStr(Filename)
            _name = LeafName(path)
            Saved = True
        End Sub

        ''' <summary>A handler's Cancel leaves the book open.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing)
            ' With SaveChanges omitted, Excel asks the user about unsaved changes, while this stub
            ' closes without asking and drops them.
            If Not App.Books.Contains(Me) OrElse App.BeforeClose(Me) Then Return
            If Given(SaveChanges) AndAlso CBool(SaveChanges) Then
                If Given(Filename) Then SaveAs(Filename) Else Save()
            End If
            App.Closed(Me)
        End Sub

        Public Sub PrintOut()
            ' Nothing reaches a printer in this stub and the call is only counted, whereas Excel
            ' prints the book.
            If Not App.BeforePrint(Me) Then printed += 1
        End Sub
    End Class

    Public Class Sheets
        Inherits ReadOnlyCollection(Of Worksheet)
        Private ReadOnly book As Workbook

        Friend Sub New(book As Workbook)
            MyBase.New(book.SheetList)
            Me.book = book
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Return Pick(Me, Index, Function(s) s.Name)
            End Get
        End Property

        ''' <summary>A new sheet, before the active one unless Before or After says where; it becomes the active sheet.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Object
            book.SheetCount += 1
            Dim ws As New Worksheet(book, "Sheet" & book.SheetCount)
            Dim at = If(Given(Before), IndexOf(Before), If(Given(After), IndexOf(After) + 1, IndexOf(book.ActiveSheetObj)))
            book.SheetList.Insert(at, ws)
            book.Saved = False
            ws.Activate()
            Return ws
        End Function
    End Class

    Public Class Window
        Friend ReadOnly Book As Workbook
        Public Property DisplayGridlines As Boolean = True
        Public Property DisplayHeadings As Boolean = True
        Public Property DisplayZeros As Boolean = True
        Public ReadOnly Property Type As XlWindowType = XlWindowType.xlWorkbook

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        ''' <summary>Closes the window's workbook; False when a handler cancelled.</summary>
        Public Function Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing) As Boolean
            Book.Close(SaveChanges, Filename)
            Return Not Book.App.Books.Contains(Book)
        End Function
    End Class

    Public Class Windows
        Inherits ReadOnlyCollection(Of Window)

        Friend Sub New(list As List(Of Window))
            MyBase.New(list)
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Window
            Get
                Return Pick(Me, Index, Function(w) w.Book.Name)
            End Get
        End Property
    End Class

    Public Class Name
        Public Property Name As String
        Public Property RefersTo As String
    End Class

    Public Class Names
        Inherits ReadOnlyCollection(Of Name)

        Friend Sub New()
            MyBase.New(New List(Of Name))
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Name
            Get
                Return Pick(Me, Index, Function(n) n.Name)
            End Get
        End Property

        ''' <summary>RefersTo is a Range or a reference such as "=Sheet1!$A$1:$B$2".</summary>
        Public Function Add(Name As String, RefersTo As Object) As Name
            Dim rg = TryCast(RefersTo, Range)
            Dim target = If(rg Is Nothing, CStr(RefersTo), SheetRef(rg.Worksheet.Name) & "!" & rg.Address)
            Dim result As New Name With {.Name = Name, .RefersTo = If(target.StartsWith("="), target, "=" & target)}
            Dim old = Find(Name)
            If old IsNot Nothing Then Items.Remove(old)
            Items.Add(result)
            Return result
        End Function

        Friend Function Find(name As String) As Name
            Return Me.FirstOrDefault(Function(n) String.Equals(n.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class AddIn
        Public Property Title As String
        Public Property Name As String
        Public Property FullName As String
        Public Property Installed As Boolean
    End Class

    Public Class AddIns
        Inherits ReadOnlyCollection(Of AddIn)

        Friend Sub New()
            MyBase.New(New List(Of AddIn))
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As AddIn
            Get
                Return Pick(Me, Index, Function(a) a.Title)
            End Get
        End Property

        ''' <summary>Lists an add-in file, not installed; a file already listed is returned as it is.</summary>
        Public Function Add(Filename As String, Optional CopyFile As Object = Nothing) As AddIn
            ' CopyFile is ignored in this stub; in Excel it decides whether an add-in on removable
            ' media is copied to the library.
            Dim a = Me.FirstOrDefault(Function(x) String.Equals(x.FullName, Filename, StringComparison.OrdinalIgnoreCase))
            If a Is Nothing Then
                a = New AddIn With {.FullName = Filename, .Name = LeafName(Filename), .Title = IO.Path.GetFileNameWithoutExtension(LeafName(Filename))}
                Items.Add(a)
            End If
            Return a
        End Function
    End Class

End Namespace
