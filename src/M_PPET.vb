Imports System.IO
Imports System.Data.OleDb


Module M_PPET
    ''' <summary>
    ''' Win32 WNetGetConnection (ANSI form) writes the remote network name of a local drive such as
    ''' "Z:" into the caller's buffer and returns zero on success; GetUNCName relies on that zero
    ''' check.
    ''' </summary>
    Public Declare Function WNetGetConnection32 Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal sDrive As String, ByVal sRN As String, ByRef ilength As Integer) As Integer

    ''' <summary>
    ''' Characters are paired by position: character n of the text is shifted by character n of this
    ''' key, so the key's length limits how long a text can be encrypted.
    ''' </summary>
    Public Const sKey As String = "PLACEHOLDERKEYPLACEHOLDERKEYXYZ"

    ''' <summary>
    ''' One connection object is shared by WriteEpp and ReadEPP; each sets ConnectionString just
    ''' before Open and disposes it afterwards.
    ''' </summary>
    Friend anconCommon As New OleDbConnection

    ' for user name or password stored in the EPPxxx.PWD file
    Public Function EncryptString(ByVal sText As String) As String
        ' The output is a random number from 0 to 383, then one integer per character, then
        ' another random number, all joined with "|", e.g. "17|259|190|302"; the two random ends
        ' are padding that DecryptString discards.
        sText = Trim(sText)
        Dim iCount As Integer
        Dim bUp As Boolean
        Dim sResult As String = Int(Rnd() * 384) & "|"
        For iCount = 1 To Len(sText)
            ' Odd positions add the key character and even positions subtract it, so two equal
            ' characters in a row give different numbers.
            If iCount Mod 2 = 0 Then
                'even Count
                bUp = False
            Else
                bUp = True
            End If
            sResult = sResult & RotateVal(Mid(sText, iCount, 1), Mid(sKey, iCount, 1), bUp) & "|"
        Next
        sResult = sResult & Int(Rnd() * 384)

        Return sResult

    End Function
    Public Function DecryptString(ByVal sText As String) As String
        Dim vParts() As String
        Dim iCount As Integer
        Dim bUp As Boolean
        Dim sResult As String = ""
        ' Split keeps the padding at both ends, and each remaining index iCount equals the
        ' original character position, so parity and key character match what EncryptString used
        ' there.
        vParts = Split(sText, "|")
        ' loop all but first and last element
        For iCount = LBound(vParts) + 1 To UBound(vParts) - 1
            If iCount Mod 2 = 0 Then
                'even Count
                bUp = False
            Else
                bUp = True
            End If

            sResult = sResult & UnRotateVal(vParts(iCount), Mid(sKey, iCount, 1), bUp)
        Next
        Return sResult

    End Function

    ''' <summary>
    ''' Example: "A" (65) with a key character "B" (66) gives 128+65+66=259 going up and
    ''' 128+65-66=127 going down.
    ''' </summary>
    Public Function RotateVal(ByVal sChar As String, ByVal sKeyChar As String, ByVal bUp As Boolean) As Integer
        Dim iDirection As Integer
        If bUp = False Then
            iDirection = -1
        Else
            iDirection = 1
        End If
        Return 128 + Asc(sChar) + iDirection * Asc(sKeyChar)

    End Function

    Public Function UnRotateVal(ByVal sText As String, ByVal sKeyChar As String, ByVal bUp As Boolean) As String
        ' This reverses RotateVal by subtracting 128 and then applying the opposite direction, so
        ' 259 going up gives 259-128-66=65, back to "A".
        Dim iVal As String = Int(sText) - 128
        Dim iDirection As Integer
        If bUp = True Then
            iDirection = -1
        Else
            iDirection = 1
        End If

        Return Chr(Int(iVal) + iDirection * Asc(sKeyChar))
    End Function

    ''' <summary>
    ''' sUser and sPass are ByRef and come back encrypted, so after the call the caller's variables
    ''' no longer hold plain text.
    ''' </summary>
    Public Sub WriteEpp(ByVal sCoCode As String, ByRef sUser As String, ByRef sPass As String, Optional ByVal sPath As String = "")
        Dim aCmd As New OleDbCommand

        Dim sNPath As String ' path to folder to create EPPXXX.PWD
        Dim sLines() As String

        Dim DaC As New OleDbDataAdapter
        Dim Ds As New DataSet
        Dim KeyRow As DataRow
        Dim sPwd As String
        Dim svrCommon As String

        If sPath = "" Then
            sNPath = System.Windows.Forms.Application.StartupPath
        Else
            sNPath = sPath
        End If

        'get store password in common if exists
        sUser = EncryptString(sUser)
        sPass = EncryptString(sPass)

        ' bServer=True asks GetUNCName for only the server (or the CDBSERVER value), which becomes
        ' the common database Location; an empty result skips the database and only the file is
        ' written.
        svrCommon = GetUNCName(sNPath, True)

        If svrCommon <> "" AndAlso sCoCode <> "" Then
            anconCommon.ConnectionString = "Provider=PervasiveOLEDB;Data Source=GLOBALCOMMON;Location=" & svrCommon & ";User ID=" & My.Settings.CommonDBUser & ";Password=" & My.Settings.CommonDBPassword

            anconCommon.Open()
            If anconCommon.State = ConnectionState.Open Then
                'Company sql for User and Pass
                DaC.SelectCommand = anconCommon.CreateCommand
                DaC.SelectCommand.CommandText = "Select PUser, PPass from Companies where CoCode=?"
                DaC.SelectCommand.Parameters.AddWithValue("@CoCode", sCoCode)
                DaC.UpdateCommand = anconCommon.CreateCommand()
                DaC.UpdateCommand.CommandText = "Update Companies Set PUser=?, PPass=? where CoCode=?"
                DaC.UpdateCommand.Parameters.Add("@PUser", OleDbType.Char, 50, "PUser")
                DaC.UpdateCommand.Parameters.Add("@PPass", OleDbType.Char, 50, "PPass")
                DaC.UpdateCommand.Parameters.AddWithValue("@CoCode", sCoCode)

                DaC.Fill(Ds, "Companies")
                ' Only a single matching company row is updated; zero or several matches leave the
                ' database untouched while the file is still written.
                If Ds.Tables("Companies").Rows.Count = 1 Then
                    KeyRow = Ds.Tables("Companies").Rows(0)
                    KeyRow("PUser") = sUser
                    KeyRow("PPass") = sPass
                    ' The update binds PUser and PPass to the row's edited columns and fixes
                    ' CoCode from sCoCode.
                    DaC.Update(Ds, "Companies")


                End If
                Ds.Dispose()
                DaC.Dispose()
            End If
            anconCommon.Dispose()
        End If

        'save to file
        sNPath = sNPath & "\EPP" & sCoCode & ".PWD"

        'set up line array to write
        sPwd = sUser & "*!*" & sPass
        ' Encrypted strings hold only numbers joined by "|", so "*!*" cannot occur inside them and
        ' Split yields exactly two lines: user, then password.
        sLines = Split(sPwd, "*!*")

        ' EPP<CoCode>.PWD is created or overwritten in the chosen folder.
        File.WriteAllLines(sNPath, sLines)

    End Sub
    ''' <summary>
    ''' Returns "DB" when the database row holds credentials other than those in My.Settings, "PWD"
    ''' when the file does, else "NONE"; the database is checked before the file.
    ''' </summary>
    Public Function ReadEPP(ByVal sCoCode As String, ByRef sUser As String, ByRef sPass As String, Optional ByVal sPath As String = "") As String
        Dim aCmd As New OleDbCommand

        Dim sNPath As String ' path to folder to create EPPXXX.PWD
        Dim sFile(0 To 1) As String
        Dim sPwd As String
        Dim sResult As String

        Dim drComm As OleDbDataReader
        Dim svrCommon As String

        sResult = "NONE"
        If sPath = "" Then
            sNPath = System.Windows.Forms.Application.StartupPath
        Else
            sNPath = sPath
        End If

        'get store password in common if exists
        svrCommon = GetUNCName(sNPath, True)

        ' With no server name the function returns "NONE" and leaves sUser and sPass as passed in.
        If Not svrCommon = "" Then
            If Not sCoCode = "" Then
                anconCommon.ConnectionString = "Provider=PervasiveOLEDB;Data Source=GLOBALCOMMON;Location=" & svrCommon & ";User ID=" & My.Settings.CommonDBUser & ";Password=" & My.Settings.CommonDBPassword

                anconCommon.Open()
                If anconCommon.State = ConnectionState.Open Then
                    'Company sql for User and Pass
                    Dim aComm As OleDbCommand = anconCommon.CreateCommand
                    aComm.CommandText = "Select PUser, PPass from Companies where CoCode=?"
                    aComm.Parameters.AddWithValue("@CoCode", sCoCode)

                    drComm = aComm.ExecuteReader()
                    If drComm.Read() Then
                        sUser = DecryptString(drComm("PUser"))
                        sPass = DecryptString(drComm("PPass"))
                        drComm.Close()
                        anconCommon.Dispose()
                        ' A row matching the defaults does not end the check; control falls
                        ' through to the file test.
                        If sUser <> My.Settings.CommonDBUser Or sPass <> My.Settings.CommonDBPassword Then
                            Return "DB"
                        End If
                    End If
                End If
                anconCommon.Dispose()
            End If
            ' A missing file counts as holding the default credentials, so the result stays
            ' "NONE".
            If Dir(sNPath & "\EPP" & sCoCode & ".PWD") = "" Then
                sUser = My.Settings.CommonDBUser
                sPass = My.Settings.CommonDBPassword
            Else
                'read from file
                sFile = File.ReadAllLines(sNPath & "\EPP" & sCoCode & ".PWD")
                sUser = DecryptString(sFile(0))
                sPass = DecryptString(sFile(1))
                If sUser <> My.Settings.CommonDBUser Or sPass <> My.Settings.CommonDBPassword Then
                    Return "PWD"
                End If

            End If
        End If


        Return sResult
    End Function
    ''' <summary>
    ''' With bServer and CDBSERVER set, that variable is returned; a path without ":" is taken as
    ''' UNC and gives its first segment (bServer) or itself; a drive-letter path gives the mapped
    ''' server or remote path for network drives, "" if the lookup fails, and the machine name
    ''' otherwise.
    ''' </summary>
    Public Function GetUNCName(ByVal sPath As String, Optional ByVal bServer As Boolean = False) As String
        Dim sServer As String

        Dim sDrive As String
        Dim stemp As String

        Dim lLen As Long
        Dim sRes As String
        Dim sNPath As String
        Dim vParts(0 To 0) As String

        Dim aDI As IO.DriveInfo
        If bServer = True AndAlso Not Environ("CDBSERVER") = "" Then
            'use Environ of CDBServer
            vParts(0) = Environ("CDBSERVER")
            sServer = vParts(0)
        ElseIf InStr(1, sPath, ":", vbBinaryCompare) = 0 Then
            'already UNC
            If bServer = True Then
                ' "\\srv\share\app" becomes "srv\share\app", and its first segment "srv" is
                ' returned.
                sPath = Mid(sPath, 3)

                vParts = Split(sPath, "\")
                sServer = vParts(0)
            Else
                sServer = sPath
            End If
        Else
            'strip off file part and replace drive lettter with ipaddress
            sDrive = Space$(250)
            lLen = 255

            ' The first two characters are taken as the drive, e.g. "Z:", and the rest is kept in
            ' sNPath for rebuilding the full remote path.
            stemp = Left$(sPath, 2)
            sNPath = Mid(sPath, 3)
            aDI = New IO.DriveInfo(stemp)
            If aDI.DriveType = IO.DriveType.Network Then
                ' sDrive is a blank-padded buffer for the API to fill with the remote name, such
                ' as "\\srv\share".
                If WNetGetConnection32(stemp, sDrive, lLen) = 0 Then
                    'strip trailing 
                    If bServer = True Then
                        ' A remote name with no further "\" is returned without its leading two
                        ' characters; otherwise the part before the next "\" is the server.
                        If InStr(2, Trim(sDrive), "\") = 0 Then
                            vParts(0) = Mid(Trim(sDrive), 3)
                            'store down slash values
                            sServer = vParts(0)
                        Else

                            sPath = Mid(Trim(sDrive), 3)

                            vParts = Split(sPath, "\")
                            'store down slash values
                            sServer = vParts(0)
                        End If
                    Else

                        ' Without bServer the full path is rebuilt: with "Z:" mapped to
                        ' "\\srv\share", "Z:\apps\x" gives "\\srv\share\apps\x" after the last
                        ' character of the trimmed buffer is dropped.
                        sDrive = Trim(sDrive)
                        sDrive = Left$(sDrive, Len(sDrive) - 1)
                        vParts(0) = Trim(sDrive) & sNPath
                        sServer = vParts(0)

                    End If
                Else
                    ' A failed lookup yields "", which WriteEpp and ReadEPP treat as having no
                    ' common server.
                    vParts(0) = ""
                    sServer = vParts(0)
                End If
            Else
                ' Local drives resolve to this machine's name.
                vParts(0) = System.Environment.MachineName
                sServer = vParts(0)
            End If


        End If



        Return sServer
    End Function
End Module
