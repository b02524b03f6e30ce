' Shared helpers that work on the running Excel instance held in modAddin.m_oXl. They remove the
' add-in's entries from the current user's Office registry keys for the running version, and turn
' the version number and host process name into modAddin's global flags. They find context-menu
' command bar indexes, and enable or disable keys, menus and toolbar customization according to
' CustomUIState. GetShapeAttribute writes the shapes of one or all worksheets to XML while filling
' a table keyed by shape ID. Every member reads modAddin.m_oXl, so it must be set before any of
' them is called.
Imports Microsoft.Win32
Imports VBA = Microsoft.Office.Interop.Excel
Imports ESEnum
Imports System.Runtime.InteropServices
Imports ESClientEvent
Imports ESBasic

Friend Class ExcelAddin
    ''' <summary>
    ''' Win32 clipboard format and CopyImage flag values for the user32 functions declared below.
    ''' </summary>
    Private Const CF_BITMAP As Integer = 2
    Private Const IMAGE_BITMAP As Integer = 0
    Private Const LR_COPYRETURNORG As Integer = 4

    Private Declare Function OpenClipboard Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function EmptyClipboard Lib "user32" () As Integer
    Private Declare Function GetClipboardData Lib "user32" (ByVal wFormat As Integer) As Integer
    Private Declare Function CloseClipboard Lib "user32" () As Integer
    Private Declare Function IsClipboardFormatAvailable Lib "user32" (ByVal wFormat As Integer) As Integer
    Private Declare Function CopyImage Lib "user32" (ByVal handle As Integer, ByVal un1 As Integer, ByVal n1 As Integer, ByVal n2 As Integer, ByVal un2 As Integer) As Integer

    ''' <summary>
    ''' Cleans up in two independent Try blocks whose exceptions are swallowed, so a failure in the
    ''' Add-in Manager or Options cleanup does not stop the second block from running.
    ''' </summary>
    Friend Shared Sub delRegKey()
        Dim regkey As RegistryKey = Registry.CurrentUser
        Dim addin As String = My.Application.Info.DirectoryPath & "\ES10Client.xll"
        Dim xlEvent As String = ESBasic.Consts.GetStringConst("EXL_EVENT_AddIn")
        Dim oldreg As RegistryKey = Nothing
        Try
            oldreg = regkey.OpenSubKey(XlConst.OfficeKey + modAddin.m_oXl.Version + XlConst.AddinManager, True)
            ' The value to delete is named by the full path of the .xll in the application
            ' directory.
            If (oldreg IsNot Nothing) AndAlso (oldreg.GetValue(addin) IsNot Nothing) Then
                oldreg.DeleteValue(addin)
            End If

            Dim hOptionsKey As Integer = 0
            Dim retval As Integer
            ' RegOpenKeyEx returns 0 on success; any other result skips all Options cleanup.
            retval = NativeMethods.RegOpenKeyEx(NativeMethods.HKEY_CURRENT_USER, XlConst.OfficeKey + modAddin.m_oXl.Version + XlConst.Options, 0, &H20007, hOptionsKey)
            If retval = 0 Then
                ' GetValueNames returns a copied array, so deleting values inside the loop does
                ' not disturb the enumeration.
                Dim Names As String() = GetValueNames(hOptionsKey)
                If Names IsNot Nothing Then
                    For Each Value As String In Names
                        ' A name is removed when its lowercase form ends with the XLL_extension
                        ' constant or with the lowercased event constant.
                        If Value.ToLower.EndsWith(ESBasic.Consts.GetStringConst("XLL_extension")) OrElse Value.ToLower.EndsWith(xlEvent.ToLower) Then
                            NativeMethods.RegDeleteValue(hOptionsKey, Value)
                        End If
                    Next
                End If

                ' These deletes repeat names the loop may already have removed; their return codes
                ' are ignored.
                NativeMethods.RegDeleteValue(hOptionsKey, addin)
                NativeMethods.RegDeleteValue(hOptionsKey, xlEvent)
                NativeMethods.RegCloseKey(hOptionsKey)
            End If
        Catch ex As Exception
        Finally
            If oldreg IsNot Nothing Then
                oldreg.Close()
                ' Resetting to Nothing keeps this Finally and the next one from closing the same
                ' key twice if the second OpenSubKey throws.
                oldreg = Nothing
            End If
        End Try

        Try
            ' The key path wraps the version-specific Office path in the EXL_OPEN_KEY and
            ' EXL_OPEN_ENCLOSE constants.
            oldreg = regkey.OpenSubKey(ESBasic.Consts.GetStringConst("EXL_OPEN_KEY") & XlConst.OfficeKey + modAddin.m_oXl.Version + ESBasic.Consts.GetStringConst("EXL_OPEN_ENCLOSE"), True)
            If oldreg IsNot Nothing Then
                Dim valueNames As String() = oldreg.GetValueNames
                For Each name As String In valueNames
                    ' Matches value data equal to the add-in path wrapped in the double_quotation
                    ' constant; only the first match is deleted.
                    If oldreg.GetValue(name).Equals(ESBasic.Consts.GetStringConst("double_quotation") + addin + ESBasic.Consts.GetStringConst("double_quotation")) Then
                        oldreg.DeleteValue(name)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        Finally
            If oldreg IsNot Nothing Then
                oldreg.Close()
                oldreg = Nothing
            End If
        End Try
        regkey.Close()
        regkey = Nothing
    End Sub

    ''' <summary>
    ''' Lists value names by calling RegEnumValue with indexes 0, 1, 2 and so on, until it returns
    ''' anything other than 0. Three values give indexes 0–2, and index 3 ends the loop. With no
    ''' values it returns an empty array, not Nothing.
    ''' </summary>
    Private Overloads Shared Function GetValueNames(ByVal hkey As Integer) As String()
        Dim valueNames As New System.Collections.Specialized.StringCollection
        Dim result As String() = New String(-1) {}
        Dim lastResult As Integer
        Dim i As Integer
        Dim valueName As New System.Text.StringBuilder(255)
        Dim indexCommand, valueLength, typ, cbData As Integer
        Dim nameLength As Integer

        ' sanity check
        If (hkey.Equals(IntPtr.Zero)) Then
            Throw New ApplicationException(ESBasic.Consts.GetStringConst("obj_Is_disposed"))
        End If
        ' enumerate values under the give registry key by calling the RegEnumValue function until it returns anything but NativeMethods.ERROR_SUCCESS
        Do
            ' A fresh 255-character buffer and length are set before each call, because
            ' RegEnumValue treats the name length as in/out.
            valueName = New System.Text.StringBuilder(255)
            nameLength = 255
            typ = 255
            valueLength = 255
            ' call the native RegEnumValue() function
            lastResult = NativeMethods.RegEnumValue(hkey, i, valueName, nameLength, 0, cbData, indexCommand, valueLength)
            ' if the last call was successfull, add the value to the result list and increment the index
            If (lastResult = 0) Then
                valueNames.Add(valueName.ToString())
                i = i + 1
            Else
                Exit Do
            End If
        Loop
        ' build up the result list, of there are any values...
        If (valueNames.Count > 0) Then
            ReDim result(valueNames.Count - 1)
            ' copy the names from the collection object to the result string array
            valueNames.CopyTo(result, 0)
        End If
        Return result
    End Function

    Friend Shared Sub setAppInfo()
        ' Only the part before the first separator counts: a version number of 15 sets the 2007,
        ' 2010 and 2013 flags and leaves the 2016 flag False.
        Dim iVersion As Integer = getVersionNumber(CType(modAddin.m_oXl, VBA._Application).Version)
        modAddin.g_bRibbonX = (iVersion >= 12)
        modAddin.g_bEqualOrGreaterExcel2007 = (iVersion >= 12)
        modAddin.g_bEqualOrGreaterExcel2010 = (iVersion >= 13)
        modAddin.g_bEqualOrGreaterExcel2013 = (iVersion >= 15)
        modAddin.g_bEqualOrGreaterExcel2016 = (iVersion >= 16)

        ' The host is detected from the main module's lowercase file name, not from the COM
        ' object.
        Dim fn As String = System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName.ToLower
        modAddin.g_bIsWps = (fn.EndsWith(ESBasic.Consts.GetStringConst("wps")) OrElse fn.EndsWith(ESBasic.Consts.GetStringConst("wpp")))
    End Sub


    ''' <summary>
    ''' Cuts the text at the first separator found after index 0. If there is none, or it is at
    ''' index 0, the whole string goes to CInt, which throws on non-numeric text.
    ''' </summary>
    Private Shared Function getVersionNumber(ByVal versionStr As String) As Integer
        Dim sVersion As String = versionStr
        If (sVersion.IndexOf(ESBasic.Consts.GetStringConst("dot")) > 0) Then
            sVersion = sVersion.Substring(0, sVersion.IndexOf(ESBasic.Consts.GetStringConst("dot")))
        End If
        Return CInt(sVersion)
    End Function

    ''' <summary>
    ''' Fills only the ByRef arguments that arrive as Nothing, so callers pass Nothing for the
    ''' indexes they want. The first bar matching either RightCellContext name goes to Id and the
    ''' next to Id1. The walk stops as soon as listId1 is set, so bars after that bar are not
    ''' examined.
    ''' </summary>
    Friend Shared Sub cellPopupId_(ByRef Id As Object, ByRef Id1 As Object, ByRef listId As Object, ByRef listId1 As Object)
        Dim cBar As Microsoft.Office.Core.CommandBar
        For Each cBar In modAddin.m_oXl.CommandBars
            If UCase(Trim(cBar.Name)) = ESBasic.Consts.GetStringConst("RightCellContext") Or UCase(Trim(cBar.Name)) = ESBasic.Consts.GetStringConst("RightCellContext1") Then
                If Id Is Nothing Then
                    Id = cBar.Index
                ElseIf Id1 Is Nothing Then
                    Id1 = cBar.Index
                End If
            End If
            If UCase(Trim(cBar.Name)) = UCase(ESBasic.Consts.GetStringConst("SheetTabPopup")) AndAlso listId Is Nothing Then
                listId = cBar.Index
            End If
            If UCase(Trim(cBar.Name)) = UCase(ESBasic.Consts.GetStringConst("SheetTabPopup1")) AndAlso listId1 Is Nothing Then
                listId1 = cBar.Index
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' A Nothing or empty name saves the active workbook in place; any other name goes to SaveAs.
    ''' </summary>
    Friend Shared Sub saveBook(ByVal fileName As String)
        If String.IsNullOrEmpty(fileName) Then
            modAddin.m_oXl.ActiveWorkbook.Save()
        Else
            modAddin.m_oXl.ActiveWorkbook.SaveAs(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Returns True for any active sheet that is not a Worksheet, including when ActiveSheet is
    ''' Nothing, since TypeOf Nothing gives False.
    ''' </summary>
    Friend Shared Function activeNotWorkSheet() As Boolean
        Return Not (TypeOf modAddin.m_oXl.ActiveSheet Is VBA.Worksheet)
    End Function


    Friend Shared Sub DealHotKey_CtrlV(ByVal enable As Boolean)
        Try
            ' Enabling restores the default action of Key_CtrlV by passing Missing, and binds
            ' Key_CtrlShiftV to the procedure named by Ctrl_excel_paste_spe. Disabling assigns an
            ' empty procedure, so the key does nothing, and leaves the Key_CtrlShiftV binding as
            ' it was. COM errors are swallowed.
            If (enable) Then
                modAddin.m_oXl.Application.OnKey(ESBasic.Consts.GetStringConst("Key_CtrlV"), System.Reflection.Missing.Value)
                modAddin.m_oXl.Application.OnKey(ESBasic.Consts.GetStringConst("Key_CtrlShiftV"), ESBasic.Consts.GetStringConst("Ctrl_excel_paste_spe"))
            Else
                modAddin.m_oXl.Application.OnKey(ESBasic.Consts.GetStringConst("Key_CtrlV"), "")
            End If
        Catch ex As System.Exception
        End Try
    End Sub


    Friend Shared Sub DealHotKey_AltF11()
        Try
            ' When CustomUIState.Security is on, the key is bound to an empty procedure and does
            ' nothing; otherwise Missing restores its default action.
            If (Not CustomUIState.Security) Then
                modAddin.m_oXl.Application.OnKey(ESBasic.Consts.GetStringConst("Key_AltF11"), System.Reflection.Missing.Value)
            Else
                modAddin.m_oXl.Application.OnKey(ESBasic.Consts.GetStringConst("Key_AltF11"), "")
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    Friend Shared Sub dealExlMenu()
        Dim notcase As Boolean, bSecurity As Boolean
        notcase = CustomUIState.NotCaseBook
        ' The sheet-editing menu items follow NotCaseBook; the protection, macro and VBA items
        ' below follow the inverse of Security.
        modAddin.dealExlMenu(notcase, CESEnum_ExlMenu.DeleteSheet, CESEnum_ExlMenu.insertSheet, CESEnum_ExlMenu.renameSheet, CESEnum_ExlMenu.moveSheet, CESEnum_ExlMenu.Cut, CESEnum_ExlMenu.Top_InsertSheet, CESEnum_ExlMenu.hideSheet, CESEnum_ExlMenu.unHideSheet)

        bSecurity = CustomUIState.Security
        modAddin.EnableExlTool(Not bSecurity, ESBasic.Consts.GetStringConst("Menu_Hide"), ESBasic.Consts.GetStringConst("Menu_Display"), ESBasic.Consts.GetStringConst("Menu_paste_link"), ESBasic.Consts.GetStringConst("Menu_paste_picture"))

        modAddin.dealExlMenu(Not bSecurity, CESEnum_ExlMenu.protectMenu, CESEnum_ExlMenu.ExlVba, CESEnum_ExlMenu.canEdit, CESEnum_ExlMenu.protectSheet, CESEnum_ExlMenu.protectWorkBook, CESEnum_ExlMenu.ShareWorkBook, CESEnum_ExlMenu.Macro, CESEnum_ExlMenu.REC, CESEnum_ExlMenu.Safety, CESEnum_ExlMenu.VBAEditor, CESEnum_ExlMenu.viewCode)
        ' Command bar customization is disabled exactly when Security is on.
        modAddin.m_oXl.CommandBars.DisableCustomize = bSecurity
    End Sub

    ''' <summary>
    ''' Without a picHash a table of its own is used, because Add is called on it directly.
    ''' Add also throws if an ID is already present, e.g. when a table is reused across calls.
    ''' </summary>
    Friend Shared Function GetShapeAttribute(Optional ByVal IsAllSheet As Boolean = False, Optional ByRef picHash As Hashtable = Nothing) As String
        Dim mydoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim root As System.Xml.XmlElement
        Dim ShpType As Integer = 0 '0' for pic     1 picture     2 OLE
        Dim shpId As Integer
        ' Because picHash is ByRef, a table created here is handed back to the caller.
        If picHash Is Nothing Then picHash = New Hashtable
        root = mydoc.CreateElement(ESBasic.Consts.GetStringConst("shapes"))
        mydoc.AppendChild(root)
        For Each shtmp As VBA.Worksheet In modAddin.m_oXl.Worksheets
            ' Without IsAllSheet, the loop only runs its body once: the loop variable is replaced
            ' by the active sheet, and the loop exits at the bottom. A non-worksheet active sheet
            ' returns just the empty root. A workbook with no worksheets also returns the empty
            ' root, since the body never runs.
            If Not IsAllSheet Then
                shtmp = TryCast(modAddin.m_oXl.ActiveSheet, VBA.Worksheet)
                If shtmp Is Nothing Then
                    Return mydoc.OuterXml
                End If
            End If
            If (shtmp.Shapes.Count > 0) Then
                For Each sp As VBA.Shape In shtmp.Shapes
                    If (sp.Type <> Microsoft.Office.Core.MsoShapeType.msoComment) AndAlso (sp.Type <> Microsoft.Office.Core.MsoShapeType.msoFormControl) Then
                        ' The code yields only 2 for OLE control objects and 0 for every other
                        ' kept shape.
                        ShpType = IIf(sp.Type = Microsoft.Office.Core.MsoShapeType.msoOLEControlObject, 2, 0)
                        shpId = sp.ID
                        picHash.Add(shpId, sp)
                        Dim xmlEl As System.Xml.XmlElement
                        xmlEl = root.OwnerDocument.CreateElement(ESBasic.Consts.GetStringConst("shape"))
                        xmlEl.InnerText = sp.Name
                        root.AppendChild(xmlEl)
                        ' The sheet is identified by its Index, not its name.
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_sheet"), CStr(shtmp.Index))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_row"), CStr(sp.TopLeftCell.Row))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_column"), CStr(sp.TopLeftCell.Column))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_row2"), CStr(sp.BottomRightCell.Row))
                        ' Offsets are measured from the top-left cell: a shape at Top 52.5 over a
                        ' cell whose Top is 45 gets offsetY 7.5.
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_offsetY"), CStr(sp.Top - CType(sp.TopLeftCell.Top, Double)))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_offsetX"), CStr(sp.Left - CType(sp.TopLeftCell.Left, Double)))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_width"), CStr(sp.Width))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_height"), CStr(sp.Height))
                        Try
                            xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_ZOrder"), CStr(sp.ZOrderPosition))
                        Catch ex As Exception
                            ' If reading ZOrderPosition throws, 1 is written instead.
                            xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_ZOrder"), CStr(1))
                        End Try
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_id"), CStr(shpId))
                        xmlEl.SetAttribute(ESBasic.Consts.GetStringConst("attri_type"), CStr(ShpType))
                    End If
                Next
            End If
            If Not IsAllSheet Then
                Exit For
            End If
        Next
        Return mydoc.OuterXml
    End Function



End Class
