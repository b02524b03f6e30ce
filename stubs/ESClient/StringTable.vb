' Stand-in for the maker's hidden string table. The add-in's strings are hidden on purpose and
' are not decoded here: the stand-in holds no table and answers an empty string for every number.
Namespace ESCore3_x64
    Public Class StringTable
        Public Shared Function GetString(ByVal n As Integer) As String
            Return ""
        End Function

        Public Shared Function eZ4PBJm4t(ByVal n As Integer) As String
            Return ""
        End Function
    End Class
End Namespace
