''' <summary>
''' Shared constants; OfficeKey, a version string and AddinManager or Options join into per-version
''' Excel registry paths under the current user.
''' </summary>
Friend Class XlConst

    Friend Const AppType As Integer = 1

    Friend Const m_sGeneral As String = "G/通用格式"
    Friend Const m_sDateFormat As String = "m/d/yyyy"

    Friend Const OfficeKey As String = "Software\Microsoft\Office\"

    Friend Const AddinManager As String = "\Excel\Add-in Manager"
    Friend Const Options As String = "\Excel\Options"

    Friend Const sDateFormat As String = ""

End Class
