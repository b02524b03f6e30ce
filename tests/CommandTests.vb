Imports ESClientEvent
Imports Microsoft.Office.Core

Public Class CommandTests
    Inherits HostTest

    <Fact>
    Public Sub RibbonCommandsReachTheClientOnlyAfterLogin()
        ' Before login, neither ribbon clicks nor the ShowWorkBench call produce any client line.
        Assert.DoesNotContain("client:", Run("click Menu_4", "click Case_New", "call ShowWorkBench ""t"" 3"))
        Run("login " & ConnState)
        ' Menu_4 sends ButonClick with empty text and 0 when no extra arguments are given.
        Assert.Contains("client: ButonClick(MyWork, , 0)", Run("click Menu_4"))
        Assert.Contains("client: ButonClick(MyWork, t, 3)", Run("call ShowWorkBench ""t"" 3"))
        Dim out As String = Run("click Tmp_New", "click Tmp_Open", "click Case_New", "click Case_Open", "click Case_List")
        ' The five clicks map to these parameters: for example, Case_New gives CaseSave and
        ' Case_List gives MyWork.
        For Each para As String In {"TmpNew", "TmpOpen", "CaseSave", "FillSelect", "MyWork"}
            Assert.Contains("client: ButonClick(" & para & ", , 0)", out)
        Next
    End Sub

    <Fact>
    Public Sub ButtonClickFollowsTheNodesAttributes()
        Run("login " & ConnState)
        Assert.Contains("client: ShowRules()", Run("click Menu_15"))
        ' Menu_16 sends nothing to the client at all.
        Assert.DoesNotContain("client:", Run("click Menu_16"))
        ' In edit mode, Menu_3 sends the TmpOpen button parameter.
        Assert.Contains("client: ButonClick(TmpOpen, , 0)", Run("editmode on", "click Menu_3", "editmode off"))
    End Sub

    <Fact>
    Public Sub RecentItemsAndShortcutsCarryTheirIds()
        Run("login " & ConnState)
        Assert.Contains("client: OpenTmp(T02, 请假单)", Run("click Tmp_T02"))
        Assert.Contains("client: NewCase(C01, , False)", Run("click Case_C01"))
        ' Shortcut 2 opens a new case from template T02 with 2 and True, unlike the recent case
        ' C01, which passes an empty value and False.
        Assert.Contains("client: NewCase(T02, 2, True)", Run("click ShtCut2"))
        Assert.Contains("client: RuleCutApply(R01, , )", Run("click RuleCut1"))
        Dim json As String = IO.Path.Combine(IO.Path.GetTempPath, "recent.json")
        ' Rewrites the recent-template lists in a copy of the connection state to add T03 and an
        ' empty name. As the expected OpenTmp(T03, 请假单) shows, the click on T03 then carries the
        ' name 请假单.
        IO.File.WriteAllText(json, IO.File.ReadAllText(ConnState).Replace("T01,T02,,Invoice template,请假单", "T01,T02,T03,,Invoice template,,请假单"))
        Run("op logout", "login " & json)
        Assert.Contains("client: OpenTmp(T03, 请假单)", Run("click Tmp_T03"))
    End Sub

    <Fact>
    Public Sub InvokePostsThroughTheLoginContextAndSendsWhenWaiting()
        Dim ran As Integer = 0
        Dim op As Object = Host.AddIn.GetXlOperator()
        ' Before login Invoke runs the action at once. After login it is only posted, running on
        ' the next DoEvents, unless the last argument is True, in which case it has run before
        ' Invoke returns.
        op.Invoke(CType(Sub() ran += 1, Action), Nothing, False)
        Assert.Equal(1, ran)
        Run("login " & ConnState)
        op.Invoke(CType(Sub() ran += 1, Action), Nothing, False)
        Assert.Equal(1, ran)
        Application.DoEvents()
        Assert.Equal(2, ran)
        op.Invoke(CType(Sub() ran += 1, Action), Nothing, True)
        Assert.Equal(3, ran)
    End Sub

    <Fact>
    Public Sub PasteIsCancelledOnlyForValueOnlyPasteOnACaseBook()
        Run("login " & ConnState)
        Dim op As Object = Host.AddIn.GetXlOperator()
        ' Three cases: a value-only paste on a case book is cancelled and reported to the client,
        ' while a normal paste on a case book and a value-only paste on a template book go
        ' through.
        For Each c In {New With {.bk = CESEnum_BookType.BkCase, .vonly = True, .cancel = True}, New With {.bk = CESEnum_BookType.BkCase, .vonly = False, .cancel = False},
                       New With {.bk = CESEnum_BookType.BkTmp, .vonly = True, .cancel = False}}
            op.SetBookProp(c.bk, True, c.vonly, False)
            Dim out As String = Run("click btnPaste")
            Assert.Contains("CancelDefault " & c.cancel, out)
            Assert.Equal(c.cancel, out.Contains("client: OnPasteVOnly()"))
        Next
    End Sub

    <Fact>
    Public Sub CellMenuItemsRaiseTheOperatorsButtonClick()
        ' Finds the item tagged CellSave on the Cell context menu. Executing it with no workbook
        ' open leaves exactly one open.
        Dim item As CommandBarButton = Host.Xl.CommandBars("Cell").Controls.Cast(Of CommandBarControl).First(Function(c) c.Tag = "CellSave")
        Assert.Equal(0, Host.Xl.Workbooks.Count)
        item.Execute()
        Assert.Equal(1, Host.Xl.Workbooks.Count)
    End Sub
End Class
