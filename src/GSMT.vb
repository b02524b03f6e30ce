''' <summary>
''' Menu ids appended to MENU_ID.
''' </summary>
Public Enum GSMT
    文件处理 = CESEnum_MenuPara.MyWork
    消息中心 = 35
End Enum
