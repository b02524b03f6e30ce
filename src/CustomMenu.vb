''' <summary>
''' Refreshes ribbon controls by forwarding ids, or nodes looked up through CustomUIState, to
''' RibbonXControl, which makes the ribbon query their callbacks again. Node-based calls refresh an
''' element and its direct children, while the two deal methods refresh fixed lists of buttons and
''' menus one id at a time. When modAddin.g_bEqualOrGreaterExcel2010 is false, every call ends in a
''' full ribbon invalidation, either because an empty id is passed or because RibbonXControl falls
''' back to Invalidate. No ribbon is refreshed until RibbonXControl.setRibbonX has stored one.
''' </summary>
Class CustomMenu

    ''' <summary>
    ''' Refreshes the element found as "RecentShortCut" together with its direct children.
    ''' </summary>
    Friend Shared Sub showShortCut()
        Dim node As System.Xml.XmlElement = ESClient10.CustomUIState.getNode("RecentShortCut")
        InvalidateControl(node)
    End Sub

    Friend Shared Sub showRuleCut()
        Dim node As System.Xml.XmlElement = ESClient10.CustomUIState.getNode("RecentRuleCut")
        InvalidateControl(node)
    End Sub

    ''' <summary>
    ''' "CaseRecent" &amp; 3 concatenates to the id "CaseRecent3", and only that one control is
    ''' refreshed.
    ''' </summary>
    Friend Shared Sub showCaseRecent()
        RibbonXControl.InvalidateControl("CaseRecent" & 3)
    End Sub

    ''' <summary>
    ''' Likewise "TmpRecent" &amp; 2 yields the single id "TmpRecent2".
    ''' </summary>
    Friend Shared Sub showTmpRecent()
        RibbonXControl.InvalidateControl("TmpRecent" & 2)

    End Sub

    ''' <summary>
    ''' Refreshes favourites, the report list, both toolbars and the dynamic menus, in that order;
    ''' without the flag, one full invalidation replaces all of them.
    ''' </summary>
    Friend Shared Sub Invalidate()
        If Not(modAddin.g_bEqualOrGreaterExcel2010) Then
            ' An empty id makes RibbonXControl.InvalidateControl take its full-ribbon Invalidate
            ' branch.
            Call RibbonXControl.InvalidateControl("")
        Else
            Dim Node As System.Xml.XmlElement = CustomUIState.getNode("MyFavouriteMenu")
            InvalidateControl(Node)
            Node = CustomUIState.getNode("MenuItemReportList")
            InvalidateControl(Node)
            Call InvalidateToolBar()
            Call useMenuStyle()
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the top-level dynamic menus by id so their content callbacks run again; Invalidate
    ''' calls it last, after the toolbars.
    ''' </summary>
    Private Shared Sub useMenuStyle()

        RibbonXControl.InvalidateControl("MenuStyle")
        RibbonXControl.InvalidateControl("MenuRecentShortCut")
        RibbonXControl.InvalidateControl("DynamicMenuState")
        RibbonXControl.InvalidateControl("DynamicMenuTemplate")
        RibbonXControl.InvalidateControl("DynamicMenuReports")
        RibbonXControl.InvalidateControl("DynamicMenuDesign")
        RibbonXControl.InvalidateControl("DynamicMenuMyFavourite")
        RibbonXControl.InvalidateControl("DynamicMenuShortCut")
        RibbonXControl.InvalidateControl("DynamicMenuExchange")

    End Sub

    ''' <summary>
    ''' The loop covers bars 0 and 1, i.e. nodes "MenuItemToolBar0" and "MenuItemToolBar1"; another
    ''' bar needs the upper bound raised.
    ''' </summary>
    Friend Shared Sub InvalidateToolBar()
        If Not(modAddin.g_bEqualOrGreaterExcel2010) Then
            Call RibbonXControl.InvalidateControl("")
        Else
            Dim i As Integer
            For i = 0 To 1
                Call InvalidateToolBar(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' bar is appended to the prefix, so bar 1 looks up "MenuItemToolBar1".
    ''' </summary>
    Friend Shared Sub InvalidateToolBar(ByVal bar As Integer)
        Dim Node As System.Xml.XmlElement = CustomUIState.getNode("MenuItemToolBar" & bar)
        InvalidateControl(Node)
    End Sub

    ''' <summary>
    ''' Refreshes oRoot and then its immediate children only, so grandchildren are not visited.
    ''' oRoot must not be Nothing, since HasChildNodes is read on it. Without the flag, the root and
    ''' each child each cause a separate full invalidation.
    ''' </summary>
    Friend Shared Sub InvalidateControl(ByVal oRoot As System.Xml.XmlElement)
        Call RibbonXControl.InvalidateControl(oRoot)
        If Not oRoot.HasChildNodes Then
            Exit Sub
        End If

        Dim n As System.Xml.XmlElement
        For Each n In oRoot.ChildNodes
            Call RibbonXControl.InvalidateControl(n)
        Next

    End Sub
    ''' <summary>
    ''' Passes the id straight through; an empty or Nothing id leads to a full ribbon invalidation.
    ''' </summary>
    Friend Shared Sub InvalidateControl(ByVal Id As String)
        Call RibbonXControl.InvalidateControl(Id)
    End Sub
    ''' <summary>
    ''' Refreshes the paste menu and the paste, freeze, float-title and hyperlink buttons so their
    ''' callbacks are queried again.
    ''' </summary>
    Friend Shared Sub DealExlMenuPaste()
        Call RibbonXControl.InvalidateControl("DynamicMenuPaste")
        Call RibbonXControl.InvalidateControl("btnPaste")
        Call RibbonXControl.InvalidateControl("btnPasteValue")
        Call RibbonXControl.InvalidateControl("btnMerge")
        Call RibbonXControl.InvalidateControl("btnPasteFormat")
        Call RibbonXControl.InvalidateControl("btnFreezeRowTitle")
        Call RibbonXControl.InvalidateControl("btnFreezeColumnTitle")
        Call RibbonXControl.InvalidateControl("btnTitleRowCancel")
        Call RibbonXControl.InvalidateControl("btnTitleColumnCancel")
        Call RibbonXControl.InvalidateControl("btnFloatRowTitle")
        Call RibbonXControl.InvalidateControl("btnFloatColumnTitle")
        Call RibbonXControl.InvalidateControl("btnTitleFloatCancel")
        Call RibbonXControl.InvalidateControl("btnHyperLink")
    End Sub

    ''' <summary>
    ''' Refreshes the main menu controls by fixed id; the number-format entry is "GroupNumberFormat"
    ''' when the flag is false and "ExlMenuNumberFormatExpand" when it is true.
    ''' </summary>
    Friend Shared Sub dealExlMenu()
        Call RibbonXControl.InvalidateControl("MyFavouriteMenu")
        Call RibbonXControl.InvalidateControl("MenuRecentShortCut")
        Call RibbonXControl.InvalidateControl("MenuRecentRuleCut")
        Call RibbonXControl.InvalidateControl("MenuCaseRecent")
        Call RibbonXControl.InvalidateControl("MenuTmpRecent")
        Call RibbonXControl.InvalidateControl("btnDataGather")
        Call RibbonXControl.InvalidateControl("btnInputMode")
        Call RibbonXControl.InvalidateControl("btnModPwd")
        Call RibbonXControl.InvalidateControl("btnCal")
        Call RibbonXControl.InvalidateControl("btnOffline")
        Call RibbonXControl.InvalidateControl("MenuItemTmpGen")
        Call RibbonXControl.InvalidateControl("btnTmpCompress")
        Call RibbonXControl.InvalidateControl("btnEzalter")
        Call RibbonXControl.InvalidateControl("btnUIText")
        Call RibbonXControl.InvalidateControl("btnCodeImport")
        Call RibbonXControl.InvalidateControl("btnFillBalance")
        Call RibbonXControl.InvalidateControl("btnGenDataTable")
        ' With the flag false, each id here already makes RibbonXControl redraw the whole ribbon.
        If Not(modAddin.g_bEqualOrGreaterExcel2010) Then
            Call RibbonXControl.InvalidateControl("GroupNumberFormat")
        Else
            Call RibbonXControl.InvalidateControl("ExlMenuNumberFormatExpand")
        End If
        Call RibbonXControl.InvalidateControl("DynamicMenuFont")
        Call RibbonXControl.InvalidateControl("DynamicMenuTemplate")
        Call RibbonXControl.InvalidateControl("btnLogin")
    End Sub

End Class
