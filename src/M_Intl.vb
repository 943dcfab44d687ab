Imports Microsoft.VisualBasic
Imports System
Imports System.Security.Permissions
Imports System.IO
Imports DevExpress.XtraEditors
Imports gssComponentsV2


Module M_Intl


    ''' <summary>
    ''' Filled from index 1 by LoadTranslations. Slot 0 and any slots past the last parsed line keep
    ''' default values.
    ''' </summary>
    Friend uT() As Trans   'uT -> universal translations
    Friend bTransLoaded As Boolean

    'Caching of the upper bound improves translation performance


    Public Function GetTrans(ByVal iID As Long, ByVal sDefault As String) As String
        'sets the text for an iID value
        Static iMaxT As Long = -1
        Dim iFor As Long
        Dim sVal As String
        Dim bFound As Boolean

        bFound = False

        ' iMaxT is Static, so the bound read on the first call is kept for the rest of the
        ' process, even if uT is resized later.
        If iMaxT = -1 Then
            iMaxT = UBound(uT)
        End If

        ' Linear scan. With duplicate IDs, the first one in file order wins.
        For iFor = 0 To iMaxT
            If uT(iFor).ID = iID Then
                sVal = uT(iFor).Translation
                bFound = True
                Exit For
            End If
        Next

        If bFound = True Then
            Return sVal
        Else
            ' Unknown IDs fall back to the caller's text, so untranslated controls keep their
            ' designer text.
            Return sDefault
        End If

    End Function

    Structure Trans
        Friend ID As Long
        Friend LangCode As Long
        Friend Translation As String
    End Structure


    ''' <summary>
    ''' Looks for the most specific file first: terminal plus both language codes, then terminal
    ''' only, then the generic file. If none exists, it logs error -5000 and ends the whole process.
    ''' </summary>
    Friend Sub LoadTranslations()
        Dim sFile, sAll() As String, i, iLines As Long
        Dim sRet() As String

        Dim sGSLANG1 As String = ""
        Dim sGSLANG2 As String = ""

        Dim IPMObj As New F_IPM

        ReDim uT(0)
        bTransLoaded = False
        ReDim sRet(0)

        sGSLANG1 = System.Environment.GetEnvironmentVariable("GSLANG1")
        sGSLANG2 = System.Environment.GetEnvironmentVariable("GSLANG2")

        ' An unset or empty GSLANG1 selects "000" for both codes. Otherwise each code is padded to
        ' three digits, e.g. "7" becomes "007" and an unset GSLANG2 "000", giving names like
        ' gsxlate<terminal>007001.out.
        If sGSLANG1 = "" Then
            sGSLANG1 = "000"
            sGSLANG2 = "000"
        Else
            sGSLANG1 = sGSLANG1.PadLeft(3, "0"c)
            sGSLANG2 = If(sGSLANG2, "").PadLeft(3, "0"c)
        End If


        sFile = System.IO.Path.Combine(M_FILEIO.GetDebugDir(), "gsxlate" & M_Defs.uApp.Terminal & sGSLANG1 & sGSLANG2 & ".out")

        If M_FILEIO.FileExists(sFile, Nothing) = False Then
            sFile = System.IO.Path.Combine(M_FILEIO.GetDebugDir(), "gsxlate" & M_Defs.uApp.Terminal & ".out")
            If M_FILEIO.FileExists(sFile, Nothing) = False Then
                sFile = System.IO.Path.Combine(M_FILEIO.GetDebugDir(), "gsxlate.out")
                If M_FILEIO.FileExists(sFile, Nothing) = False Then
                    objLog.CurrentLine.AddRange("Sub*!*Last Action*!*Error*!*Error Message", "LoadTranslations*!*Loading tanslation file*!*-5000*!*Error: Failed to load translation file", False, False, DebugLevelType.InfoImportant, "*!*")
                    objLog.CurrentLine.Commit(-5000)
                    End
                End If
            End If
        End If


        Dim iMax As Long = -1

        ReDim uT(0)
        sAll = M_VBHelper.Split(M_FILEIO.File2String(sFile), vbCrLf)
        iLines = UBound(sAll)
        ' One slot per line plus a spare, since entries start at index 1.
        ReDim uT(iLines + 1)
        iMax = 0

        For i = 0 To iLines
            M_FILEIO.SplitToArray(sAll(i), "*!*", sRet)

            ' A line needs at least three "*!*" separated fields: ID, language code, text. Lines
            ' with a non-numeric ID, such as headers or blanks, are skipped.
            If UBound(sRet) >= 2 Then
                If IsNumeric(sRet(0)) Then
                    iMax += 1
                    uT(iMax).ID = CLng(sRet(0))
                    uT(iMax).LangCode = CLng(sRet(1))
                    uT(iMax).Translation = Trim(sRet(2))
                End If
            End If
        Next

        ' Set only after a full parse. ProcessFormIntl does nothing until then.
        bTransLoaded = True

    End Sub


    ''' <summary>
    ''' Walks the control tree with an explicit stack instead of recursion. Only controls without
    ''' children are translated, and only when their Tag is numeric; the Tag is the translation ID.
    ''' </summary>
    Friend Sub ProcessFormIntl(ByRef FObj As Form)
        'loop through all form objects, retrieve their tag value, looking up tag value in the translation and changing the text value of form objects
        'now works for controls with children. Processes all children until a child has no children of its own

        Dim BrowseControl As Control   'Looping variable
        Dim ArCtrl(0) As Control       'Control array, to store controls with children until they all have been processed
        Dim ModControl As Control      'Control picked from the array when it is no longer empty for processing
        Dim CurrI As Long              'Current index


        Try

            If bTransLoaded Then


                CurrI = -1

                For Each BrowseControl In FObj.Controls

                    If BrowseControl.HasChildren Then      'I doubt a control would have a child and a tag.
                        CurrI = CurrI + 1
                        ' ArCtrl starts with one slot, so the first push in this loop needs no
                        ' resize.
                        If CurrI <> 0 Then
                            ReDim Preserve ArCtrl(CurrI)
                        End If
                        ArCtrl(CurrI) = BrowseControl
                    Else
                        If IsNumeric(BrowseControl.Tag) Then
                            BrowseControl.Text = GetTrans(BrowseControl.Tag, BrowseControl.Text)
                        End If
                    End If

                Next

                'We now process the array of controls with children. The first phase of processing will have sorted controls without children from those with children. Controls without children will have been processed and no longer be in the array. Cursor pointed at the end of the array is always processed.
                Do While CurrI <> -1
                    ModControl = ArCtrl(CurrI)
                    ' Pops from the end, so containers are handled last in, first out.
                    CurrI = CurrI - 1           'Resize the array to eliminate the entry being processed
                    ReDim Preserve ArCtrl(CurrI)
                    For Each BrowseControl In ModControl.Controls
                        If BrowseControl.HasChildren Then      'I doubt a control would have a child and a tag.
                            CurrI = CurrI + 1
                            ' The pop above can leave the array empty, so it grows whenever full.
                            If CurrI > UBound(ArCtrl) Then
                                ReDim Preserve ArCtrl(CurrI)
                            End If
                            ArCtrl(CurrI) = BrowseControl
                        Else
                            If IsNumeric(BrowseControl.Tag) Then
                                BrowseControl.Text = GetTrans(BrowseControl.Tag, BrowseControl.Text)
                            End If
                        End If


                    Next
                Loop

            End If

        Catch ex As Exception
            ' Controls processed before the error keep their new text; the rest stay untranslated.
            XtraMessageBox.Show("Error in ProcessFormIntl: " & ex.Message)
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' On any failure this returns a one-byte array holding 0, not Nothing or an empty array.
    ''' </summary>
    Friend Function FileToByteArray(sFile As String) As Byte()
        'Converts a file to a bute array. Usefull when sending reports to the web-UI
        Dim Fp As FileIOPermission
        Dim oFI As FileInfo
        Dim oFS As FileStream
        Dim oBR As BinaryReader

        Dim bRet(0) As Byte
        Dim iSize As Long

        bRet(0) = 0

        Fp = New FileIOPermission(PermissionState.Unrestricted)
        ' Demand sits outside the Try, so a SecurityException reaches the caller instead of a
        ' message box.
        Fp.Demand()

        Try
            Try
                oFI = New FileInfo(sFile)
            Catch ex As Exception
                XtraMessageBox.Show("FileToByteArrayError-FileINfo: " & ex.Message)
                Return bRet
            End Try

            iSize = oFI.Length
            oFS = New FileStream(sFile, FileMode.Open, FileAccess.Read)
            oBR = New BinaryReader(oFS)

            Try
                ' ReadBytes takes an Integer, so a file longer than Integer.MaxValue fails here
                ' and ends in this Catch.
                Return oBR.ReadBytes(iSize)
            Catch ex As Exception
                XtraMessageBox.Show("FileToByteArrayError-brinaryreader: " & ex.Message)
                Return bRet
            Finally
                ' Closing the reader also closes the file stream.
                oBR.Close()
            End Try

        Catch ex As Exception
            XtraMessageBox.Show("FileToByteArrayError: " & ex.Message)
            Return bRet

        End Try

    End Function


End Module
