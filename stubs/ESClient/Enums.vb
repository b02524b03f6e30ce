' Stand-in for the enums and the connection type of the maker's client libraries (ESClientEvent,
' ESCore3_x64), which can't be had. Only the members the add-in names are declared.
Namespace ESClientEvent
    Public Enum CESEnum_BookType
        BkNone = 0
        BkTmp = 1
        BkCase = 2
        BkAdmin = 3
    End Enum

    Public Enum CESEnum_TopMenu
        Design = 1
        Reports = 2
        Rule = 3
    End Enum

    Public Enum CESEnum_MenuPara
        Help = 1
        TmpNew = 2
        TmpOpen = 3
        MyWork = 4
        TmpProp = 5
        TmpAuth = 6
        FldSingle = 7
        FldMulti = 8
        Table = 9
        Rule = 10
        Workflow = 11
        PrtProp = 12
        FillPrint = 13
        CaseSave = 14
        ApplyRule = 15
        FillInsRow = 16
        FillDelRow = 17
        FillInsColumn = 18
        FillDelColumn = 19
        FillLink = 20
        FillPicture = 21
        FillDate = 22
        FillPopup = 23
        FillPrevPage = 24
        FillNextPage = 25
        FillTempSave = 26
        FillUntreadWI = 27
        FillMerge = 28
        FillUnMerge = 29
        FillRelatedDocs = 30
        GatherFingerprint = 31
        FillSelect = 32
        ShtConstraint = 33
        RuleCutPanel = 34
    End Enum

    Public Class CESTypeLoginInfo
        Public loginOk As Boolean
        Public feature As Integer
    End Class

    Public Class CESTypeConnState
        Public loginInfo As New CESTypeLoginInfo
    End Class
End Namespace

Namespace ESCore3_x64.ESEnum
    Public Enum CESEnum_TimeFmt
        DateOrTime = 0
        PureDate = 1
        PureTime = 2
    End Enum

    Public Enum CESEnum_fileFormat
        Xls = 0
        Xlsx = 1
        Xlsm = 2
        Xlsb = 3
    End Enum

    ' Excel's built-in command bar control ids.
    Public Enum CESEnum_ExlMenu
        Cut = 21
        DeleteSheet = 847
        moveSheet = 848
        renameSheet = 889
        hideSheet = 890
        unHideSheet = 891
        insertSheet = 945
        Top_InsertSheet = 852
        protectMenu = 30029
        protectSheet = 893
        protectWorkBook = 894
        canEdit = 2040
        ShareWorkBook = 2039
        ExlVba = 30017
        Macro = 186
        REC = 184
        Safety = 3627
        VBAEditor = 1695
        viewCode = 1561
    End Enum

    Public Enum CESFormatConditionType
        CESCellValue = 1
        CESExpression = 2
        CESColorScale = 3
        CESDatabar = 4
        CESTop10 = 5
        CESIconSets = 6
        CESUniqueValues = 8
        CESTextString = 9
        CESBlanksCondition = 10
        CESTimePeriod = 11
        CESAboveAverageCondition = 12
        CESNoBlanksCondition = 13
        CESErrorsCondition = 16
        CESNoErrorsCondition = 17
    End Enum

    Public Enum CESBorderWeight
        CESThin = 2
    End Enum

    Public Enum CESLineStyle
        CESContinuous = 1
    End Enum

    Public Enum CESBorderDefs
        CESBorderUnknown = -1
    End Enum
End Namespace
