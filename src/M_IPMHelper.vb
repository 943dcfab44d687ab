' Breaks a message into nested parts by splitting on doubled control characters: first on Chr(1)
' pairs into fields, then the second field on Chr(2) pairs, whose first part must be numeric and
' is read as a mode. For mode 1000, the rest is split further on Chr(3) pairs and then Chr(4)
' pairs into data lines.
Imports Microsoft.VisualBasic
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Imports System

Imports gssComponentsV2

Module M_IPMHelper
    Friend Sub parseIPM(sText As String)
        Dim sFF() As String = Nothing
        Dim sFFD() As String = Nothing
        Dim sFFDD() As String = Nothing
        Dim sDataLines() As String

        Dim iMode As Integer


        Try

            If Trim(sText) <> "" Then

                SplitToArray(sText, Chr(1) & Chr(1), sFF)

                ' Only the second field (index 1) is parsed, so a message without a Chr(1) pair
                ' stops here.
                If UBound(sFF) >= 1 Then

                    SplitToArray(sFF(1), Chr(2) & Chr(2), sFFD)


                    If IsNumeric(sFFD(0)) Then

                        SplitToArray(sFF(1), Chr(2) & Chr(2), sFFD)
                        If IsNumeric(sFFD(0)) Then
                            iMode = sFFD(0)
                            Select Case iMode
                                Case 1000 'return tasks
                                    SplitToArray(sFFD(1), Chr(3) & Chr(3), sFFDD)
                                    ' The data lines come from the part after the first Chr(3)
                                    ' pair.
                                    If UBound(sFFDD) >= 1 Then
                                        sDataLines = M_VBHelper.Split(sFFDD(1), Chr(4) & Chr(4))
                                    End If

                            End Select
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            ' Any failure while splitting or converting is shown together with the raw message
            ' text.
            XtraMessageBox.Show("ParseIPM: " & ex.Message.ToString & vbCrLf & "message passed: " & sText)
        End Try


    End Sub
End Module
