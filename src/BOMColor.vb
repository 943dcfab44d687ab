' Supplies the colours used to mark BOM and job lines, keyed by the application's current theme
' name. Every theme-dependent property forwards to ColorDictionary with uApp.ThemeName.
' ColorDictionary builds the shared theme table on first use through InitializeColors, then
' returns the matching ThemeColor, or a fallback entry when the name is empty or unknown. Because
' the name is read on every access, a theme switch takes effect on the next property read without
' rebuilding the table. Color_Child and Color_Parent sit outside that table and keep whatever
' value was last assigned to them.
Imports gssComponents.Utils

Module BOMColor
    ''' <summary>
    ''' Holds one ThemeColor per theme name. It stays Nothing until the first ColorDictionary read
    ''' or an explicit InitializeColors call, and InitializeColors replaces it wholesale rather than
    ''' editing it.
    ''' </summary>
    Private _dictColors As Dictionary(Of String, ThemeColor)
    ''' <summary>
    ''' Child and parent colours are plain settable properties with fixed defaults, so a theme
    ''' change leaves them as they are; only an assignment changes them.
    ''' </summary>
    Friend Property Color_Child As Color = Color.Gray
    Friend Property Color_Parent As Color = Color.FromArgb(139, 197, 65)
    ''' <summary>
    ''' Each read of this and every theme property below does a fresh lookup. Code that stores the
    ''' returned Color keeps the old value after a theme change. None of these properties has a
    ''' setter, so a theme colour can only be changed by editing its entry in InitializeColors.
    ''' </summary>
    Friend ReadOnly Property Header_Color As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Header
        End Get
    End Property

    Friend ReadOnly Property Control_Color As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Control_Color
        End Get
    End Property

    ''' <summary>
    ''' Has_Border is the only theme value here that is a Boolean rather than a Color; it is looked
    ''' up per read like the colours.
    ''' </summary>
    Friend ReadOnly Property Has_Border As Boolean
        Get
            Return ColorDictionary(uApp.ThemeName).Has_Border
        End Get
    End Property

    ''' <summary>
    ''' The Same, Diff, Not_WO and Not_BOM groups each expose the same six members: Title, Data and
    ''' Source, plus a _Sel form of each. A caller can therefore switch groups without changing
    ''' which member it reads.
    ''' </summary>
    Friend ReadOnly Property Same_Title As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Same_Title
        End Get
    End Property
    Friend ReadOnly Property Same_Data As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Same_Data
        End Get
    End Property
    Friend ReadOnly Property Same_Title_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Same_Title_Sel
        End Get
    End Property
    Friend ReadOnly Property Same_Data_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Same_Data_Sel
        End Get
    End Property
    Friend ReadOnly Property Same_Source As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Same_Source
        End Get
    End Property
    Friend ReadOnly Property Same_Source_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Same_Source_Sel
        End Get
    End Property
    Friend ReadOnly Property Diff_Title As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Diff_Title
        End Get
    End Property
    Friend ReadOnly Property Diff_Data As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Diff_Data
        End Get
    End Property
    Friend ReadOnly Property Diff_Title_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Diff_Title_Sel
        End Get
    End Property

    Friend ReadOnly Property Diff_Data_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Diff_Data_Sel
        End Get
    End Property
    Friend ReadOnly Property Diff_Source As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Diff_Source
        End Get
    End Property
    Friend ReadOnly Property Diff_Source_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Diff_Source_Sel
        End Get
    End Property


    ''' <summary>
    ''' The Not_WO colours mark a BOM line that the job lacks. Each reads the ThemeColor member
    ''' of the same name.
    ''' </summary>
    Friend ReadOnly Property Not_WO_Title As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_WO_Title
        End Get
    End Property
    Friend ReadOnly Property Not_WO_Data As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_WO_Data
        End Get
    End Property
    Friend ReadOnly Property Not_WO_Title_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_WO_Title_Sel
        End Get
    End Property
    Friend ReadOnly Property Not_WO_Data_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_WO_Data_Sel
        End Get
    End Property
    Friend ReadOnly Property Not_WO_Source As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_WO_Source
        End Get
    End Property

    Friend ReadOnly Property Not_WO_Source_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_WO_Source_Sel
        End Get
    End Property

    ''' <summary>
    ''' The Not_BOM colours mark a job line that the BOM lacks. Each reads the ThemeColor member of the same name.
    ''' </summary>
    Friend ReadOnly Property Not_BOM_Title As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_BOM_Title
        End Get
    End Property
    Friend ReadOnly Property Not_BOM_Data As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_BOM_Data
        End Get
    End Property
    Friend ReadOnly Property Not_BOM_Title_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_BOM_Title_Sel
        End Get
    End Property
    Friend ReadOnly Property Not_BOM_Data_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_BOM_Data_Sel
        End Get
    End Property
    Friend ReadOnly Property Not_BOM_Source As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_BOM_Source
        End Get
    End Property

    Friend ReadOnly Property Not_BOM_Source_Sel As Color
        Get
            Return ColorDictionary(uApp.ThemeName).Not_BOM_Source_Sel
        End Get
    End Property


    ''' <summary>
    ''' Resolves a theme name to its ThemeColor and builds the table on the first call, so callers
    ''' need no separate setup step. Names are matched with the dictionary's default string
    ''' comparer, which is ordinal and case-sensitive. For example, "metropolis dark" does not match
    ''' the key "Metropolis Dark" and takes the fallback branch.
    ''' </summary>
    Private ReadOnly Property ColorDictionary(ThemeName As String) As ThemeColor
        Get
            ' This is the lazy build: the first read of any theme property fills the table. If
            ' InitializeColors was already called explicitly, this check does nothing.
            If _dictColors Is Nothing Then
                InitializeColors()
            End If
            ' OrElse short-circuits, so a name that gssTools.IsNullOrNothing accepts never reaches
            ' ContainsKey, which throws for a Nothing key. An unrecognised but non-empty name
            ' passes the first test and is caught by the second.
            If gssTools.IsNullOrNothing(ThemeName) OrElse Not _dictColors.ContainsKey(ThemeName) Then
                ' The fallback is the first entry the dictionary enumerates, so the order of the
                ' Add calls in InitializeColors decides which theme stands in for an unknown name.
                ' Enumerable.First needs at least one entry, and InitializeColors always adds
                ' several before this line can run.
                Return _dictColors.First.Value
            Else
                Return _dictColors.Item(ThemeName)
            End If
        End Get

    End Property
    ''' <summary>
    ''' Rebuilds the whole table from scratch and is Friend, so it can be called ahead of first use.
    ''' Because it creates a new dictionary each time, calling it again discards the previous table
    ''' instead of failing on keys that are already present.
    ''' </summary>
    Friend Sub InitializeColors()
        _dictColors = New Dictionary(Of String, ThemeColor)
        ' Each entry passes 26 colours followed by a Boolean, positionally, in the order the
        ' ThemeColor constructor declares them. A new theme must keep the same count and order, or
        ' its colours land in the wrong members. Keys must also be unique within this method,
        ' because Dictionary.Add throws an ArgumentException on a repeated name.
        _dictColors.Add("Office 2013", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(255, 255, 255), Color.FromArgb(226, 226, 226), Color.FromArgb(249, 249, 249), Color.FromArgb(128, 128, 128), Color.FromArgb(226, 226, 226), Color.FromArgb(235, 235, 235), Color.FromArgb(166, 166, 166), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        ' Metropolis passes exactly the same 26 colours as Office 2013 and differs only in the
        ' final Boolean, which is True here where Office 2013 has False.
        _dictColors.Add("Metropolis", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(255, 255, 255), Color.FromArgb(226, 226, 226), Color.FromArgb(249, 249, 249), Color.FromArgb(128, 128, 128), Color.FromArgb(226, 226, 226), Color.FromArgb(235, 235, 235), Color.FromArgb(166, 166, 166), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), True))
        ' Metropolis Dark shares few positions with the other entries. A change made across the
        ' repeated colours of the other themes therefore needs a separate, position-by-position
        ' edit here.
        _dictColors.Add("Metropolis Dark", New ThemeColor(Color.FromArgb(52, 98, 140), Color.FromArgb(51, 51, 51), Color.FromArgb(81, 81, 81), Color.FromArgb(51, 51, 51), Color.FromArgb(226, 226, 226), Color.FromArgb(240, 240, 240), Color.FromArgb(66, 66, 66), Color.FromArgb(235, 235, 235), Color.FromArgb(78, 48, 133), Color.FromArgb(55, 25, 98), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(64, 34, 111), Color.FromArgb(231, 202, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(48, 83, 144), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(54, 94, 160), Color.FromArgb(195, 220, 255), Color.FromArgb(246, 139, 31), Color.FromArgb(195, 111, 22), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(219, 124, 27), Color.FromArgb(255, 237, 202), True))
        _dictColors.Add("DevExpress Style", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(235, 236, 239), Color.FromArgb(192, 196, 199), Color.FromArgb(249, 249, 249), Color.FromArgb(128, 128, 128), Color.FromArgb(226, 226, 226), Color.FromArgb(235, 235, 235), Color.FromArgb(166, 166, 166), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        ' Office 2010 Black reuses many of the colour values found in the other light entries but
        ' in different positions. For example, (221, 180, 255) and (70, 0, 129) trade places
        ' between the ninth and eleventh arguments compared with Office 2013. Copying a row from
        ' another theme onto this one would therefore change its look.
        _dictColors.Add("Office 2010 Black", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(131, 131, 131), Color.FromArgb(106, 106, 106), Color.FromArgb(249, 249, 249), Color.FromArgb(226, 226, 226), Color.FromArgb(255, 255, 255), Color.FromArgb(166, 166, 166), Color.FromArgb(235, 235, 235), Color.FromArgb(70, 0, 129), Color.FromArgb(248, 240, 255), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(231, 202, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(238, 245, 255), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(195, 220, 255), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 174, 76), Color.FromArgb(255, 237, 202), False))
        _dictColors.Add("Office 2010 Blue", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(207, 221, 238), Color.FromArgb(189, 203, 220), Color.FromArgb(249, 249, 249), Color.FromArgb(114, 142, 173), Color.FromArgb(210, 223, 240), Color.FromArgb(210, 223, 240), Color.FromArgb(189, 203, 220), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        _dictColors.Add("Seven Classic", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(241, 241, 241), Color.FromArgb(226, 226, 226), Color.FromArgb(249, 249, 249), Color.FromArgb(128, 128, 128), Color.FromArgb(226, 226, 226), Color.FromArgb(235, 235, 235), Color.FromArgb(166, 166, 166), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        _dictColors.Add("Visual Studio 2013 Blue", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(214, 219, 233), Color.FromArgb(196, 201, 215), Color.FromArgb(249, 249, 249), Color.FromArgb(129, 138, 154), Color.FromArgb(214, 219, 233), Color.FromArgb(235, 235, 235), Color.FromArgb(147, 152, 163), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        ' Office 2007 Blue matches Office 2010 Blue in every argument except the second colour,
        ' (227, 239, 255) here against (207, 221, 238) there.
        _dictColors.Add("Office 2007 Blue", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(227, 239, 255), Color.FromArgb(189, 203, 220), Color.FromArgb(249, 249, 249), Color.FromArgb(114, 142, 173), Color.FromArgb(210, 223, 240), Color.FromArgb(210, 223, 240), Color.FromArgb(189, 203, 220), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        ' Office 2007 Black and Office 2007 Silver carry identical arguments and so render the
        ' same. Changing only one of them makes the two themes diverge.
        _dictColors.Add("Office 2007 Black", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(240, 241, 242), Color.FromArgb(192, 196, 199), Color.FromArgb(249, 249, 249), Color.FromArgb(128, 128, 128), Color.FromArgb(226, 226, 226), Color.FromArgb(235, 235, 235), Color.FromArgb(166, 166, 166), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
        _dictColors.Add("Office 2007 Silver", New ThemeColor(Color.FromArgb(82, 145, 204), Color.FromArgb(240, 241, 242), Color.FromArgb(192, 196, 199), Color.FromArgb(249, 249, 249), Color.FromArgb(128, 128, 128), Color.FromArgb(226, 226, 226), Color.FromArgb(235, 235, 235), Color.FromArgb(166, 166, 166), Color.FromArgb(221, 180, 255), Color.FromArgb(248, 240, 255), Color.FromArgb(70, 0, 129), Color.FromArgb(221, 180, 255), Color.FromArgb(231, 202, 255), Color.FromArgb(126, 76, 167), Color.FromArgb(169, 205, 255), Color.FromArgb(238, 245, 255), Color.FromArgb(0, 103, 244), Color.FromArgb(169, 205, 255), Color.FromArgb(195, 220, 255), Color.FromArgb(76, 149, 247), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 250, 240), Color.FromArgb(255, 140, 0), Color.FromArgb(255, 229, 179), Color.FromArgb(255, 237, 202), Color.FromArgb(255, 174, 76), False))
    End Sub
End Module
