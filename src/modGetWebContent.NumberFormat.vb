' Records a cell's number format, or a format condition's, as a "format" element under an XML
' node. It also classifies the format as number, percent or date/time, with a decimal count, a
' red-negative mode, a colour letter and a condition. Both format strings are normalised first: a
' bracketed section, a trailing ";@" and a trailing decimal separator are stripped, and "#,##0"
' becomes "n0". An element with the same pic and picLocal is reused by adding the field id to its
' fld list. Any runtime error removes the element being built, so no half-filled entry remains.
Imports ESCore
Imports office = Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Module modGetWebContent

    ''' <summary>
    ''' Stores the number format of c, or of oFormatCondition when one is passed, as a "format" child
    ''' of stsNode. If an entry with the same pic and picLocal already exists, only fldId is added
    ''' to it.
    ''' </summary>
    Private Function f_getCellFormat(ByVal c As Excel.Range, ByRef stsNode As Xml.XmlElement, ByVal fldId As Integer, Optional ByVal oFormatCondition As Object = Nothing) As Boolean
        Dim oStyles As Xml.XmlElement
        Dim sFormat As String
        Dim sFormatLocal As String
        Dim lpos As Integer
        Dim iDecimalInFmt As Integer
        Dim lpos2 As Integer
        Dim lDecSeparatorLen As Integer
        Dim iFmt As Integer
        Dim iFormatMode As Integer
        Dim sFmtCondition As String = ""
        Dim sColor As String = ""

        ' Any failure, including the late-bound calls on oFormatCondition and the XML calls, jumps
        ' to errExit. Because this is set before the element is created, an error there finds
        ' nothing appended.
        On Error GoTo errExit


        ' oFormatCondition is late-bound, so whatever is passed must expose NumberFormat and
        ' NumberFormatLocal.
        If oFormatCondition Is Nothing Then
            ' For a multi-cell range with mixed formats Excel returns Null here, which cannot be
            ' stored in a String, so control goes to errExit.
            sFormat = c.NumberFormat
            sFormatLocal = c.NumberFormatLocal
        Else
            sFormat = oFormatCondition.NumberFormat
            sFormatLocal = oFormatCondition.NumberFormatLocal
        End If

        ' InStr looks for sFormat inside "''", so an empty format, a single quote or two quotes
        ' leave without writing anything.
        If InStr("''", sFormat) > 0 Then
            Exit Function
        End If


        ' Only the first bracketed section is stripped, and it is kept in sFmtCondition. For
        ' example "[Red]#,##0.00" gives sFmtCondition "[Red]" and sFormat "#,##0.00". A later
        ' bracketed section stays in sFormat.
        lpos = InStr(sFormat, "[")
        If lpos > 0 Then
            Dim q As Integer
            q = InStr(lpos, sFormat, "]")
            sFmtCondition = Mid(sFormat, lpos, q - lpos + 1)
            sFormat = Replace(sFormat, sFmtCondition, "")
            ' The English bracket text is also removed from the local string, which only matches
            ' when both strings spell it the same way.
            sFormatLocal = Replace(sFormatLocal, sFmtCondition, "")

        End If
        ' The length check keeps a format that is exactly ";@", while "0.00;@" becomes "0.00".
        If Len(sFormat) > 2 Then
            If Right(sFormat, 2) = ";@" Then
                sFormat = Left(sFormat, Len(sFormat) - 2)
            End If
        End If
        If Len(sFormatLocal) > 2 Then
            If Right(sFormatLocal, 2) = ";@" Then
                sFormatLocal = Left(sFormatLocal, Len(sFormatLocal) - 2)
            End If
        End If
        ' The separator comes from Excel's international settings and is compared against the end
        ' of both strings. With "," as separator, a local "0," becomes "0".
        lDecSeparatorLen = Len(m_oXl.International(Excel.XlApplicationInternational.xlDecimalSeparator))
        If lDecSeparatorLen > 0 Then
            If Len(sFormat) > lDecSeparatorLen Then
                If Right(sFormat, lDecSeparatorLen) = m_oXl.International(Excel.XlApplicationInternational.xlDecimalSeparator) Then
                    sFormat = Left(sFormat, Len(sFormat) - lDecSeparatorLen)
                End If
            End If
            If Len(sFormatLocal) > lDecSeparatorLen Then
                If Right(sFormatLocal, lDecSeparatorLen) = m_oXl.International(Excel.XlApplicationInternational.xlDecimalSeparator) Then
                    sFormatLocal = Left(sFormatLocal, Len(sFormatLocal) - lDecSeparatorLen)
                End If
            End If
        End If
        ' Every occurrence is rewritten, so "#,##0.00" becomes "n0.00". The number test further
        ' down therefore relies on finding "n0".
        sFormat = Replace(sFormat, "#,##0", "n0")

        sFormat = Replace(sFormat, """€""", "c3-de")

        sFormat = Replace(sFormat, """€""", "c2-de")


        ' Entries are keyed on both pic and picLocal.
        oStyles = stsNode.SelectSingleNode("format[@pic=" & fs_xPathText(sFormat) & " and @picLocal=" & fs_xPathText(sFormatLocal) & "]")

        ' Reuse of an entry appends the field id to a pipe-separated list. For example fld "3"
        ' becomes "3|7" when field 7 has the same pic and picLocal.
        If Not oStyles Is Nothing Then
            ' Style ist bereits hinzugefügt
            oStyles.SetAttribute("fld", oStyles.GetAttribute("fld") & "|" & CStr(fldId))
            Exit Function
        End If

        ' Style neu hinzufügen.
        oStyles = moXML.CreateElement("format")
        ' Appending happens before any attribute is set, so errExit has to remove this node if a
        ' later step fails.
        stsNode.AppendChild(oStyles)
        ' idx is the child count right after appending, i.e. the 1-based position among all
        ' children of stsNode.
        oStyles.SetAttribute("idx", stsNode.ChildNodes.Count)

        If Right(sFormat, 1) = "%" Then
            iFmt = 2    ' Percent
            iDecimalInFmt = 0
            ' The decimal point is located in sFormat, but the zeros are counted in sFormatLocal
            ' from the next position on, so both strings need the point at the same offset. For
            ' example, with gcPoint found at position 2 of "0.00%" and a local "0,00%", positions
            ' 3 and 4 are zeros and "%" stops the loop, giving 2.
            lpos = InStr(sFormat, gcPoint)
            If Not (lpos = 0 Or lpos = Len(sFormatLocal)) Then
                For lpos2 = lpos + 1 To Len(sFormatLocal)
                    If Mid(sFormatLocal, lpos2, 1) = "0" Then
                        iDecimalInFmt = iDecimalInFmt + 1
                    Else
                        Exit For
                    End If
                Next
            End If
        Else
            lpos = InStr(sFormat, "#,##0")
            If lpos > 0 Or InStr(sFormat, "n0") > 0 Then
                iFmt = 1
                ' A leading "$" in sFormat makes the first character of sFormatLocal the clr
                ' value.
                If Left(sFormat, 1) = "$" Then
                    sColor = Left(sFormatLocal, 1)
                Else
                    sColor = ""
                End If
                iDecimalInFmt = 0
                ' Same decimal count as the percent branch. For example "n0.00" with a matching
                ' local "n0,00" gives 2 places, written as nks.
                lpos = InStr(sFormat, gcPoint)
                If Not (lpos = 0 Or lpos = Len(sFormatLocal)) Then
                    For lpos2 = lpos + 1 To Len(sFormatLocal)
                        If Mid(sFormatLocal, lpos2, 1) = "0" Then
                            iDecimalInFmt = iDecimalInFmt + 1
                        Else
                            Exit For
                        End If
                    Next lpos2
                End If
                ' Only a "[Red]" that was not the first bracketed section is still present here,
                ' so mode is 1 only in that case.
                If InStr(sFormat, "[Red]") > 0 Then
                    iFormatMode = 1
                Else
                    iFormatMode = 0
                End If
            Else
                iFmt = 3    ' Datum/Zeit
                sFmtCondition = ""
                ' Each case compares the normalised sFormat with text read from resources and
                ' picks the cond value. Several cases are built by concatenating resource strings,
                ' and some accept either of two strings.
                Select Case sFormat

                    Case ResourceExternal.LoadResString(CCEd4182b0ea894ea5be4b6f82df73aec) & ResourceExternal.LoadResString(CCE38b44b1e2214aac9264afc9c1f340c9)
                        sFmtCondition = ResourceExternal.LoadResString(CCE3e44b09a3f584393908974bd89d91b88)

                    Case ResourceExternal.LoadResString(CCE0fdd29917d31436788cc511dbf3ec6db) & ResourceExternal.LoadResString(CCE32344dc6c78547e2903e58d669222440)
                        sFmtCondition = ResourceExternal.LoadResString(CCEa1b33301d684a9ba2a6d010686bac71)

                    Case ResourceExternal.LoadResString(CCEb21dfecbf34466489b97eaf1aa12a70) & ResourceExternal.LoadResString(CCE02d2aa57d3b54b27af18f0f39f016919)
                        sFmtCondition = ResourceExternal.LoadResString(CCEcb0611cdc20454aa122df69db371852b)

                    Case ResourceExternal.LoadResString(CCE8445cca1c4e54d43bc3fd3ccc1f1bd2a) & ResourceExternal.LoadResString(CCE11265af29d8b42b7b4ddd6394a52337d) & ResourceExternal.LoadResString(CCE11752a6305b74ceaa33132874a0e5347)
                        sFmtCondition = "DDmmYY(hh:mm:ss)"

                    Case ResourceExternal.LoadResString(CCEe567b702a1e74add824c78ae04fa9ca2) & ResourceExternal.LoadResString(CCE9ba630dd8c684879ac83bdf4b89be3c5)
                        sFmtCondition = ResourceExternal.LoadResString(CCE2e7d9c1d2b4447b1ba324e7832a916e4)


                    Case ResourceExternal.LoadResString(CCE4ed24bcea0144df0b144ff0f1dfb8c21) & ResourceExternal.LoadResString(CCEef89d47291274b64963bf2dd136bf819)

                        sFmtCondition = ResourceExternal.LoadResString(CCE47c3c655d53d4b5c9f39acb8b993fb23)


                    Case ResourceExternal.LoadResString(CCE38ddb482f69949aaaf42f7d0acc6bae7) & ResourceExternal.LoadResString(CCEef89d47291274b64963bf2dd136bf819) & ResourceExternal.LoadResString(CCEa02b1ee90ed84933e5b20b127520e756) & ResourceExternal.LoadResString(CCE97bfb79d714749239ea595a2d2170bf6) & ResourceExternal.LoadResString(CCE03d4466dcac24d1eada7e543c979d0cf) & ResourceExternal.LoadResString(CCE97bfb79d714749239ea595a2d2170bf6)
                        sFmtCondition = ResourceExternal.LoadResString(CCE6a77f9c383cb48afbcff2c24a22d8a3c)


                    Case ResourceExternal.LoadResString(CCE9c46770cf8b745278cdee65a4a627e9a) & ResourceExternal.LoadResString(CCEef89d47291274b64963bf2dd136bf819) & ResourceExternal.LoadResString(CCE97bfb79d714749239ea595a2d2170bf6)

                        sFmtCondition = ResourceExternal.LoadResString(CCEa8a74070e50845319902d50db826328e)


                    Case ResourceExternal.LoadResString(CCEafbcceaec64426eaaf08dbcbb982b89), ResourceExternal.LoadResString(CCE29dd41d02fe9496da7e8357e8ad7c553)
                        sFmtCondition = ResourceExternal.LoadResString(CCE3a8e5c72e3f24f9c9768c4d4f3da6c44)

                    Case ResourceExternal.LoadResString(CCE6ce919554b6d4e4c8550d0da551e7908), ResourceExternal.LoadResString(CCEa4ce42d6ff021417b3ffda19315b8f4f)
                        sFmtCondition = ResourceExternal.LoadResString(CCE50420b3f7bfe4f46b27af06f516902b7)

                    Case ResourceExternal.LoadResString(CCE838fbbe8fbaf43938bb5348d6a6223ef)

                        sFmtCondition = ResourceExternal.LoadResString(CCEadf07128afd340bc9fee8051b27e007a)

                    Case ResourceExternal.LoadResString(CCE02c31d7a2e9c4ed4bbfec9b9b4caa5bc)

                        sFmtCondition = ResourceExternal.LoadResString(CCE2a3873f333154d47b34f4c74f1521048)

                    Case ResourceExternal.LoadResString(CCEd82853c1eaad400b832301a1205af3ed)

                        sFmtCondition = ResourceExternal.LoadResString(CCEa096dd23fb8a4520bfbe52ab65584aad)

                    Case ResourceExternal.LoadResString(CCEa6f28d0044024cc6b872e79428ca5d3d)

                        sFmtCondition = ResourceExternal.LoadResString(CCE3cd9d9ff636647baa8161bafbfe85e29)

                    Case ResourceExternal.LoadResString(CCE3a276d4f4f6b44c3a21c640a271b7cf8)

                        sFmtCondition = ResourceExternal.LoadResString(CCEf1959d20cf3641388a0ec37e43b8eb55)

                    Case ResourceExternal.LoadResString(CCE9b47ebc014854c8b9e887dfbeb240618)

                        sFmtCondition = ResourceExternal.LoadResString(CCE8f0a30aba9a94c9392b07b895b69ef33)

                    Case ResourceExternal.LoadResString(CCE10fee1b29c8745b4adf44440cd0262df)
                        sFmtCondition = ResourceExternal.LoadResString(CCE3d517f8258864fbeaaa70d326fa0c155)

                    Case ResourceExternal.LoadResString(CCEa7ea517b04b84cd5bfb8b7f585d1ec63)
                        sFmtCondition = ResourceExternal.LoadResString(CCE1d1773711f0c4e39ac324353ce988e73)

                    Case ResourceExternal.LoadResString(CCEf248c1b0ae0b4b43a786651395ea2bcf)
                        sFmtCondition = ResourceExternal.LoadResString(CCE9f88713e706c4a598307388c26dc11b3)

                    Case ResourceExternal.LoadResString(CCE28b5ee2887fd42ada3437799fc1b5d73)
                        sFmtCondition = ResourceExternal.LoadResString(CCEbb0199da9ab247f8b14f2d27177d2221)

                    Case ResourceExternal.LoadResString(CCE8894bf71bc884158ad7514566cc50ebd)
                        sFmtCondition = ResourceExternal.LoadResString(CCE74928ac53bda45b882310e23cd3cffc8)

                    Case ResourceExternal.LoadResString(CCE2ef49951e0fc43a89aa4b53b0c91ec5c)
                        sFmtCondition = ResourceExternal.LoadResString(CCEfe3136798f1b48878edbe4f9e8b21e8d)

                    Case ResourceExternal.LoadResString(CCEaf9d3f164b7b4102830c6416ce6de890)
                        sFmtCondition = ResourceExternal.LoadResString(CCEfec96f39971d4eb9aa8d76888e903173)

                    Case ResourceExternal.LoadResString(CCEfd47d7810ed047a0ae1c0f64cb7e9f2e)
                        sFmtCondition = ResourceExternal.LoadResString(CCEf17f4d5569cd46c9a99f2c3b01411ecc)

                    Case ResourceExternal.LoadResString(CCE5314c82d30ad4d8fb2f2ca1d3c639c05)
                        sFmtCondition = ResourceExternal.LoadResString(CCE6fdf9771c3bd4f2cb7c3f9abbe3be60a)

                    Case ResourceExternal.LoadResString(CCEe38782617a314f79be22b20753d1e4fa)
                        sFmtCondition = ResourceExternal.LoadResString(CCE1c08b57132d44c92a074b7cdad6be3e9)

                    Case ResourceExternal.LoadResString(CCEf952b48eaa1a413792593bfec70fc2d1)
                        sFmtCondition = ResourceExternal.LoadResString(CCE24d2a09ed25b418b8c23a1a992a3aa94)

                    Case ResourceExternal.LoadResString(CCE7e2ffcd37df54ef2b42a1c0711321d6c)
                        sFmtCondition = ResourceExternal.LoadResString(CCE54257c2f6a084edf885518b718acb337)

                    Case ResourceExternal.LoadResString(CCE57119419e0d24f07a84159af3afdeb89)
                        sFmtCondition = ResourceExternal.LoadResString(CCEee1fb59ba3ae4c95869fdad2a4b7a0bd)

                    Case ResourceExternal.LoadResString(CCEa938ea6364c4485fbef75d33db45a123)
                        sFmtCondition = ResourceExternal.LoadResString(CCE36d81d55511347ccb463e63baaaca2b6)


                    ' An unrecognised format is printed to the debug output and stored with fmt 0,
                    ' still with its pic and picLocal.
                    Case Else
                        Debug.Print(sFormat)
                        iFmt = 0
                End Select

                ' When the chosen condition starts with "-", every "-" in the local picture is
                ' turned into ".".
                If Left(sFmtCondition, 1) = "-" Then
                    sFormatLocal = Replace(sFormatLocal, "-", ".")
                End If
            End If
        End If

        ' pic, picLocal, fmt and fld are always written. nks, mode, clr and cond are written only
        ' when they differ from 0 or empty.
        oStyles.SetAttribute("pic", sFormat)
        oStyles.SetAttribute("picLocal", sFormatLocal)
        oStyles.SetAttribute("fmt", iFmt)
        oStyles.SetAttribute("fld", fldId)
        If iDecimalInFmt > 0 Then
            oStyles.SetAttribute("nks", iDecimalInFmt)
        End If
        If iFormatMode > 0 Then
            oStyles.SetAttribute("mode", iFormatMode)
        End If

        If sColor <> "" Then
            oStyles.SetAttribute("clr", sColor)
        End If
        If sFmtCondition <> "" Then
            oStyles.SetAttribute("cond", sFmtCondition)
        End If


        ' This exit skips errExit, so a completed element stays in place.
        Exit Function
errExit:
        ' Resume Next keeps errExit itself from raising, for example when oStyles was never
        ' created or never appended.
        On Error Resume Next
        stsNode.RemoveChild(oStyles)

    End Function

End Module
