Friend Class ResConst
    ''' <summary>
    ''' Resource key of the connection-closed message.
    ''' </summary>
    Friend Const RES_ConnClosed As String = "RES_ConnClosed"
End Class
