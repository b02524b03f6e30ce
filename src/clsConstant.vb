''' <summary>
''' Separators, and the placeholder a message's value replaces.
''' </summary>
Friend Class clsConstant
    Friend Const cstrcColon As String = ":"
    Friend Const cstrcComma As String = ","
    Friend Const cstrcDollar As String = "$"
    Friend Const cstrcSpace As String = " "
    Friend Const cstrValue As String = "{0}"
End Class
