' Applies resource strings and DPI scaling across a WinForms control tree. GetDpi records the
' display DPI into shared fields and decides whether scaling is on. LoadResStrings calls GetDpi
' for forms and then hands each child control to ShowRes. ShowRes walks nested containers
' recursively and reads those shared fields, so the DPI has to be set before scaling can happen.
' LoadResString resolves resource keys, and GetErrMsg fills "%s" placeholders in messages.
Imports System.Windows.Forms
Imports System.Drawing

Friend Class ResourceControl

    ''' <summary>
    ''' m_bUseDpi and m_fDpi are shared by every call and only change when GetDpi runs. Scaling
    ''' stays off at a factor of 1.0 until a display wider than 96 DPI is seen.
    ''' </summary>
    Public Shared m_bUseDpi As Boolean = False
    Public Shared m_fDpi As Double = 1.0#

    Public Shared m_fDpiX As Single = 0
    Public Shared m_fDpiY As Single = 0

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Uses a throwaway Graphics from the control to read its DPI. For example, DpiX 144 gives
    ''' m_fDpi = 144 / 96 = 1.5.
    ''' </summary>
    Public Shared Sub GetDpi(ctl As Control)

        Dim g As Drawing.Graphics

        g = ctl.CreateGraphics()

        m_fDpiX = g.DpiX
        m_fDpiY = g.DpiY

        ' At 96 DPI or lower, the flag and factor keep whatever values they already had.
        If g.DpiX > 96 Then
            m_bUseDpi = True
            m_fDpi = g.DpiX / 96
        End If

        g.Dispose()

    End Sub

    ''' <summary>
    ''' The parameter is late-bound Object, so Icon and Controls are resolved at run time. When
    ''' isForm is False, the icon lookup and DPI refresh are skipped and only the children are
    ''' processed.
    ''' </summary>
    Public Shared Sub LoadResStrings(frm As Object, Optional ByVal isForm As Boolean = True)

        Dim str As String
        Dim ctl_v As Control

        If isForm AndAlso frm.Icon IsNot Nothing Then
            str = LoadResString(frm.Icon.ToString())

            If str <> "" Then
                frm.Icon = str
            End If

        End If

        If isForm Then
            GetDpi(frm)
        End If

        For Each ctl_v In frm.Controls

            ShowRes(ctl_v)

        Next

    End Sub

    ''' <summary>
    ''' The branch is chosen by the exact runtime type name, so a subclass with a different name
    ''' matches no case and is left unchanged.
    ''' </summary>
    Friend Shared Sub ShowRes(ByRef ctl As Object)
        Dim str As String, ctl_v As Control
        str = ""

        ' Reflection checks that an Icon property exists before it is read. The icon's string form
        ' becomes the resource key, and str stays "" otherwise.
        If Not ctl.GetType().GetProperty("Icon") Is Nothing AndAlso Not ctl.Icon Is Nothing Then
            str = LoadResString(ctl.Icon.ToString())
        End If

        Select Case ctl.GetType().Name
            Case "Button", "Menu", "Form", "ChartTitle", "CDataGridColumn"

                ' A Form gets its font size and height multiplied by m_fDpi. Buttons and menus get
                ' their width scaled, and grid columns get their font scaled.
                If m_bUseDpi AndAlso String.CompareOrdinal(ctl.GetType().Name, "Form") = 0 Then

                    ctl.Font.Size = ctl.Font.Size * m_fDpi

                    ctl.Height = ctl.Height * m_fDpi

                End If

                If m_bUseDpi AndAlso (String.CompareOrdinal(ctl.GetType().Name, "Button") = 0 OrElse String.CompareOrdinal(ctl.GetType().Name, "Menu") = 0) Then
                    ctl.Width = ctl.Width * m_fDpi
                End If

                If m_bUseDpi AndAlso String.CompareOrdinal(ctl.GetType().Name, "CDataGridColumn") = 0 Then
                    ctl.Font.Size = ctl.Font.Size * m_fDpi
                End If

                ' For these types, the object held in Tag is also processed.
                If Not ctl.Tag Is Nothing Then
                    ShowRes(ctl.Tag)
                End If

            ' Text is only replaced when a resource was found, so empty lookups keep the designer
            ' text.
            Case "Form1", "UC_ReportsOperation", "UC_Report_DBF", "UC_MicroExcel", "UC_Report_DBF2", "Label", "CheckBox"
                If str = "" Then
                    Exit Select
                End If
                ctl.Text = str
            Case "ToolStrip", "MenuStrip", "StatusStrip", "ContextMenuStrip"
                Dim ctl_s As ToolStripItem
                For Each ctl_s In ctl.Items
                    ShowRes(ctl_s)
                Next
            Case "TextBox", "CTextBox", "RichTextBox"
                If str.Length > 0 Then
                    ctl.Text = str
                    ctl.Tag = str
                End If
                ' Single-line text boxes stop here. Multiline ones also process their MenuItems.
                If Not ctl.Multiline Then
                    Return
                End If
                Dim ctl_s As ToolStripItem
                For Each ctl_s In ctl.MenuItems
                    ShowRes(ctl_s)
                Next
            Case "TabControl"
                Dim tct As TabControl = DirectCast(ctl, TabControl)

                If m_bUseDpi Then
                    ' Only the tab header height is scaled. For example, 20 at factor 1.5 becomes
                    ' 30.
                    tct.ItemSize = New Size(tct.ItemSize.Width, tct.ItemSize.Height * m_fDpi)
                End If

                Dim ctr_s As TabPage
                For Each ctr_s In tct.TabPages
                    ShowRes(ctr_s)
                Next
            Case "Panel"
                If str.Length > 0 Then
                    ctl.Text = str
                    ctl.Tag = str
                End If
                For Each ctl_v In ctl.Controls
                    ShowRes(ctl_v)
                Next
            Case "GroupItem"
                If str.Length > 0 Then
                    ctl.Text = str
                    ctl.Tag = str
                End If
            Case "TabPanel"
                If str.Length > 0 Then
                    ctl.Text = str
                End If

                For Each ctl_v In ctl.Controls
                    ShowRes(ctl_v)
                Next
            Case "RadioGroup", "FlowLayoutPanel", "CGroupBox"
                For Each ctl_v In ctl.Controls
                    ShowRes(ctl_v)
                Next
            Case "SplitContainer"
                For Each ctl_v In ctl.Panel1.Controls
                    ShowRes(ctl_v)
                Next
                For Each ctl_v In ctl.Panel2.Controls
                    ShowRes(ctl_v)
                Next

            Case "TPanelBase"
                For Each ctl_v In ctl.Controls
                    ShowRes(ctl_v)
                Next

        End Select
    End Sub

    ''' <summary>
    ''' Defaults to "" when neither lookup finds anything.
    ''' </summary>
    Friend Shared Function LoadResString(name As String) As String
        Return LoadResString(name, "")
    End Function

    ''' <summary>
    ''' 根据ID号获取资源，暂时未实现
    ''' </summary>
    Private Shared Function LoadResString(id As Integer, Optional defaultValue As String = "") As String

        Dim str_v As String = ""

        Return str_v

    End Function

    Friend Shared Function LoadResString(name As String, defaultText As String) As String
        If name = "" Then
            Return defaultText
        End If

        Dim str_v As String = ""

        ' Numeric keys first try the integer overload. If that gives "", they are prefixed before
        ' the external lookup, so "12" is looked up as "res_12".
        If IsNumeric(name) Then
            str_v = LoadResString(CInt(name))
            name = "res_" & name
        End If

        If str_v = "" Then
            str_v = ResourceExternal.LoadResString(name, defaultText)
        End If


        Return str_v

    End Function

    ''' <summary>
    ''' Replaces each "%s" in order with the next parameter, wrapped in curly double quotes.
    ''' </summary>
    Public Shared Function GetErrMsg(errMsg As String, ParamArray params As Object()) As String
        Dim str As String, nParams As Integer, i As Integer, tmp As Integer
        str = errMsg

        If IsArray(params) Then

            ' UBound of an empty array is -1, so with no params the loop does not run.
            nParams = UBound(params)
            For i = 0 To nParams
                tmp = InStr(1, str, "%s", CompareMethod.Binary)
                If tmp <= 0 Then
                    Exit For
                End If
                ' For example, "Open %s failed" with "a.txt" becomes Open “a.txt” failed. If there
                ' are more params than placeholders, the loop exits early.
                str = Mid(str, 1, tmp - 1) & ChrW(&H201C) & params(i) & ChrW(&H201D) & Mid(str, tmp + 2)
            Next
        End If

        Return str

    End Function

End Class
