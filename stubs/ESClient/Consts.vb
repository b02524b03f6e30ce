' Stand-in for the maker's ESBasic library: a table of named constants, holding just the names
' the add-in calls, each with the plain value its name and its use require.
Namespace ESBasic
    Public Class Consts
        Private Shared ReadOnly s_hConst As New Dictionary(Of String, String) From {
            {"EXL_EVENT_AddIn", "ESExcelEvent.xla"}, {"XLL_extension", ".xll"},
            {"EXL_OPEN_KEY", ""}, {"EXL_OPEN_ENCLOSE", "\Excel\Options"},
            {"double_quotation", """"}, {"obj_Is_disposed", "Object is disposed"},
            {"wps", "wps.exe"}, {"wpp", "wpp.exe"}, {"dot", "."},
            {"RightCellContext", "CELL"}, {"RightCellContext1", "CELL"},
            {"SheetTabPopup", "Ply"}, {"SheetTabPopup1", "Ply"},
            {"Key_CtrlV", "^v"}, {"Key_CtrlShiftV", "^+v"}, {"Ctrl_excel_paste_spe", "PasteSpecial"},
            {"Key_AltF11", "%{F11}"},
            {"Menu_Hide", "&Hide"}, {"Menu_Display", "&Unhide"},
            {"Menu_paste_link", "Paste &Link"}, {"Menu_paste_picture", "Paste as &Picture"},
            {"shapes", "shapes"}, {"shape", "shape"}, {"attri_sheet", "sheet"}, {"attri_row", "row"},
            {"attri_column", "column"}, {"attri_row2", "row2"}, {"attri_offsetY", "offsetY"},
            {"attri_offsetX", "offsetX"}, {"attri_width", "width"}, {"attri_height", "height"},
            {"attri_ZOrder", "ZOrder"}, {"attri_id", "id"}, {"attri_type", "type"}}

        Public Shared Function GetStringConst(ByVal name As String) As String
            Return s_hConst(name)
        End Function
    End Class
End Namespace
