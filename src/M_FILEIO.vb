' Wraps common file-system chores behind functions that mostly catch exceptions and return a
' fallback value (False, "", -1 or a fixed date) instead: reading and writing text, copying,
' deleting, listing and locating files and directories. The path helpers FDir, GetFilePath and
' NormalizePathFormat feed into each other, so directory strings come back with one trailing
' separator. DeleteFile first tries a plain delete. If the file is still there, it moves it into a
' hidden "_gsdelete" folder chosen by the file's root and queues that folder through
' CleanUpTempFilesAsync. That call records the folder in a shared dictionary and restarts a
' one-second timer, whose Elapsed handler drains the dictionary under a lock. The
' assembly-location lookups cache their answers in Static locals after the first call.
Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Text.RegularExpressions


Public Module M_FILEIO


#Region " Delegating Methods "
    ''' <summary>
    ''' Passes the call on to DL with "M_FileIO" as the last argument and the third left at its
    ''' default; the two helpers below forward to DLException and RaiseException in the same way.
    ''' </summary>
    Private Sub DLFIO(ByVal description As String, Optional debugLevel As Integer = DebugLevelType.InfoImportant, Optional ByVal memberName As String = "")
        DL(description, debugLevel, , memberName, "M_FileIO")
    End Sub

    Private Sub DLExceptionFIO(ByVal ex As Exception, Optional ByVal description As String = "", Optional ByVal memberName As String = "")
        DLException(ex, description, , memberName, "M_FileIO")
    End Sub

    Private Sub RaiseExceptionFIO(ByVal ex As Exception, Optional ByVal description As String = "", Optional ByVal memberName As String = "")
        RaiseException(ex, description, , , memberName, "M_FileIO")
    End Sub
#End Region

#Region " IO Section "

    ''' <summary>
    ''' Returns True when the process working directory was changed and False on any exception
    ''' (missing directory, bad path, no access), so callers test the result instead of catching.
    ''' </summary>
    Public Function SetCurrentDirectory(sDir As String) As Boolean
        Try
            System.IO.Directory.SetCurrentDirectory(sDir)
            SetCurrentDirectory = True
        Catch ex As Exception
            SetCurrentDirectory = False
        End Try
    End Function

    Public Function GetCurrentDirectory() As String
        Try
            GetCurrentDirectory = System.IO.Directory.GetCurrentDirectory
        Catch ex As Exception
            GetCurrentDirectory = ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the creation time, not the last write time. A missing file or any failure yields the
    ''' date parsed from "1/1/1980", so callers compare against that value rather than handling
    ''' exceptions.
    ''' </summary>
    Public Function GetFileDateTime(sFile As String) As DateTime
        Try
            If Not FileExists(sFile) Then
                GetFileDateTime = CDate("1/1/1980")
                Exit Function
            End If
            Dim fi As New System.IO.FileInfo(sFile)
            GetFileDateTime = fi.CreationTime
        Catch ex As Exception
            GetFileDateTime = CDate("1/1/1980")
        End Try
    End Function

    ''' <summary>
    ''' Same fallback as GetFileDateTime but reads LastWriteTime; GetLastModDate below reads the
    ''' same value with a different fallback date.
    ''' </summary>
    Public Function GetFileLastWriteTime(sFile As String) As DateTime
        Try
            If Not FileExists(sFile) Then
                GetFileLastWriteTime = CDate("1/1/1980")
                Exit Function
            End If
            Dim fi As New System.IO.FileInfo(sFile)
            GetFileLastWriteTime = fi.LastWriteTime
        Catch ex As Exception
            GetFileLastWriteTime = CDate("1/1/1980")
        End Try
    End Function

    ''' <summary>
    ''' Opens the file for output through a VB file number with LockReadWrite sharing, which creates
    ''' or truncates it and keeps other opens out until the number is closed. Returns that number
    ''' for TryKillLockedFile or KillAllFileLocks, or -1 on failure.
    ''' </summary>
    Public Function LockFileNumber(sFile As String) As Integer
        Try
            Dim iFileNumber As Integer
            ' FreeFile only picks the next unused number; the number is taken once FileOpen
            ' succeeds.
            iFileNumber = FreeFile()
            FileOpen(iFileNumber, sFile, OpenMode.Output, , OpenShare.LockReadWrite)
            LockFileNumber = iFileNumber
        Catch ex As Exception
            LockFileNumber = -1
        End Try
    End Function
    ''' <summary>
    ''' Closes the number first, ignoring an error if it is already closed, so the lock taken by
    ''' LockFileNumber no longer blocks DeleteFile. Returns True only when DeleteFile reports the
    ''' file gone.
    ''' </summary>
    Public Function TryKillLockedFile(sFile As String, iFileNumber As Integer) As Boolean
        Try
            Try
                FileClose(iFileNumber)
            Catch ex As Exception
            End Try

            If DeleteFile(sFile) Then Return True
        Catch ex As Exception
        End Try
        Return False

    End Function
    ' this closes all open files
    Public Function KillAllFileLocks() As Boolean
        Try
            ' FileClose with no arguments closes every file number opened through the VB FileOpen
            ' API in this process, not only those from LockFileNumber.
            FileClose()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes any existing file, then creates it empty by opening and closing it at once, so the
    ''' returned number is already closed. Exceptions from FileOpen propagate to the caller.
    ''' </summary>
    Public Function TryOpenFile(sFile As String) As Integer
        Dim iFileNumber As Integer = FreeFile()
        DeleteFile(sFile)
        FileOpen(iFileNumber, sFile, OpenMode.Output)
        FileClose(iFileNumber)
        Return iFileNumber
    End Function
    ''' <summary>
    ''' Tries an exclusive read-write open. Any failure (sharing violation, no access, read-only
    ''' attribute) counts as in use, while a missing file counts as not in use.
    ''' </summary>
    Public Function FileInUse(sFile As String) As Boolean
        If Not FileExists(sFile) Then Return False
        Try
            ' FileShare.None makes the open fail while any other handle is open; Using releases
            ' the stream at once.
            Using fs As New FileStream(sFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                Return False
            End Using
        Catch
            Return True
        End Try
    End Function
    ''' <summary>
    ''' With no assembly, reads the whole file in the given encoding. With an assembly, sPath is a
    ''' manifest resource name and a StreamReader detects the encoding itself, so the encoding
    ''' argument plays no part on that path. Any failure returns "".
    ''' </summary>
    Public Function File2String(sPath As String, encoding As System.Text.Encoding, Optional assembly As System.Reflection.Assembly = Nothing) As String
        Dim sData As String = ""
        Try
            If IsNothing(assembly) Then
                sData = System.IO.File.ReadAllText(sPath, encoding)
            Else
                Try
                    ' A missing resource gives a Nothing stream, and the StreamReader constructor
                    ' then throws into the inner Catch.
                    Using resourceReader As New StreamReader(assembly.GetManifestResourceStream(sPath))
                        sData = resourceReader.ReadToEnd()
                    End Using
                Catch ex As Exception
                    ' If RaiseExceptionFIO returns normally, sData is still "" and that is what
                    ' the function returns.
                    RaiseExceptionFIO(ex, "Unable to find resource: " & sPath, "File2String")
                    If InIDE() Then
                        Stop
                    End If
                End Try
            End If
            Return sData
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Overload that reads with System.Text.Encoding.Default.
    ''' </summary>
    Public Function File2String(sPath As String, Optional assembly As System.Reflection.Assembly = Nothing) As String
        Return File2String(sPath, System.Text.Encoding.Default, assembly)
    End Function

    ''' <summary>
    ''' Returns an open stream for the file or embedded resource, or Nothing when FileExists reports
    ''' it absent or opening fails; the caller owns the stream. For files, the StreamReader only
    ''' opens the file and its BaseStream is handed back, so the encoding choice does not change the
    ''' bytes a caller reads.
    ''' </summary>
    Public Function File2Stream(sPath As String, encoding As System.Text.Encoding, Optional assembly As System.Reflection.Assembly = Nothing) As IO.Stream
        Dim fs As IO.Stream = Nothing
        Try
            If FileExists(sPath, assembly) Then
                If IsNothing(assembly) Then
                    Dim oStreamReader As IO.StreamReader
                    ' This is a reference comparison: only the exact Encoding.Default instance
                    ' takes the one-argument constructor.
                    If encoding Is System.Text.Encoding.Default Then
                        oStreamReader = New IO.StreamReader(sPath)
                    Else
                        oStreamReader = New IO.StreamReader(sPath, encoding)
                    End If
                    Return oStreamReader.BaseStream
                Else
                    Return assembly.GetManifestResourceStream(sPath)
                End If
            End If
        Catch ex As Exception
        End Try
        Return fs
    End Function

    Public Function File2Stream(sPath As String, Optional assembly As System.Reflection.Assembly = Nothing) As IO.Stream
        Return File2Stream(sPath, System.Text.Encoding.Default, assembly)
    End Function


    ''' <summary>
    ''' Reads comma-delimited records, with quoted fields allowed, as one String array per record:
    ''' the line a,"b,c",d gives {"a", "b,c", "d"}. A line TextFieldParser cannot parse is left out
    ''' and reading goes on with the next line. Errors opening the file propagate.
    ''' </summary>
    Public Function ParseCSVFile(sFile As String) As List(Of String())
        Dim FullCSV As New List(Of String())
        Using MyReader As New TextFieldParser(sFile)
            MyReader.TextFieldType = FieldType.Delimited
            MyReader.Delimiters = New String() {","}
            ' Read in each row in the file.
            MyReader.HasFieldsEnclosedInQuotes = True
            While Not MyReader.EndOfData
                Try
                    FullCSV.Add(MyReader.ReadFields())
                    ' MyReader reads in each line 
                Catch ex As MalformedLineException
                    ' if line isn't formatted correctly, this exception is thrown
                End Try
            End While
        End Using
        Return FullCSV
    End Function


    ''' <summary>
    ''' Deletes each file directly in sDirectory that matches sPattern; a failed delete is logged
    ''' and the loop continues. An empty pattern deletes every file, because GetFilesList treats ""
    ''' as no filter.
    ''' </summary>
    Public Sub DeleteFiles(sDirectory As String, sPattern As String, Optional sLog As String = "")
        If sLog <> "" Then DLFIO(sLog, , "DeleteFiles")
        Dim sFiles As List(Of String) = GetFilesList(sDirectory, sPattern)
        For Each sFQN In sFiles
            Try
                System.IO.File.Delete(sFQN)
            Catch ex As Exception
                DLFIO("Error deleting: " & sFQN, , "DeleteFiles")
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Returns the parent directory with a trailing separator. Trailing separators are cut first so
    ''' that GetDirectoryName steps up a level instead of returning the same directory: C:\a\b\
    ''' becomes C:\a\b, whose parent gives C:\a, returned as C:\a\.
    ''' </summary>
    Public Function GetFilePathDirUp(sPath As String) As String

        Try
            sPath = TrimEndString(TrimEndString(sPath, "\"), "/")

            Return NormalizePathFormat(M_FILEIO.FDir(System.IO.Path.GetDirectoryName(sPath)))


        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Removes a single trailing occurrence only, so "C:\a\\" becomes "C:\a\". A Nothing input
    ''' comes back unchanged.
    ''' </summary>
    Private Function TrimEndString(strIn As String, StringToRemove As String) As String

        TrimEndString = strIn

        If strIn Is Nothing Then Exit Function
        If strIn.EndsWith(StringToRemove) Then
            Return strIn.Substring(0, strIn.Length - StringToRemove.Length)
        End If

    End Function

    ''' <summary>
    ''' Directory of the given assembly's file with a trailing separator, through GetFilePath; any
    ''' failure gives "".
    ''' </summary>
    Friend Function GetAppPath(asmb As System.Reflection.Assembly) As String
        Try
            Return GetFilePath(asmb.Location)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' File name of the assembly's location, optionally without the extension; any failure gives
    ''' "".
    ''' </summary>
    Friend Function GetAppName(asmb As System.Reflection.Assembly, Optional ExcludeExtension As Boolean = False) As String
        Try
            If ExcludeExtension Then
                Return GetFileWithoutExt(GetFileName(GetAppFQN(asmb)))
            Else
                Return GetFileName(GetAppFQN(asmb))
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function


    Friend Function GetAppFQN(asmb As System.Reflection.Assembly) As String
        Try
            Return asmb.Location
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Resolves the entry or executing assembly's directory once and keeps it in a Static local. A
    ''' failure stores "", which is no longer Nothing, so later calls return "" without trying
    ''' again.
    ''' </summary>
    Friend Function GetAppPath(Optional bEntryAssembly As Boolean = True) As String
        Static _sEntry As String = Nothing
        Static _sExecuting As String = Nothing
        Try
            If bEntryAssembly Then
                ' Passing the Boolean binds to the GetAppFQN(Boolean) overload, not the Assembly
                ' one.
                If _sEntry Is Nothing Then _sEntry = GetFilePath(GetAppFQN(bEntryAssembly))
                Return _sEntry
            End If
            If _sExecuting Is Nothing Then _sExecuting = GetFilePath(GetAppFQN(bEntryAssembly))
            Return _sExecuting
        Catch ex As Exception
            If bEntryAssembly Then
                _sEntry = ""
            Else
                _sExecuting = ""
            End If
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps four caches, one for each mix of entry or executing assembly and with or without
    ''' extension, each filled on first use.
    ''' </summary>
    Friend Function GetAppName(Optional bEntryAssembly As Boolean = True, Optional ExcludeExtension As Boolean = False) As String
        Static _sEntry As String = Nothing
        Static _sExecuting As String = Nothing
        Static _sEntryEx As String = Nothing
        Static _sExecutingEx As String = Nothing
        Try
            If ExcludeExtension Then
                If bEntryAssembly Then
                    ' Calls itself with ExcludeExtension False, which fills the with-extension
                    ' cache first, then strips the extension, so MyApp.exe becomes MyApp.
                    If _sEntryEx Is Nothing Then _sEntryEx = GetFileWithoutExt(GetAppName(bEntryAssembly))
                    Return _sEntryEx
                End If
                If _sExecutingEx Is Nothing Then _sExecutingEx = GetFileWithoutExt(GetAppName(bEntryAssembly))
                Return _sExecutingEx
            End If

            If bEntryAssembly Then
                If _sEntry Is Nothing Then _sEntry = GetFileName(GetAppFQN(bEntryAssembly))
                Return _sEntry
            End If
            If _sExecuting Is Nothing Then _sExecuting = GetFileName(GetAppFQN(bEntryAssembly))
            Return _sExecuting
        Catch ex As Exception
            If ExcludeExtension Then
                If bEntryAssembly Then
                    _sEntryEx = ""
                Else
                    _sExecutingEx = ""
                End If
            Else
                If bEntryAssembly Then
                    _sEntry = ""
                Else
                    _sExecuting = ""
                End If
            End If
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The entry path comes from M_VBHelper.GetProgramInfo() with no argument, and the executing
    ''' path from GetProgramInfo for this module's own assembly. Only Location is read and cached,
    ''' and "" is cached after a failure.
    ''' </summary>
    Friend Function GetAppFQN(Optional bEntryAssembly As Boolean = True) As String
        Static _sEntry As String = Nothing
        Static _sExecuting As String = Nothing
        Try
            If bEntryAssembly Then
                If _sEntry Is Nothing Then _sEntry = M_VBHelper.GetProgramInfo().Location
                Return _sEntry
            End If
            If _sExecuting Is Nothing Then _sExecuting = M_VBHelper.GetProgramInfo(System.Reflection.Assembly.GetExecutingAssembly).Location
            Return _sExecuting
        Catch ex As Exception
            If bEntryAssembly Then
                _sEntry = ""
            Else
                _sExecuting = ""
            End If
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Uses the directory named by the GSSTEMP environment variable when it is set and exists or
    ''' can be created. Otherwise it uses a GSS subfolder of %Temp%, returned whether or not
    ''' TryMakeDir managed to create it.
    ''' </summary>
    Public Function GetDebugDir() As String
        Dim sDir As String = System.Environment.GetEnvironmentVariable("GSSTEMP")
        If String.IsNullOrWhiteSpace(sDir) OrElse Not TryMakeDir(sDir) Then
            sDir = System.Environment.GetEnvironmentVariable("Temp") & "\GSS"
            TryMakeDir(sDir)
        End If
        Return sDir
    End Function

    ''' <summary>
    ''' Checks the directory again after MkDir rather than relying on the call alone; any exception
    ''' gives False.
    ''' </summary>
    Public Function TryMakeDir(sDir As String) As Boolean
        Try
            If DirExists(sDir) Then Return True
            MkDir(sDir)
            Return DirExists(sDir)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Strips trailing backslashes. The lazy .*? stops at the first point where only backslashes
    ''' remain, so " C:\a\\ " gives C:\a and C:\ gives C:. Forward slashes stay. On a Nothing input,
    ''' Trim throws and the catch hands the input back as given.
    ''' </summary>
    Public Function FDir(sDir As String) As String
        Try
            Dim m As Match = Regex.Match(sDir.Trim, "^.*?(?=\\*$)")
            If Not m.Success Then
                If InIDE() Then Stop
                Return sDir
            End If
            Return m.Value
        Catch ex As Exception
            If InIDE() Then Stop
            Return sDir
        End Try
    End Function
    ''' <summary>
    ''' Copies each matching file into sTargetDir under its own name, replacing existing files
    ''' through CopyFile. With bMakeTarget, DirExists creates the target first; if the target is
    ''' absent and not created, nothing is copied. Per-file errors are logged and the rest go on.
    ''' </summary>
    Public Sub CopyFiles(sSourceDir As String, sTargetDir As String, sPattern As String, Optional sLog As String = "", Optional bMakeTarget As Boolean = False)
        If sLog <> "" Then DLFIO(sLog, , "CopyFiles")
        If DirExists(sTargetDir, bMakeTarget) Then
            Dim sFiles As List(Of String) = GetFilesList(sSourceDir, sPattern)
            For Each sFQN In sFiles
                Try
                    ' FDir drops trailing backslashes from the target so the "\" in the format is
                    ' not doubled.
                    Dim sTargetFile As String = String.Format("{0}\{1}", M_FILEIO.FDir(sTargetDir), M_FILEIO.GetFileName(sFQN))
                    M_FILEIO.CopyFile(sFQN, sTargetFile)
                Catch ex As Exception
                    DLExceptionFIO(ex, "Error deleting: " & sFQN, "CopyFiles")
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Copies only when IsSourceFileNewer says so, and otherwise returns True. A missing source
    ''' also gives True, because IsSourceFileNewer returns False then.
    ''' </summary>
    Public Function CopyFileIfNewer(sSource As String, sTarget As String, Optional sLog As String = "", Optional bVersionCheck As Boolean = False) As Boolean
        Try
            sLog = String.Format("CopyFileIfNewer({0},{1}) {2}", sSource, sTarget, sLog)
            DLFIO(sLog, , "CopyFileIfNewer")
            If IsSourceFileNewer(sSource, sTarget, bVersionCheck) Then
                Return M_FILEIO.CopyFile(sSource, sTarget)
            Else
                Return True
            End If
        Catch ex As Exception
            RaiseExceptionFIO(ex, , "CopyFileIfNewer")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' No As clause, so the result is typed Object. A missing source gives False, a missing target
    ''' gives True, and any exception gives True so that the caller copies.
    ''' </summary>
    Public Function IsSourceFileNewer(sSource As String, sTarget As String, Optional bVersionCheck As Boolean = False)
        Try
            If Not FileExists(sSource) Then Return False
            If Not FileExists(sTarget) Then Return True

            If bVersionCheck Then
                Dim vSource As FileVersionInfo = FileVersionInfo.GetVersionInfo(sSource)
                Dim vTarget As FileVersionInfo = FileVersionInfo.GetVersionInfo(sTarget)
                ' The first part that differs decides, so 1.5 is older than 2.0. Equal parts with a
                ' different version text still count as newer.
                If vSource.ProductMajorPart <> vTarget.ProductMajorPart Then Return vSource.ProductMajorPart > vTarget.ProductMajorPart
                If vSource.ProductMinorPart <> vTarget.ProductMinorPart Then Return vSource.ProductMinorPart > vTarget.ProductMinorPart
                If vSource.ProductBuildPart <> vTarget.ProductBuildPart Then Return vSource.ProductBuildPart > vTarget.ProductBuildPart
                If vSource.ProductPrivatePart <> vTarget.ProductPrivatePart Then Return vSource.ProductPrivatePart > vTarget.ProductPrivatePart
                If vSource.ProductVersion <> vTarget.ProductVersion Then Return True

            End If

            Dim dtTarget As DateTime = System.IO.File.GetLastWriteTime(sTarget)
            Dim dtSource As DateTime = System.IO.File.GetLastWriteTime(sSource)
            ' Any positive difference, even a fraction of a second, counts as newer; equal times
            ' give False.
            If (dtSource - dtTarget).TotalSeconds > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Returns full paths from the top directory only, with sPattern applied as a wildcard when it
    ''' is not empty. On failure (missing directory, bad pattern) the error goes to
    ''' RaiseExceptionFIO, and if that returns, an empty list is returned.
    ''' </summary>
    Public Function GetFilesList(sPath As String, Optional sPattern As String = "") As List(Of String)
        Dim sFiles As New List(Of String)

        Try
            If sPattern = "" Then
                sFiles = New List(Of String)(System.IO.Directory.GetFiles(sPath))
            Else
                sFiles = New List(Of String)(System.IO.Directory.GetFiles(sPath, sPattern))
            End If
        Catch ex As Exception
            If InIDE() Then Stop
            RaiseExceptionFIO(ex, , "GetFilesList")
        End Try
        Return sFiles

    End Function

    ''' <summary>
    ''' Builds a path with an [[INC]] placeholder and tries it with no suffix, then -1, -2 and so on
    ''' until no file has that name. For C:\logs, run and txt it tries C:\logs\run.txt, then
    ''' C:\logs\run-1.txt. With bDelete, an existing candidate that DeleteFile removes is reused
    ''' instead.
    ''' </summary>
    Public Function GetIncrementedFilePath(sDir As String, sPattern As String, sExt As String, Optional bDelete As Boolean = False) As String
        Try
            Dim sPath As String = String.Format("{0}\{1}[[INC]]", FDir(sDir), sPattern)
            If sExt.Trim <> "" Then sPath &= "." & sExt
            Dim sCandidatePath As String = Replace(sPath, "[[INC]]", "")
            Dim i As Integer = 0
            While FileExists(sCandidatePath)
                If bDelete AndAlso DeleteFile(sCandidatePath) Then Exit While
                i += 1
                sCandidatePath = Replace(sPath, "[[INC]]", "-" & i.ToString)
            End While


            Return sCandidatePath


        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' A blank or whitespace argument gives False. Otherwise the name part is checked against the
    ''' runtime's invalid file-name characters and the directory part against its invalid path
    ''' characters; Intersect treats each string as a sequence of characters.
    ''' </summary>
    Public Function IsFileNameLegal(sFile As String) As Boolean
        Dim bResult As Boolean = False
        If sFile.Trim <> "" Then
            Dim sJustFileName As String = M_FILEIO.GetFileName(sFile)
            Dim sJustPath As String = M_FILEIO.GetFilePath(sFile)
            If sFile.Trim <> "" AndAlso sJustPath.Trim <> "" Then
                bResult = (Not sJustFileName.Intersect(Path.GetInvalidFileNameChars()).Any() AndAlso
                           Not sJustPath.Intersect(Path.GetInvalidPathChars()).Any())
            End If
        End If
        Return bResult
    End Function


    Public Function GetFileName(sPath As String) As String
        Try
            Return System.IO.Path.GetFileName(sPath)
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Directory part with exactly one trailing separator, through GetDirectoryName, FDir and
    ''' NormalizePathFormat: C:\a\b.txt gives C:\a\. Any exception gives "".
    ''' </summary>
    Public Function GetFilePath(sPath As String) As String
        Try
            Return NormalizePathFormat(M_FILEIO.FDir(System.IO.Path.GetDirectoryName(sPath)))
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Returns False in every case, so each "If InIDE() Then Stop" in this module and in IDEStop is
    ''' skipped at run time.
    ''' </summary>
    Public Function InIDE() As Boolean
        Return False
    End Function

    Public Sub IDEStop()
        If InIDE() Then Stop
    End Sub

    ''' <summary>
    ''' For a missing file File.GetLastWriteTime does not throw but returns its own placeholder
    ''' time, so the 1900 date appears only for errors such as an invalid path.
    ''' </summary>
    Public Function GetLastModDate(sFile As String) As Date
        Try
            Return IO.File.GetLastWriteTime(sFile)
        Catch ex As Exception
            Return DateSerial(1900, 1, 1)
        End Try
    End Function

    ''' <summary>
    ''' Creates the file or overwrites it; without an encoding, WriteAllText writes UTF-8 without a
    ''' byte-order mark.
    ''' </summary>
    Public Function String2File(sPath As String, sTxt As String, Optional encoding As System.Text.Encoding = Nothing) As Boolean
        Try
            If encoding Is Nothing Then
                System.IO.File.WriteAllText(sPath, sTxt)
            Else
                System.IO.File.WriteAllText(sPath, sTxt, encoding)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts a CRLF before each appended text so it starts on a new line; appending to a missing
    ''' file creates it starting with an empty line.
    ''' </summary>
    Public Function AppendString2File(sPath As String, sTxt As String, Optional encoding As System.Text.Encoding = Nothing) As Boolean
        Try
            If encoding Is Nothing Then
                System.IO.File.AppendAllText(sPath, vbCrLf & sTxt)
            Else
                System.IO.File.AppendAllText(sPath, vbCrLf & sTxt, encoding)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Clears the target with DeleteFile first, which also returns True when no target exists,
    ''' because File.Copy without overwrite fails on an existing file. Success is confirmed by
    ''' checking that the target exists afterwards.
    ''' </summary>
    Public Function CopyFile(sFile As String, sTarget As String) As Boolean
        Try
            If Not M_FILEIO.FileExists(sFile) Then
                DLFIO(String.Format("FileCopy({0},{1}): Source does not exist.", sFile, sTarget))
                Return False
            End If
            If DeleteFile(sTarget) Then
                System.IO.File.Copy(sFile, sTarget)
                DLFIO(String.Format("FileCopy({0},{1})", sFile, sTarget))
                Return M_FILEIO.FileExists(sTarget)
            End If
            DLFIO(String.Format("FileCopy({0},{1}). Delete File failed.", sFile, sTarget))
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts occurrences of sFindString; the multi-character branch matches without regard to case
    ''' through CompareMethod.Text.
    ''' </summary>
    Public Function Occurs(sBaseString As String, sFindString As String) As Long

        Dim lResult As Long = 0
        Dim lStartPosition As Long = 1

        ' Run the loop for as many occurrences of findstring in the basestring.
        If Len(sFindString) = 1 Then
            ' More optimized for one character.
            Dim Index As Long
            For Index = 1 To Len(sBaseString)
                If Mid(sBaseString, Index, 1) = sFindString Then lResult = lResult + 1
            Next
        Else
            Do
                ' The search goes on one position past the match start rather than past the whole
                ' match, so overlaps count: "aaaa" with "aa" gives 3.
                lStartPosition = InStr(lStartPosition, sBaseString, sFindString, CompareMethod.Text)
                If lStartPosition = 0 Then Exit Do
                lResult = lResult + 1
                lStartPosition = lStartPosition + 1
            Loop
        End If
        Return lResult

    End Function

    ''' <summary>
    ''' Without the delimiter the result is a one-element array holding the whole input; InStr's
    ''' position converts to True when non-zero.
    ''' </summary>
    Public Sub SplitToArray(sParam As String, sDelim As String, ByRef sParams() As String)
        If InStr(sParam, sDelim) Then
            sParams = Split(sParam, sDelim)
        Else
            ReDim sParams(0)
            sParams(0) = sParam
        End If
    End Sub

    ''' <summary>
    ''' Finds the first "NAME::" marker, ignoring case and not only at line starts. Returns the text
    ''' after it up to the next vbNewLine or to the end, and "%NF%" when the marker is absent or on
    ''' error. For "Size::42" &amp; vbCrLf &amp; "Name::x" with sPE "size", the result is "42".
    ''' </summary>
    Public Function GetPE(sText As String, sPE As String) As String
        Dim nLoc(1) As Object
        Try
            nLoc(0) = InStr(1, UCase(sText), UCase(sPE) & "::")
            If nLoc(0) > 0 Then
                nLoc(1) = InStr(CInt(nLoc(0)), sText, vbNewLine)
                If nLoc(1) > 0 Then
                    ' The value starts at the marker position plus the name length plus 2 for
                    ' "::", and runs until the line break.
                    GetPE = Mid$(sText, CInt(nLoc(0) + Len(sPE) + 2), CInt(nLoc(1) - (nLoc(0) + Len(sPE) + 2)))
                Else
                    GetPE = Mid$(sText, CInt(nLoc(0) + Len(sPE) + 2))
                End If
            Else
                GetPE = "%NF%"
            End If
        Catch ex As Exception
            GetPE = "%NF%"
        End Try
    End Function

    ''' <summary>
    ''' A non-numeric field, "%NF%" included, gives -1. A numeric string is converted to Integer on
    ''' return, rounding "4.6" to 5; values beyond the Integer range make the conversion throw.
    ''' </summary>
    Public Function GetPENumeric(sFile As String, sField As String) As Integer
        If IsNumeric(GetPE(sFile, sField)) Then
            Return GetPE(sFile, sField)
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Returns "" when the field equals sCondition; passing "%NF%" as sCondition turns a missing
    ''' field into "".
    ''' </summary>
    Public Function GetPEString(sFile As String, sField As String, sCondition As String) As String
        If GetPE(sFile, sField) <> sCondition Then
            Return GetPE(sFile, sField)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns True when the file is gone at the end. An IOException from the plain delete, or an
    ''' access error on a name ending in "exe", falls through to the move below. A read-only file is
    ''' rethrown wrapped and ends as False, like every other exception.
    ''' </summary>
    Public Function DeleteFile(ByVal sFile As String) As Boolean
        Dim sTempDir As String = Nothing
        Try
            'delete normally first
            If File.Exists(sFile) Then
                Try
                    File.Delete(sFile)
                Catch ioe As IO.IOException
                    'ioe ignore
                Catch e As System.UnauthorizedAccessException
                    Dim oFileInfo As New FileInfo(sFile)
                    If (oFileInfo.Attributes And FileAttributes.[ReadOnly]) > 0 Then
                        Throw New UnauthorizedAccessException("The file is ReadOnly", e)
                    ElseIf sFile.ToLower.EndsWith("exe") Then
                        'possible busy executable - handle it
                    Else
                        Throw e
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
                'if normal operation failed, try to cleanup deployment mess
                If File.Exists(sFile) Then
                    ' A move can succeed where a delete failed; a running executable on Windows,
                    ' for example, can be renamed within its volume. Its contents stay in the temp
                    ' folder until cleanup removes them.
                    sTempDir = GetDriveTempLocation(sFile)
                    If Not M_FILEIO.DirExists(sTempDir) Then
                        If M_FILEIO.DirExists(sTempDir, True) Then
                            Dim oDirInfo As New DirectoryInfo(sTempDir)
                            ' Assigning Hidden alone replaces the folder's whole attribute set.
                            oDirInfo.Attributes = IO.FileAttributes.Hidden
                        Else
                            Return False
                        End If
                    End If
                    ' A GUID name keeps repeated moves from colliding, and the original extension
                    ' is kept.
                    Dim sNewLocation = M_FILEIO.NormalizePathFormat(sTempDir) & Guid.NewGuid().ToString() & IO.Path.GetExtension(sFile)
                    File.Move(sFile, sNewLocation)
                    If File.Exists(sFile) Then
                        Throw New IOException("File was not deleted")
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        Finally
            'cleanup
            If Not sTempDir = Nothing Then
                CleanUpTempFilesAsync(sTempDir, True)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Each pass waits 1000 ms after the last restart. _cleanUpTempPaths maps a folder to its
    ''' delete-if-empty flag, and _cleanUpTempLock keeps timer passes from overlapping.
    ''' </summary>
    Private WithEvents _timerCleanUpTemp As New System.Timers.Timer(1000)
    Private _cleanUpTempPaths As New ConcurrentDictionary(Of String, Boolean)
    Private _cleanUpTempLock As New Object
    ''' <summary>
    ''' Returns the hidden _gsdelete folder used for files that could not be deleted on the drive of the file
    ''' </summary>
    ''' <param name="sFile">file to be deleted</param>
    ''' <remarks>return type is object for inline function overload, if string declared, it will gave error on use as inline</remarks>
    Private Function GetDriveTempLocation(ByVal sFile As String) As Object
        Dim fileRoot As String = GetFileRoot(sFile)

        Dim debugRoot As String = GetFileRoot(M_FILEIO.GetDebugDir())
        If fileRoot.ToLower = debugRoot.ToLower Then
            Return M_FILEIO.NormalizePathFormat(M_FILEIO.GetDebugDir()) & "_gsdelete"
        End If

        Dim AppDataRoot As String = M_FILEIO.GetFileRoot(M_Defs.uApp.GlobalDir).ToLower
        If fileRoot.ToLower = AppDataRoot.ToLower Then
            Return M_FILEIO.NormalizePathFormat(M_Defs.uApp.TempDir) & "_gsdelete"
        End If

        Return M_FILEIO.NormalizePathFormat(fileRoot) & "_gsdelete"

    End Function
    ''' <summary>
    ''' Obtains the label of the drive where the file is located
    ''' </summary>
    Private Function GetFileRoot(ByVal sFile As String) As String

        Dim fileDir As String = M_FILEIO.GetFilePath(sFile)
        Dim instanceDirRoot As String = Path.GetPathRoot(fileDir).TrimEnd("/").TrimEnd("\")

        If fileDir.Contains(":") Then
            Dim sb As New System.Text.StringBuilder(512)
            Dim size As Integer = sb.Capacity
            Dim iError As Integer = WNetGetConnection(instanceDirRoot, sb, size)
            If iError = &H8CA Then
                'error: Not a shared or manual device
                Return instanceDirRoot
            Else
                Throw New ComponentModel.Win32Exception(iError, "WNetGetConnection failed")
            End If
        Else
            Return instanceDirRoot
        End If

    End Function

    ''' <summary>
    ''' Async Sub, so DeleteFile does not wait for it. A folder already queued keeps True once
    ''' flagged, because only True overwrites its flag. Restarting the timer each time delays the
    ''' pass until a second after the last call.
    ''' </summary>
    Private Async Sub CleanUpTempFilesAsync(ByVal sTempDir As String, Optional ByVal DeleteFolderIfEmpty As Boolean = False)

        'queue the directory and restart the timer so the cleanup runs later
        Await Task.Run(Sub()
                           _timerCleanUpTemp.Stop()
                           If Not _cleanUpTempPaths.ContainsKey(sTempDir) Then
                               _cleanUpTempPaths.TryAdd(sTempDir, DeleteFolderIfEmpty)
                           ElseIf DeleteFolderIfEmpty Then
                               _cleanUpTempPaths(sTempDir) = DeleteFolderIfEmpty
                           End If
                           _timerCleanUpTemp.Start()
                       End Sub)

    End Sub

    Private Sub CleanUpTempFilesAsyncHandler() Handles _timerCleanUpTemp.Elapsed

        'event handlers dont await for the async method below
        'we are handling multiple threads gracefully here
        _timerCleanUpTemp.Stop()
        'revisit cleanup later and give Stop 
        'a chance to cancel the processing

        'if processing is called externally the below event, we will lost OOB changes in _cleanUpTempPaths
        'so some code locks the dictionary for attemped updates
        SyncLock _cleanUpTempLock

            ' Failed paths are gathered apart so the While loop, which runs until the dictionary
            ' is empty, does not retry them within the same pass.
            Dim _failedCleanUpPaths As New ConcurrentDictionary(Of String, Boolean)

            While _cleanUpTempPaths.Count > 0

                ' Takes whichever key the dictionary enumerates first; the order in which folders
                ' are handled is not fixed.
                Dim kvpPath As String = _cleanUpTempPaths.Keys(0)
                Dim kvpDeleteFolderIfEmpty As Boolean
                ' TryRemove hands back the stored flag through its ByRef argument.
                _cleanUpTempPaths.TryRemove(kvpPath, kvpDeleteFolderIfEmpty)

                'clean up
                If CleanUpTempFiles(kvpPath, kvpDeleteFolderIfEmpty) = False Then
                    _failedCleanUpPaths.TryAdd(kvpPath, kvpDeleteFolderIfEmpty)
                End If

            End While

            ' Paths whose cleanup failed are put back for a later pass, beside any queued
            ' meanwhile. The timer stays stopped until another CleanUpTempFilesAsync call restarts it.
            For Each kvpFailed In _failedCleanUpPaths
                _cleanUpTempPaths.TryAdd(kvpFailed.Key, kvpFailed.Value)
            Next

        End SyncLock

    End Sub


    ''' <summary>
    ''' Deletes every file directly in the folder in parallel and leaves subfolders alone; any
    ''' failed delete makes the result False. A missing folder counts as success.
    ''' </summary>
    Private Function CleanUpTempFiles(ByVal sTempDir As String, Optional ByVal DeleteFolderIfEmpty As Boolean = False) As Boolean

        Dim bResult As Boolean = True
        Try

            'there should be only one directory in tempDir, 
            'which might be a new dir representing last temp file path
            'but before we set the new instance it is very important to 
            'cleanup the previous directory in case the GC was not good
            If M_FILEIO.DirExists(sTempDir) Then

                ' Parallel.ForEach returns only after all deletions finish, so the emptiness check
                ' below sees their outcome.
                Parallel.ForEach(Directory.GetFiles(sTempDir),
                                              Sub(sFQN As String)
                                                  Try
                                                      'remove any extra files from previous instance within run time(rare)
                                                      IO.File.Delete(sFQN)
                                                  Catch
                                                      bResult = False
                                                  End Try
                                              End Sub)

                'delete temp drectory if you just successfully cleanup last file inside it
                If DeleteFolderIfEmpty AndAlso Directory.GetFiles(sTempDir).Count = 0 Then
                    If M_FILEIO.DeleteDir(sTempDir) = False Then
                        bResult = False
                    End If
                End If

            End If
        Catch ex As Exception
            ' Passed to DLException directly, without the "M_FileIO" argument that DLExceptionFIO
            ' adds.
            DLException(ex, Nothing)
            bResult = False
        End Try
        Return bResult

    End Function

    ''' <summary>
    ''' CreateDirectory also creates missing parent directories and succeeds when the directory
    ''' already exists, so True means it exists afterwards.
    ''' </summary>
    Public Function CreateDir(sDir As String) As Boolean
        Try
            System.IO.Directory.CreateDirectory(sDir)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Non-recursive by default, so a directory that still has entries gives False.
    ''' </summary>
    Public Function DeleteDir(sDir As String, Optional recursive As Boolean = False) As Boolean
        Try
            System.IO.Directory.Delete(sDir, recursive)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Win32 call in mpr.dll; length passes the buffer size in characters by reference. GetFileRoot
    ''' calls it here with a drive name such as D:.
    ''' </summary>
    Public Declare Auto Function WNetGetConnection Lib "mpr.dll" (
    ByVal localName As String,
    ByVal remoteName As System.Text.StringBuilder,
        ByRef length As Int32
    ) As Int32


    ''' <summary>
    ''' With an assembly, sFile is a manifest resource name (case-sensitive and usually
    ''' namespace-qualified), and it exists when GetManifestResourceStream returns a stream.
    ''' </summary>
    Public Function FileExists(sFile As String, Optional assembly As System.Reflection.Assembly = Nothing) As Boolean
        Try
            If IsNothing(assembly) Then
                Return System.IO.File.Exists(sFile)
            Else
                Return assembly.GetManifestResourceStream(sFile) IsNot Nothing
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With bMakeDir, the result is whether CreateDir succeeded, which creates the directory when
    ''' missing.
    ''' </summary>
    Public Function DirExists(sDir As String, Optional bMakeDir As Boolean = False) As Boolean
        Try
            If Not bMakeDir Then
                Return System.IO.Directory.Exists(sDir)
            Else
                Return M_FILEIO.CreateDir(sDir)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes only the part after the last dot, so a.b.txt gives a.b; on exception the input comes
    ''' back unchanged.
    ''' </summary>
    Public Function GetFileWithoutExt(sFile As String) As String
        Dim sResult As String
        Try
            sResult = System.IO.Path.GetFileNameWithoutExtension(sFile)
        Catch ex As Exception
            sResult = sFile
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Walks up from startingDirectory, checking each parent but not the start itself, and returns
    ''' the full path of the first match. Without a match the loop ends only on a null or whitespace
    ''' value, which is then returned.
    ''' </summary>
    Public Function FindFileInParentDir(fileName As String, startingDirectory As String) As String
        Dim currentDir As String = startingDirectory
        While Not String.IsNullOrWhiteSpace(currentDir)
            ' Going up from a path that ends in a separator needs the separator cut first.
            currentDir = M_FILEIO.GetFilePathDirUp(currentDir)

            ' currentDir already ends with a separator, so the built path has two in a row, such
            ' as C:\a\\cfg.xml; File.Exists accepts it and the returned string keeps it.
            If M_FILEIO.FileExists(String.Format("{0}\{1}", currentDir, fileName)) Then
                currentDir = String.Format("{0}\{1}", currentDir, fileName)
                Exit While
            End If
        End While
        Return currentDir
    End Function

    ''' <summary>
    ''' Trims, removes every "file:\", and appends one separator when none ends the path: "/" if the
    ''' path contains a forward slash, else "\". So C:\a gives C:\a\, a/b gives a/b/, and "" gives
    ''' "\". A Nothing input throws at Trim, which the calling functions catch.
    ''' </summary>
    Friend Function NormalizePathFormat(ByVal filePath As String) As String
        Dim result As String = filePath.Trim

        'replace file:\ in path
        result = result.Replace("file:\", "")

        If Not result.EndsWith("\") AndAlso Not result.EndsWith("/") Then
            Dim sSlash = "\"
            If result.Contains("/") Then sSlash = "/"
            result += sSlash
        End If
        Return result
    End Function
#End Region

End Module
