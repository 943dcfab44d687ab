
' The start's groundwork: the launch file, the log, the database connections and the theme.
<Collection("App")>
Public Class DataTests
    ''' <summary>
    ''' xUnit creates this fixture once for the "App" collection and hands it to each test class in
    ''' that collection. The tests here then run against the launch file, log and connections that
    ''' the fixture has already set up.
    ''' </summary>
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    <Fact>
    Public Sub Connections_ReachTheCompanyAndTheCommonDatabase()
        ' The company code ABC from the launch file follows GLOBAL, giving GLOBALABC.
        Assert.Equal("GLOBALABC", daCon.DatabaseName)
        Assert.True(daCon.GetData("select JOB from JOB_HEADER where SUFFIX = '000'").Rows.Count >= 4)
        ' The stored file name is trimmed and compared without case, so padding or case in the
        ' column does not fail the check.
        Assert.Equal("BOMWOCompare_4849.rpt", CStr(daConC.GetData("select REPORT_FILE from BIR_USER where REPORT_ID = 4849").Rows(0)(0)).Trim, ignoreCase:=True)
        ' A reader from a connection opened for the call stays readable until it is closed.
        Using reader = daConC.GetDataReader("select REPORT_FILE from BIR_USER where REPORT_ID = 4849")
            Assert.True(reader.Read())
        End Using
    End Sub

    <Fact>
    Public Sub TableAndFieldProbes_TellWhatTheSchemaHas()
        ' Each probe is checked both ways, so a method that always answers True or always False
        ' cannot pass.
        Assert.True(daCon.TableExists("Job_Operations"))
        Assert.False(daCon.TableExists("NO_SUCH_TABLE"))
        Assert.True(daCon.FieldExists("INVENTORY_MST2", "Code_Source"))
        Assert.False(daCon.FieldExists("INVENTORY_MST2", "NO_SUCH_FIELD"))
    End Sub

    <Fact>
    Public Sub CompanyDatabase_FallsBackToTheUnderscoreName_WhenTheFirstCannotBeOpened()
        ' The variable is saved and put back in Finally, so later tests in the collection still
        ' see the fixture's value.
        Dim saved = Environment.GetEnvironmentVariable("GSCMPNYDB")
        Environment.SetEnvironmentVariable("GSCMPNYDB", Nothing)
        Try
            ' useProvidedCoCode makes the call use "ZZZ" instead of the launch file's ABC.
            ' GLOBALZZZ cannot be opened, so the underscore form GLOBAL_ZZZ is the name that ends
            ' up on the connection.
            Dim da = gsDataAccess.GetGlobalCCCAccess("ZZZ", , 5, 5, useProvidedCoCode:=True)
            Assert.Equal("GLOBAL_ZZZ", da.DatabaseName)
            ' "select 1" proves the fallback connection really opens and runs queries, not only
            ' that the name was set.
            Assert.Equal(1, CInt(da.ExecuteScalar("select 1")))
        Finally
            Environment.SetEnvironmentVariable("GSCMPNYDB", saved)
        End Try
    End Sub

    <Fact>
    Public Sub LaunchFile_ValuesRunToTheLineEnd_MissingKeysAreMarked()
        Dim text = File.ReadAllText(AppFixture.LaunchFile)
        Assert.Equal("ABC", GetPE(text, "COMPANYCODE"))
        ' The files folder path is returned whole, up to the end of its line.
        Assert.Equal(AppFixture.ErpRoot & "\Files", GetPE(text, "filesdir"))
        Assert.Equal("%NF%", GetPE(text, "SELECTIONID"))
        Assert.Equal("ABC", uApp.DefaultCoCode)
        ' With SELECTIONID marked missing, the selection ID reads as -1.
        Assert.Equal(-1, uApp.SelectionID)
    End Sub

    <Fact>
    Public Sub Log_IsWrittenToTheDebugDir_AtTheLaunchFilesDebugLevel()
        DL("compare log check", M_LoggingHelper.DebugLevelType.InfoImportant)
        ' Single also checks that exactly one log matching the pattern exists in the temp folder.
        Dim glog = Directory.GetFiles(AppFixture.TempDir, "5000--4--*.glog").Single
        Assert.Contains("compare log check", File.ReadAllText(glog))

        ' A cleared log that is given a new name writes a new file.
        Dim other As Log = Nothing
        ' Level 999 means every line is written. The file takes the name shown on the next line.
        SetupLog(other, "ClearCheck", True, 999)
        DL(other, "first log line")
        Dim firstFile = Path.Combine(AppFixture.TempDir, "5000--4--ClearCheck--1.glog")
        other.Clear()
        ' The new name and level are set before StartLogging, and that order is what gives the
        ' second file its name.
        other.LogName = "ClearCheck2"
        other.DebugLevel = 999
        other.StartLogging()
        DL(other, "second log line")
        ' Once cleared, the log no longer writes to the old file.
        Assert.DoesNotContain("second log line", File.ReadAllText(firstFile))
        Assert.Contains("second log line", File.ReadAllText(Path.Combine(AppFixture.TempDir, "5000--4--ClearCheck2--1.glog")))

        ' DEBUG::1 in the launch file turns full logging on; any other value leaves it off.
        Assert.Equal(999, GetDebugLevelFromLaunchFile(AppFixture.LaunchFile))
        Dim otherLaunch = Path.Combine(AppFixture.TempDir, "debug2.launch")
        ' A launch file with DEBUG::2 is written to test the "any other value" case.
        File.WriteAllText(otherLaunch, "COMPANYCODE::ABC" & vbCrLf & "DEBUG::2" & vbCrLf)
        Assert.Equal(0, GetDebugLevelFromLaunchFile(otherLaunch))
    End Sub

    <Fact>
    Public Sub ThemeString_SetsTheMenuColours_AndABlankOneKeepsTheDefaults()
        ' The theme string has 31 pipe-separated fields, all blank except the ones set on the next
        ' line. Field 0 is the name, 10 the back colour and 11 the fore colour.
        Dim fields = Enumerable.Repeat("", 31).ToArray
        fields(0) = "Dark" : fields(1) = "7" : fields(10) = "#FF0A141E" : fields(11) = "red"
        Dim theme As New gsMenuTheme(String.Join("|", fields))
        Assert.Equal("Dark", theme.ThemeName)
        ' "#FF0A141E" reads as A=FF (255), R=0A (10), G=14 (20), B=1E (30).
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb, theme.BackColor.Color.ToArgb)
        ' Only #AARRGGBB is read; anything else keeps the default colour.
        Assert.Equal(Color.Black.ToArgb, theme.ForeColor.Color.ToArgb)
        ' A blank string leaves every field at its default, such as the 240,240,240 back colour.
        Assert.Equal(Color.FromArgb(255, 240, 240, 240).ToArgb, New gsMenuTheme("").BackColor.Color.ToArgb)

        ' A selected item of a list that has no focus is filled with the unfocused selection colour.
        Using themed As New Form, list As New ComboBox, picture As New Bitmap(200, 20), g = Graphics.FromImage(picture)
            list.Items.Add("BOLT-M6")
            list.SelectedIndex = 0
            themed.Controls.Add(list)
            ' InitializeForm applies the theme to the form's controls, including this combo box.
            theme.InitializeForm(themed)
            ' The bitmap is cleared to black, so a pixel the draw did not reach would show black.
            g.Clear(Color.Black)
            ' The state is Selected without Focus, and OnDrawItem is non-public, so it is called
            ' through reflection.
            GetType(ComboBox).GetMethod("OnDrawItem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {New DrawItemEventArgs(g, list.Font, New Rectangle(0, 0, 200, 20), 0, DrawItemState.Selected)})
            ' Pixel (195,1) lies inside the 200x20 item rectangle, near the edge and away from the
            ' text.
            Assert.Equal(theme.SelectionUnfocusedColor.Color.ToArgb, picture.GetPixel(195, 1).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub CopyFileIfNewer_CopiesOnlyWhenTheSourceIsNewer()
        Dim source = Path.Combine(AppFixture.TempDir, "copy-source.txt")
        Dim target = Path.Combine(AppFixture.TempDir, "copy-target.txt")
        File.WriteAllText(source, "new")
        File.WriteAllText(target, "old")
        ' The target is dated an hour ahead, so the source is the older file.
        File.SetLastWriteTime(target, Now.AddHours(1))
        ' The call returns True here even though it skips the copy, as the next line shows.
        Assert.True(CopyFileIfNewer(source, target))
        Assert.Equal("old", File.ReadAllText(target))
        ' The source is now two hours ahead, one hour newer than the target, so this call copies
        ' it.
        File.SetLastWriteTime(source, Now.AddHours(2))
        Assert.True(CopyFileIfNewer(source, target))
        Assert.Equal("new", File.ReadAllText(target))

        ' With the version check, an older version (2.9) does not replace a newer one (7.0), however new its file.
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        ' Two real assemblies are copied in so that each file carries real version information.
        File.Copy(Path.Combine(bin, "xunit.core.dll"), source, True)
        File.Copy(Path.Combine(bin, "Npgsql.dll"), target, True)
        File.SetLastWriteTime(source, Now.AddHours(3))
        ' The fourth argument turns on the version check.
        Assert.True(CopyFileIfNewer(source, target, , True))
        Assert.Equal(FileVersionInfo.GetVersionInfo(Path.Combine(bin, "Npgsql.dll")).ProductVersion, FileVersionInfo.GetVersionInfo(target).ProductVersion)
    End Sub
End Class
