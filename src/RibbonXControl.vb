' Keeps the ribbon received at load and routes refresh and tab-activation requests to it.
' Refreshes target single controls when g_bEqualOrGreaterExcel2010 is set and otherwise invalidate
' the whole ribbon.
Imports Microsoft.Office.Core
''' <summary>
''' Holds the ribbon passed to setRibbonX. Until then, and without a ribbon, nothing is invalidated.
''' </summary>
Class RibbonXControl
    Private Shared myRibbonUI As IRibbonUI
    Friend Shared Sub setRibbonX(ByVal ribbon As IRibbonUI)
        myRibbonUI = ribbon
        Call showMyTab()
    End Sub

    ''' <summary>
    ''' Activates "MyWpsTab" under g_bIsWps; otherwise "MyTab", directly when the flag is set and
    ''' else through modSafeSendKey keystrokes.
    ''' </summary>
    Friend Shared Sub showMyTab()
        If myRibbonUI Is Nothing Then
            Exit Sub
        End If

        If Not g_bIsWps Then
            If (Not myRibbonUI Is Nothing) AndAlso (g_bEqualOrGreaterExcel2010) Then
                Call CObj(myRibbonUI).ActivateTab("MyTab")
            Else
                Call modSafeSendKey.SafeSendkeys(modSafeSendKey.Enum_SendKeysType.kActiveRibbonTab, "MyTab", Nothing)
            End If
        Else
            Call CObj(myRibbonUI).ActivateTab("MyWpsTab")
        End If
    End Sub

    Friend Shared Sub InvalidateControl(ByVal ControlID As String)
        If myRibbonUI Is Nothing Then Exit Sub
        ' An empty id takes the full-invalidate branch, which CustomMenu uses; ids CustomUIState
        ' cannot find still reach the ribbon through a late-bound call.
        If g_bEqualOrGreaterExcel2010 AndAlso Not String.IsNullOrEmpty(ControlID) Then
            Dim node As System.Xml.XmlElement = CustomUIState.getNode(ControlID)
            If node IsNot Nothing Then
                myRibbonUI.InvalidateControl(ControlID)
            Else
                Call CObj(myRibbonUI).InvalidateControl(ControlID)
            End If
        Else
            myRibbonUI.Invalidate()
        End If

    End Sub
    Friend Shared Sub InvalidateControl(ByVal Node As System.Xml.XmlElement)
        If myRibbonUI Is Nothing Then Exit Sub

        If g_bEqualOrGreaterExcel2010 Then
            myRibbonUI.InvalidateControl(Node.GetAttribute("id"))
        Else
            myRibbonUI.Invalidate()
        End If
    End Sub

End Class
