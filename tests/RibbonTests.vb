Imports ESClientEvent
Imports Microsoft.Office.Core

Public Class RibbonTests
    Inherits HostTest

    ''' <summary>
    ''' Invokes the named ribbon callback late-bound on the add-in, passing a RibbonControl with the
    ''' given id the way the ribbon would.
    ''' </summary>
    Private Function Cb(ByVal name As String, ByVal id As String) As Object
        Return CallByName(Host.AddIn, name, CallType.Method, New RibbonControl(id))
    End Function

    <Fact>
    Public Sub RibbonCallbacksAnswerFromTheMenuState()
        ' Before login, with no book open, the state is not a case book; getLabelRibbonX is
        ' expected to append ## to the label that getLabel gives.
        Assert.True(Host.AddIn.IsNotCaseBook())
        Assert.Equal("Workbench", Cb("getLabel", "Menu_4"))
        Assert.Equal("Style", Cb("getLabel", "MenuStyle"))
        Assert.Equal("Style##", Cb("getLabelRibbonX", "MenuStyle"))
        Run("op logout")
        ' After logout the work tab and the sheet and rule shortcut buttons are hidden, and their
        ' labels fall back to defaults.
        Assert.False(Cb("getTabVisible", "MyGroupWork"))
        Assert.False(Cb("getShtVisible", "ShtCut1"))
        Assert.False(Cb("getShtRultCutVisible", "RuleCut1"))
        Assert.Equal("Shortcut", Cb("getShtLabel", "ShtCut1"))
        Assert.Equal("Rule cut", Cb("getShtRuleLabel", "RuleCut1"))
        Assert.Equal("<menu itemSize=""large"" id=""ReportTmpList""><button onAction=""Button_Click"" imageMso=""FileNew"" id=""Tmp_New""/>" &
                     "<button onAction=""Button_Click"" imageMso=""FileOpen"" id=""Tmp_Open""/></menu>", Cb("getTmpContent", "TmpRecent2"))
        ' getTmpContent reads the shared CustomUIState XML on each call, so an attribute set on
        ' Tmp_New here shows up in the next menu it builds.
        Dim tmpNew As Xml.XmlElement = CType(AddInField("CustomUIState", "m_oXml").GetValue(Nothing), Xml.XmlDocument).SelectSingleNode("//*[@id='Tmp_New']")
        tmpNew.SetAttribute("size", "large")
        Dim menu As New Xml.XmlDocument
        menu.LoadXml(Cb("getTmpContent", "TmpRecent2"))
        Assert.Equal("large", menu.SelectSingleNode("//button[@id='Tmp_New']/@size").Value)
        ' Loading is expected to have activated the add-in's own tab.
        Assert.Contains("ActivateTab:MyTab", Host.Ribbon.Calls)
    End Sub

    <Fact>
    Public Sub VersionSetsFlagsLabelsAndRefreshes()
        ' Each version maps to four letters, one per flag in this order: 11.0 sets none of them
        ' and 16.0 sets all four.
        Dim flags() As String = {"g_bRibbonX", "g_bEqualOrGreaterExcel2010", "g_bEqualOrGreaterExcel2013", "g_bEqualOrGreaterExcel2016"}
        Dim expected As New Dictionary(Of String, String) From {{"11.0", "FFFF"}, {"12.0", "TFFF"}, {"14.0", "TTFF"}, {"15.0", "TTTF"}, {"16.0", "TTTT"}}
        For Each v As String In expected.Keys
            Dim h As New ExcelHost.Host
            h.Load(v)
            Assert.Equal(expected(v), String.Concat(flags.Select(Function(f) If(AddInField("modAddin", f).GetValue(Nothing), "T", "F"))))
            Dim ui As String = CType(h.AddIn, IRibbonExtensibility).GetCustomUI("")
            ' This is a string comparison: 11.0 and 12.0 sort below 14, while 14.0 sorts above it
            ' because 14 is its prefix. Only those older builds get the plain MenuDesign id
            ' without MenuDesign2007.
            Assert.Equal(v < "14", ui.Contains("""MenuDesign""") AndAlso Not ui.Contains("MenuDesign2007"))
            If h.Ribbon IsNot Nothing Then
                h.Ribbon.Calls.Clear()
                h.AddIn.GetXlOperator().SetBookProp(CESEnum_BookType.BkCase, True, False, False)
                ' Below 14 a book type change invalidates the whole ribbon; from 14 on it
                ' invalidates single controls such as MenuStyle.
                If v < "14" Then
                    Assert.True(h.Ribbon.Calls.All(Function(c) c = "Invalidate"))
                Else
                    Assert.Contains("InvalidateControl:MenuStyle", h.Ribbon.Calls)
                End If
            End If
            h.Unload()
        Next
    End Sub

    <Fact>
    Public Sub LoginLogoutAndBookTypeRefreshWhatChanged()
        Run("login " & ConnState)
        Assert.Contains("Invalidate", Host.Ribbon.Calls)
        Run("newbook", "saveas /tmp/escase/case1.xlsx", "newbook", "invalidations", "book case1.xlsx")
        ' Each recorded call is cut to the part after its last colon, and an empty Except means
        ' every listed control id was invalidated when the case book became active.
        Assert.Equal({}, {"btnModPwd", "btnCal", "MyGroupWork"}.Except(Host.Ribbon.Calls.Select(Function(c) c.Split(":"c).Last)))
        Run("invalidations", "op logout")
        Assert.Contains("Invalidate", Host.Ribbon.Calls)
    End Sub

    <Fact>
    Public Sub PasteCallbacksFollowBookState()
        Dim op As Object = Host.AddIn.GetXlOperator()
        ' Tmp books allow everything. In a case book, value-only paste turns on only the value
        ' button, full paste only the normal one, and no paste hides both.
        For Each c In {New With {.bk = CESEnum_BookType.BkTmp, .paste = True, .vonly = True, .visible = True, .pv = True, .npv = True},
                       New With {.bk = CESEnum_BookType.BkCase, .paste = True, .vonly = True, .visible = True, .pv = True, .npv = False},
                       New With {.bk = CESEnum_BookType.BkCase, .paste = True, .vonly = False, .visible = True, .pv = False, .npv = True},
                       New With {.bk = CESEnum_BookType.BkCase, .paste = False, .vonly = True, .visible = False, .pv = False, .npv = False}}
            op.SetBookProp(c.bk, c.paste, c.vonly, False)
            Assert.Equal(c.visible, Cb("getPasteVisible", "btnPaste"))
            Assert.Equal(c.pv, Cb("getPasteVOnly", "btnPasteValue"))
            Assert.Equal(c.npv, Cb("getNotPasteVOnly", "btnPaste"))
            Assert.Equal(c.bk <> CESEnum_BookType.BkCase, Cb("getNotCaseBook", "btnCal"))
        Next
    End Sub

    <Fact>
    Public Sub MessageCentreIsHiddenOnlyAfterLoginWithoutFeature()
        Dim json As String = IO.Path.Combine(IO.Path.GetTempPath, "nofeature.json")
        ' Turns the feature flag off in a copy of the sample state; Menu_35 is then hidden while
        ' logged in, and Menu_4 stays visible.
        IO.File.WriteAllText(json, IO.File.ReadAllText(ConnState).Replace("""feature"": 1 }", """feature"": 0 }"))
        Run("login " & json)
        Assert.False(Cb("getVisible", "Menu_35"))
        Assert.True(Cb("getVisible", "Menu_4"))
        Run("op logout", "login " & ConnState)
        Assert.True(Cb("getVisible", "Menu_35"))
    End Sub

    <Fact>
    Public Sub WpsMovesScreentipsAndServesImages()
        Dim wps As Reflection.FieldInfo = AddInField("modAddin", "g_bIsWps")
        ' g_bIsWps is static and shared with later tests, which is why the Finally resets it.
        wps.SetValue(Nothing, True)
        Try
            Dim ui As New Xml.XmlDocument
            ui.LoadXml(CType(Host.AddIn, IRibbonExtensibility).GetCustomUI(""))
            Dim help As Xml.XmlElement = ui.SelectSingleNode("//*[@id='Menu_1']")
            ' Under WPS, Menu_1 loses onLoadImage and its screentip in favour of a supertip,
            ' getImage returns bitmaps, and OnLoad activates only the WPS tab.
            Assert.False(help.HasAttribute("onLoadImage"))
            Assert.Equal("", help.GetAttribute("screentip"))
            Assert.True(help.HasAttribute("supertip"))
            Assert.IsType(Of Drawing.Bitmap)(Cb("getImage", "Menu_1"))
            Assert.IsType(Of Drawing.Bitmap)(Cb("getImage", "btnLogin"))
            Host.Ribbon.Calls.Clear()
            Host.AddIn.rxIRibbonUI_OnLoad(Host.Ribbon)
            Assert.Equal({"ActivateTab:MyWpsTab"}, Host.Ribbon.Calls)
        Finally
            wps.SetValue(Nothing, False)
        End Try
    End Sub
End Class
