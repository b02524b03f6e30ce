' Stand-in for Office (Microsoft.Office.Core) and the add-in interface (Extensibility): no interop
' package is available, so these plain in-memory classes take the host's place. Not the real product.
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop.Excel

Namespace Microsoft.Office.Core

    ''' <summary>
    ''' Models the parts of Office's core object model and the add-in connection interface as plain
    ''' in-memory objects: command bars hold control lists, popups nest further lists, and item
    ''' lookups and searches walk these lists, while ribbon and button calls only record or raise
    ''' events instead of acting on a host.
    ''' </summary>
    Public Enum MsoShapeType
        msoShapeTypeMixed = -2
        msoAutoShape = 1
        msoCallout = 2
        msoChart = 3
        msoComment = 4
        msoFreeform = 5
        msoGroup = 6
        msoEmbeddedOLEObject = 7
        msoFormControl = 8
        msoLine = 9
        msoLinkedOLEObject = 10
        msoLinkedPicture = 11
        msoOLEControlObject = 12
        msoPicture = 13
        msoPlaceholder = 14
        msoTextEffect = 15
        msoMedia = 16
        msoTextBox = 17
        msoTable = 19
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlEdit = 2
        msoControlDropdown = 3
        msoControlComboBox = 4
        msoControlPopup = 10
    End Enum

    Public Interface IRibbonUI
        Sub Invalidate()
        Sub InvalidateControl(ControlID As String)
        Sub ActivateTab(ControlID As String)
    End Interface

    ''' <summary>The ribbon the host hands to the add-in's onLoad callback; Calls records what the add-in asked of it.</summary>
    Public Class RibbonUI
        Implements IRibbonUI
        Public ReadOnly Calls As New List(Of String)

        ''' <summary>
        ''' This stub only appends to Calls, whereas in Office, Invalidate makes the host call the
        ''' add-in's ribbon callbacks again for every control.
        ''' </summary>
        Public Sub Invalidate() Implements IRibbonUI.Invalidate
            Calls.Add("Invalidate")
        End Sub

        ''' <summary>
        ''' This is recorded only, whereas Office re-queries the callbacks of the named control.
        ''' </summary>
        Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
            Calls.Add("InvalidateControl:" & ControlID)
        End Sub

        Public Sub ActivateTab(ControlID As String) Implements IRibbonUI.ActivateTab
            Calls.Add("ActivateTab:" & ControlID)
        End Sub
    End Class

    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
        ReadOnly Property Context As Object
    End Interface

    ''' <summary>The control the host passes to a ribbon callback.</summary>
    Public Class RibbonControl
        Implements IRibbonControl
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
        Public ReadOnly Property Context As Object Implements IRibbonControl.Context

        Public Sub New(id As String, Optional tag As String = "", Optional context As Object = Nothing)
            Me.Id = id
            Me.Tag = tag
            Me.Context = context
        End Sub
    End Class

    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    Public Class COMAddIn
        Public Property ProgId As String = ""
        Public Property Description As String = ""
        Public Property Connect As Boolean
        Public Property [Object] As Object
    End Class

    Public Class COMAddIns
        Inherits ReadOnlyCollection(Of COMAddIn)

        Friend Sub New()
            MyBase.New(New List(Of COMAddIn))
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As COMAddIn
            Get
                Return Pick(Me, Index, Function(a) a.ProgId)
            End Get
        End Property

        ''' <summary>Host call: registers an add-in with Office.</summary>
        Public Sub Add(addIn As COMAddIn)
            Items.Add(addIn)
        End Sub
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer = &HFFFFFF
    End Class

    Public Class FillFormat
        Public ReadOnly Property ForeColor As New ColorFormat
    End Class

    Public Class CommandBarControl
        Friend Owner As CommandBarControls
        Public Property Id As Integer = 1
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True

        Public Overridable ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlButton
            End Get
        End Property

        Public Sub Delete()
            Owner?.Remove(Me)
            Owner = Nothing
        End Sub

        ''' <summary>
        ''' The body is empty in this stub, whereas in Office, Execute runs the control's command.
        ''' </summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Public Property FaceId As Integer

        ''' <summary>Clicks the button: raises Click.</summary>
        Public Overrides Sub Execute()
            ' No one reads a handler's CancelDefault afterwards, because this stub has no built-in
            ' action to skip; in Office, setting it True stops the control's built-in action.
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl
        Public ReadOnly Property Controls As New CommandBarControls

        Public Overrides ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlPopup
            End Get
        End Property
    End Class

    Public Class CommandBarControls
        Inherits ReadOnlyCollection(Of CommandBarControl)

        Friend Sub New()
            MyBase.New(New List(Of CommandBarControl))
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                Return Pick(Me, Index, Function(c) c.Caption.Replace("&", ""))
            End Get
        End Property

        ''' <summary>
        ''' Parameter and Temporary are ignored in this stub, whereas Office stores Parameter on the
        ''' new control and removes temporary controls when the host closes.
        ''' </summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing,
                            Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim kind = If(Given(Type), CInt(Type), MsoControlType.msoControlButton)
            Dim ctl = If(kind = MsoControlType.msoControlPopup, New CommandBarPopup,
                         If(kind = MsoControlType.msoControlButton, New CommandBarButton, New CommandBarControl))
            If Given(Id) Then ctl.Id = CInt(Id)
            ctl.Owner = Me
            If Given(Before) Then Items.Insert(CInt(Before) - 1, ctl) Else Items.Add(ctl)
            Return ctl
        End Function

        Friend Sub Remove(ctl As CommandBarControl)
            Items.Remove(ctl)
        End Sub

        Friend Sub Collect(type As Object, id As Object, tag As Object, found As CommandBarControls)
            For Each c In Me
                If (Not Given(type) OrElse c.Type = CInt(type)) AndAlso (Not Given(id) OrElse c.Id = CInt(id)) AndAlso
                   (Not Given(tag) OrElse c.Tag = CStr(tag)) Then found.Items.Add(c)
                TryCast(c, CommandBarPopup)?.Controls.Collect(type, id, tag, found)
            Next
        End Sub
    End Class

    Public Class CommandBar
        Friend Bars As CommandBars
        Public Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls

        Public ReadOnly Property Index As Integer
            Get
                Return Bars.IndexOf(Me) + 1
            End Get
        End Property
    End Class

    Public Class CommandBars
        Inherits ReadOnlyCollection(Of CommandBar)
        ''' <summary>
        ''' This is a plain flag with no effect in this stub, whereas in Office, True stops users
        ''' from customizing the command bars.
        ''' </summary>
        Public Property DisableCustomize As Boolean

        ''' <summary>A few of Excel's standard bars and menus, with their built-in control ids.</summary>
        Friend Sub New()
            MyBase.New(New List(Of CommandBar))
            Dim menu = Bar("Worksheet Menu Bar")
            Popup(menu, "&File", 30002)
            Buttons(Popup(menu, "&Edit", 30003), "Cu&t", 21, "&Copy", 19, "&Paste", 22, "Paste &Special...", 755, "De&lete Sheet", 847, "&Move or Copy Sheet...", 848)
            Buttons(Popup(menu, "&Insert", 30005), "&Worksheet", 852)
            Buttons(Popup(Popup(menu, "F&ormat", 30006), "S&heet", 30026), "&Rename", 889, "&Hide", 890, "&Unhide...", 891)
            Dim tools = Popup(menu, "&Tools", 30007)
            Buttons(tools, "S&hare Workbook...", 2039)
            Buttons(Popup(tools, "&Protection", 30029), "&Protect Sheet...", 893, "Protect &Workbook...", 894, "Allow Users to &Edit Ranges...", 2040)
            Buttons(Popup(tools, "&Macro", 30017), "&Macros...", 186, "&Record New Macro...", 184, "&Security...", 3627, "&Visual Basic Editor", 1695)
            Buttons(Bar("Cell"), "Cu&t", 21, "&Copy", 19, "&Paste", 22, "Paste &Special...", 755, "Paste &Link", 2787, "Paste as &Picture", 3187)
            Buttons(Bar("Column"), "Cu&t", 21, "&Copy", 19, "&Paste", 22, "&Hide", 883, "&Unhide", 884)
            Buttons(Bar("Row"), "Cu&t", 21, "&Copy", 19, "&Paste", 22, "&Hide", 883, "&Unhide", 884)
            Buttons(Bar("Ply"), "&Insert...", 945, "&Delete", 847, "&Rename", 889, "&Move or Copy...", 848, "&Hide", 890, "&Unhide...", 891,
                    "&Protect Sheet...", 893, "&View Code", 1561)
            Buttons(Bar("Cell"), "Cu&t", 21, "&Copy", 19, "&Paste", 22, "Paste &Special...", 755)
        End Sub

        Private Function Bar(name As String) As CommandBarControls
            Dim b As New CommandBar With {.Name = name, .Bars = Me}
            Items.Add(b)
            Return b.Controls
        End Function

        Private Shared Function Popup(parent As CommandBarControls, caption As String, id As Integer) As CommandBarControls
            Dim p = DirectCast(parent.Add(MsoControlType.msoControlPopup, id), CommandBarPopup)
            p.Caption = caption
            Return p.Controls
        End Function

        Private Shared Sub Buttons(parent As CommandBarControls, ParamArray captionsAndIds As Object())
            For i = 0 To captionsAndIds.Length - 1 Step 2
                parent.Add(MsoControlType.msoControlButton, captionsAndIds(i + 1)).Caption = CStr(captionsAndIds(i))
            Next
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As CommandBar
            Get
                Return Pick(Me, Index, Function(b) b.Name)
            End Get
        End Property

        ''' <summary>Every control, in any bar or menu, that matches; Nothing when none does, as in Office.</summary>
        Public Function FindControls(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing,
                                     Optional Visible As Object = Nothing) As CommandBarControls
            ' The Visible argument is ignored here, so hidden controls match too, whereas Office's
            ' FindControls can limit the search to visible controls.
            Dim found As New CommandBarControls
            For Each b In Me
                b.Controls.Collect(Type, Id, Tag, found)
            Next
            Return If(found.Count = 0, Nothing, found)
        End Function
    End Class

End Namespace

Namespace Extensibility

    Public Enum ext_ConnectMode
        ext_cm_AfterStartup = 0
        ext_cm_Startup = 1
        ext_cm_External = 2
        ext_cm_CommandLine = 3
        ext_cm_Solution = 4
        ext_cm_UISetup = 5
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
        ext_dm_UserClosed = 1
        ext_dm_UISetupComplete = 2
        ext_dm_SolutionClosed = 3
    End Enum

    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As Array)
        Sub OnAddInsUpdate(ByRef custom As Array)
        Sub OnStartupComplete(ByRef custom As Array)
        Sub OnBeginShutdown(ByRef custom As Array)
    End Interface

End Namespace
