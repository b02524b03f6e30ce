''' <summary>
''' Keeps one error's number, description and source, filled together by SetError and read through
''' the read-only ICesError properties; before the first SetError the number is 0 and both texts are
''' empty.
''' </summary>
Public Interface ICesError
    ReadOnly Property ErrNumber As Integer
    ReadOnly Property ErrDescription As String
    ReadOnly Property Source As String
End Interface

Public Class CesError
    Implements ICesError

    Private m_iNumber As Integer
    ''' <summary>
    ''' Empty rather than Nothing, so reads before SetError return an empty string.
    ''' </summary>
    Private m_sDescription As String = ""
    Private m_sSource As String = ""

    ''' <summary>
    ''' The description is the resource text of the number, with errPara filling its placeholder.
    ''' </summary>
    Public Sub SetError(ByVal errNumber As Integer, ByVal errPara As String, ByVal errSource As String)
        m_iNumber = errNumber
        ' The resolved text is stored, so later reads of ErrDescription do no lookup.
        m_sDescription = ErrorControl.ErrMsg(errNumber, errPara)
        m_sSource = errSource
    End Sub

    Public ReadOnly Property ErrNumber As Integer Implements ICesError.ErrNumber
        Get
            Return m_iNumber
        End Get
    End Property
    Public ReadOnly Property ErrDescription As String Implements ICesError.ErrDescription
        Get
            Return m_sDescription
        End Get
    End Property
    Public ReadOnly Property Source As String Implements ICesError.Source
        Get
            Return m_sSource
        End Get
    End Property
End Class
