''' <summary>
''' Names of the sheet-attribute XML (row heights, column widths) and of the formula parts it
''' is checked against.
''' </summary>
Friend Class VB6
    ''' <summary>
    ''' The carriage-return and line-feed pair.
    ''' </summary>
    Friend Const vbCrLfL As String = vbCrLf

    ''' <summary>
    ''' Attribute names of the sheet-attribute XML, for sheet display settings and for row and
    ''' column ranges.
    ''' </summary>
    Friend Class XML_ATT
        Friend Const stdHeight As String = "stdHeight"
        Friend Const stdWidth As String = "stdWidth"
        Friend Const AttFont As String = "font"
        Friend Const fontSize As String = "fontSize"
        Friend Const displayZeros As String = "displayZeros"
        Friend Const displayGridlines As String = "displayGridlines"
        Friend Const displayHeadings As String = "displayHeadings"
        Friend Const ht As String = "ht"
        Friend Const Wd As String = "wd"
        Friend Const f_r As String = "fr"
        Friend Const t_r As String = "tr"
        Friend Const f_c As String = "fc"
        Friend Const t_c As String = "tc"
        Friend Const row1 As String = "r1"
        Friend Const row2 As String = "r2"
        Friend Const col1 As String = "c1"
        Friend Const col2 As String = "c2"
        Friend Const iSheetNo As String = "si"
        Friend Const viewid As String = "viewid"
        Friend Const strCell As String = "cell"
        Friend Const range As String = "range"
    End Class

    ''' <summary>
    ''' Element names of the same XML.
    ''' </summary>
    Friend Class XML_PATH
        Friend Const Att As String = "SheetAttribute"
        Friend Const Sheet As String = "Sheet"
        Friend Const Obj As String = "Obj"
        Friend Const RowsSh As String = "Rows"
        Friend Const RowSh As String = "Row"
        Friend Const R As String = "R"
        Friend Const R_Anchor As String = "R[@tr='"
        Friend Const RowsSh_Anchor As String = "Row[@ht='"
        Friend Const ColsSh As String = "Cols"
        Friend Const ColSh As String = "Col"
        Friend Const C As String = "C"
        Friend Const C_Anchor As String = "C[@tc='"
        Friend Const ColsSh_Anchor As String = "Col[@wd='"
    End Class

    Friend Class XML_CHR
        Friend Const STR_GeneralNumber As String = "General Number"
        Friend Const STR_R_BRAC2 As String = "']"
        Friend Const STR_AT As String = "@"
        Friend Const STR_MS As String = "-"
        Friend Const STR_Rc As String = "rc"
        Friend Const STR_SupRg As String = "suprg"
    End Class
End Class
