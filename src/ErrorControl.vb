''' <summary>
''' Shows errors and messages to the user for a Windows Forms client, and builds message text from
''' resources. The EchoError entry points convert codes raised with vbObjectError back to
''' application codes. They then either take the connection-closed path or show the frmPub_EchoError
''' dialog. Every EchoMsg overload fills in defaults for buttons, icon and default button and ends
''' in one MessageBox call, owned by a window when a handle is given. RaiseError adds vbObjectError
''' to the code it raises and EchoError takes it off again, so the two work as a pair.
''' </summary>
Public Class ErrorControl
    ''' <summary>
    ''' Puts itm in front of an existing pipe-separated stack. For example, Push("A", "B|C") gives
    ''' "A|B|C", and when stack is empty only itm comes back.
    ''' </summary>
    Public Shared Function Push(ByVal itm As String, ByVal stack As String) As String
        Return itm & IIf(stack = "", "", "|" & stack).ToString
    End Function
    ''' <summary>
    ''' Passes the number, parameter and source straight to errInfo.SetError and does nothing else.
    ''' </summary>
    Public Shared Sub AssignErr(ByVal errInfo As CesError, ByVal errNumber As Integer, ByVal errPara As String, ByVal errSource As String)
        errInfo.SetError(errNumber, errPara, errSource)
    End Sub
    ''' <summary>
    ''' Overload with the window handle last, so callers can leave it out; it just reorders the
    ''' arguments for the main EchoError.
    ''' </summary>
    Public Shared Function EchoError(ByVal errNumber As Integer, Optional ByVal errDesc As String = "", Optional ByVal errSource As String = "", Optional ByVal notLogout As Boolean = True, Optional ByVal hwnd As Integer = 0) As Boolean
        Return EchoError(hwnd, errNumber, errDesc, errSource, notLogout)
    End Function
    ''' <summary>
    ''' Returns True once the error dialog has been shown. The connection-closed path never sets a
    ''' return value, so it gives the Boolean default, False.
    ''' </summary>
    Public Shared Function EchoError(ByVal hwnd As Integer, ByVal errNumber As Integer, Optional ByVal errDesc As String = "", Optional ByVal errSource As String = "", Optional ByVal notLogout As Boolean = True) As Boolean
        Dim err As Integer
        Dim errSrc As String
        Dim errF As frmPub_EchoError

        ' Codes raised as vbObjectError + n are negative and above vbObjectError, so subtracting
        ' vbObjectError gives n back. For example, RaiseError(40208, ...) raises vbObjectError +
        ' 40208, which maps to 40208 here. The dialog further down still gets the raw errNumber.
        If errNumber < 0 And errNumber > vbObjectError Then
            err = errNumber - vbObjectError
        Else
            err = errNumber
        End If
        ' A connection counts as closed on code 40208, or when the description contains the
        ' connection-closed resource text. The notice is shown only when notLogout is True.
        If err = 40208 OrElse CheckConnClose_(errDesc) Then
            If notLogout Then
                EchoMsg(hwnd, ResourceControl.LoadResString(ResConst.RES_ConnClosed))
            End If
            AlertConnClosed(notLogout)
        Else
            ' The dialog title comes from GetErrSource, which returns the source unchanged.
            errSrc = GetErrSource(errSource)

            errF = New frmPub_EchoError
            If errF.ShowAndReturn(errNumber, errDesc, errSrc) = DialogResult.OK Then

            End If
            errF = Nothing
            Return True
        End If
    End Function

    Private Shared Sub AlertConnClosed(ByVal notLogout As Boolean)
    End Sub

    '檢查是否是連接已關閉
    Public Shared Function CheckConnClose_(ByVal errDesc As String) As Boolean
        ' Case-sensitive substring test of errDesc against the localized connection-closed text
        ' loaded from resources.
        Return InStr(1, errDesc, ResourceControl.LoadResString(ResConst.RES_ConnClosed)) > 0
    End Function
    Public Shared Function EchoMsg(ByVal msg As String) As DialogResult
        Return EchoMsg(msg, "")
    End Function

    Public Shared Function EchoMsg(ByVal hwnd As Integer, ByVal msg As String) As DialogResult
        Return EchoMsg(hwnd, msg, "")
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal isExclamation As Boolean) As DialogResult
        Return EchoMsg(msg, isExclamation, "")
    End Function

    Public Shared Function EchoMsg(ByVal hwnd As Integer, ByVal msg As String, ByVal isExclamation As Boolean) As DialogResult
        Return EchoMsg(hwnd, msg, isExclamation, "")
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal source As String) As DialogResult
        ' Message-only overloads end here: owner-less, OK button, Asterisk icon.
        Return EchoMsg(0, msg, MessageBoxButtons.OK, source, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
    End Function

    Public Shared Function EchoMsg(ByVal hwnd As Integer, ByVal msg As String, ByVal source As String) As DialogResult
        Return EchoMsg(hwnd, msg, MessageBoxButtons.OK, source, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal isExclamation As Boolean, ByVal source As String) As DialogResult
        ' isExclamation switches the icon from Asterisk to Exclamation; buttons stay OK only.
        Return EchoMsg(0, msg, MessageBoxButtons.OK, source, IIf(isExclamation, MessageBoxIcon.Exclamation, MessageBoxIcon.Asterisk), MessageBoxDefaultButton.Button1)
    End Function

    Public Shared Function EchoMsg(ByVal hwnd As Integer, ByVal msg As String, ByVal isExclamation As Boolean, ByVal source As String) As DialogResult
        Return EchoMsg(hwnd, msg, MessageBoxButtons.OK, source, IIf(isExclamation, MessageBoxIcon.Exclamation, MessageBoxIcon.Asterisk), MessageBoxDefaultButton.Button1)
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal buttons As MessageBoxButtons) As DialogResult
        Return EchoMsg(msg, buttons, "")
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal buttons As MessageBoxButtons, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        Return EchoMsg(msg, buttons, "", MessageBoxIcon.Question, defaultButton)
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal buttons As MessageBoxButtons, ByVal source As String) As DialogResult
        ' Button overloads default to the Question icon and make the second button the default, so
        ' Enter picks it (for YesNo, that is No).
        Return EchoMsg(0, msg, buttons, source, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
    End Function

    Public Shared Function EchoMsg(ByVal msg As String, ByVal buttons As MessageBoxButtons, ByVal source As String, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        Return EchoMsg(0, msg, buttons, source, icon, defaultButton)
    End Function

    ''' <summary>
    ''' Every EchoMsg overload ends in this method.
    ''' </summary>
    Public Shared Function EchoMsg(ByVal hwnd As Integer, ByVal msg As String, ByVal buttons As MessageBoxButtons, ByVal source As String, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        Dim src As String
        Dim msgR As DialogResult

        src = GetErrSource(source)
        ' A handle of 0 means no owner. Any other value is wrapped in WindowWrapper so the box is
        ' modal to that window.
        If hwnd = 0 Then
            msgR = MessageBox.Show(msg, src, buttons, icon, defaultButton)
        Else
            msgR = MessageBox.Show(New WindowWrapper(CType(hwnd, IntPtr)), msg, src, buttons, icon, defaultButton)
        End If
        Return msgR
    End Function
    Private Shared Function GetErrSource(ByVal source As String) As String
        Return source
    End Function

    Public Shared Sub EchoError(ByVal obj As ICesError)
        ' The ICesError fields map onto the main EchoError with notLogout left at True and no
        ' owner window.
        EchoError(obj.ErrNumber, obj.ErrDescription, obj.Source, , 0)
    End Sub

    Public Shared Sub EchoError(ByVal obj As Object)
        ' Late-bound call, so obj only needs ErrNumber and ErrDescription members at run time.
        ' Source is left empty.
        ErrorControl.EchoError(obj.ErrNumber, obj.ErrDescription)
    End Sub

    Public Shared Sub EchoError(ByVal e As Exception, Optional ByVal errNum As Integer = -1, Optional ByVal source As String = "", Optional ByVal hwnd As Integer = 0)
        ' The default errNum of -1 is above vbObjectError, so EchoError tests -1 - vbObjectError
        ' (2147221503) instead of 40208. The dialog still shows -1.
        EchoError(errNum, e.Message, source, , hwnd)
    End Sub
    Public Shared Function QuestionStyle() As MessageBoxButtons
        ' Standard button set for yes/no questions, meant to be passed into the EchoMsg button
        ' overloads.
        Return MessageBoxButtons.YesNo
    End Function
    Public Shared Function GetErrMsgFromRes(ByVal resNum As String, ByVal defaultV As String, ByVal ParamArray params() As Object) As String
        Dim errMsg As String
        ' Looks up the message by resource key, passing defaultV to LoadResString, then fills in
        ' params through GetErrMsg.
        errMsg = ResourceControl.LoadResString(resNum, defaultV)
        Return GetErrMsg(errMsg, params)
    End Function
    Public Shared Function GetErrMsg(ByVal errMsg As String, ByVal ParamArray params() As Object) As String
        Dim rtnStr As String
        Dim i As Integer
        Dim l As Integer
        Dim mPos As Integer
        rtnStr = errMsg
        ' With no params, UBound is -1, so the loop never runs and errMsg comes back unchanged.
        If IsArray(params) Then
            l = UBound(params)
            For i = 0 To l
                ' Each pass finds the first match of the search string and replaces one character
                ' there with params(i). Params are used in order; the loop stops at the first
                ' miss, so extra params are dropped.
                mPos = InStr(1, rtnStr, "")
                If mPos > 0 Then
                    rtnStr = Mid(rtnStr, 1, mPos - 1) & "" & params(i) & "" & Mid(rtnStr, mPos + 1)
                Else
                    Exit For
                End If
            Next
        End If
        Return rtnStr
    End Function

    Public Shared Function GetErrMsg1(ByVal errMsg As String, ByVal ParamArray params() As Object) As String
        Dim i As Integer, l As Integer, p1 As Integer
        Dim rtnStr As String

        rtnStr = errMsg
        If IsArray(params) Then
            l = UBound(params)
            For i = 0 To l
                ' Works like GetErrMsg: one character at the first match is replaced by each param
                ' in turn, stopping when nothing matches.
                p1 = InStr(1, rtnStr, "")
                If p1 > 0 Then
                    rtnStr = Mid(rtnStr, 1, p1 - 1) & params(i) & Mid(rtnStr, p1 + 1)
                Else
                    Exit For
                End If
            Next
        End If

        GetErrMsg1 = rtnStr
    End Function

    Public Shared Sub RaiseError(ByVal errNumber As Integer, ByVal errSource As String, ByVal ParamArray params() As Object)
        Dim i As Integer
        Dim cnt As Integer
        Dim mPos As Integer
        Dim errMsg As String

        ' The resource key is the decimal text of errNumber, so it must match how the resources
        ' are named.
        errMsg = ResourceControl.LoadResString(CStr(errNumber))
        If IsArray(params) Then
            cnt = UBound(params)
            For i = 0 To cnt
                mPos = InStr(1, errMsg, "")
                If mPos <= 0 Then
                    Exit For
                Else
                    errMsg = Mid(errMsg, 1, mPos - 1) & "" & params(i) & "" & Mid(errMsg, mPos + 1)
                End If
            Next
        End If

        ' Adds vbObjectError so the code lands in the application error range. EchoError takes the
        ' offset off again.
        Err.Raise(vbObjectError + errNumber, errSource, errMsg)
    End Sub
    Public Shared Function ErrMsg(ByVal number As Integer, ByVal ParamArray params() As Object) As String
        ' Resume Next lets a failed resource load be seen through Err.Number below instead of
        ' raising.
        On Error Resume Next
        Dim i As Integer
        Dim cnt As Integer
        Dim mPos As Integer
        Dim noRes As Boolean

        ErrMsg = ResourceControl.LoadResString(number)
        If Err.Number <> 0 Then
            ' When no resource exists, the number itself becomes the message text. The params are
            ' then appended with a pipe between items instead of being substituted.
            ErrMsg = CStr(number)
            noRes = True
        End If

        If IsArray(params) Then
            cnt = UBound(params)
            For i = 0 To cnt
                If noRes Then
                    ErrMsg = ErrMsg & IIf(i = 0, "", "|") & params(i)
                Else
                    ' Resource text found: params are substituted in order, the same way GetErrMsg
                    ' does it.
                    mPos = InStr(1, ErrMsg, "")
                    If mPos > 0 Then
                        ErrMsg = Mid(ErrMsg, 1, mPos - 1) & "" & params(i) & "" & Mid(ErrMsg, mPos + 1)
                    Else
                        Exit For
                    End If
                End If
            Next
        End If
    End Function

End Class
