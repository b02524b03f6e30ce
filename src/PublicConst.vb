''' <summary>
''' Holds two Friend string constants shared across the program.
''' </summary>
Public Class PublicConst
    Friend Const ESFunc10 As String = "ESFunc10.xla"

    Friend Const m_sFormat As String = "General,G/通用格式"
End Class
