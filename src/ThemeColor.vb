''' <summary>
''' Colour set for the comparison view. Four row states (Same, NotWO, NotBOM, Diff) each have
''' title, data and source colours in normal and selected forms.
''' </summary>
Public Class ThemeColor
    ''' <summary>
    ''' Header and control colours are assigned only in the constructor, and no member writes them
    ''' later, so they stay fixed for the life of the instance.
    ''' </summary>
    Private _Header As Color
    Private _Control As Color

    ''' <summary>
    ''' Each of the four row states has the same six slots, giving 4 × 6 = 24 state colours; with
    ''' header and control, that is the 26 colours the constructor takes. A new state needs six
    ''' fields, six properties and six constructor parameters in matching positions.
    ''' </summary>
    Private _SameTitle As Color
    Private _SameData As Color
    Private _SameTitleSel As Color
    Private _SameDataSel As Color
    Private _SameSource As Color
    Private _SameSourceSel As Color

    ''' <summary>
    ''' The NotWO group keeps the same slot order as the Same group above, so the same offset in
    ''' each group holds the same role.
    ''' </summary>
    Private _NotWOTitle As Color
    Private _NotWOData As Color
    Private _NotWOTitleSel As Color
    Private _NotWODataSel As Color
    Private _NotWOSource As Color
    Private _NotWOSourceSel As Color

    Private _NotBOMTitle As Color
    Private _NotBOMData As Color
    Private _NotBOMTitleSel As Color
    Private _NotBOMDataSel As Color
    Private _NotBOMSource As Color
    Private _NotBOMSourceSel As Color

    Private _DiffTitle As Color
    Private _DiffData As Color
    Private _DiffTitleSel As Color
    Private _DiffDataSel As Color
    Private _DiffSource As Color
    Private _DiffSourceSel As Color

    ''' <summary>
    ''' Stays False unless the constructor is given True.
    ''' </summary>
    Private _hasBorder As Boolean = False
    ''' <summary>
    ''' Every property is ReadOnly and only returns its field. Color is a structure, so a caller
    ''' gets a copy and cannot change the stored colour through it.
    ''' </summary>
    ReadOnly Property Header As Color
        Get
            Return _Header
        End Get
    End Property
    ''' <summary>
    ''' Returns the constructor's ControlColor argument. The name differs from the field and the
    ''' parameter.
    ''' </summary>
    ReadOnly Property Control_Color As Color
        Get
            Return _Control
        End Get
    End Property

    ''' <summary>
    ''' Property names put underscores between the parts of the field name, so Same_Title returns
    ''' _SameTitle. Search for both spellings when tracing where a colour is used.
    ''' </summary>
    ReadOnly Property Same_Title As Color
        Get
            Return _SameTitle
        End Get
    End Property
    ReadOnly Property Same_Data As Color
        Get
            Return _SameData
        End Get
    End Property
    ReadOnly Property Same_Title_Sel As Color
        Get
            Return _SameTitleSel
        End Get
    End Property
    ReadOnly Property Same_Data_Sel As Color
        Get
            Return _SameDataSel
        End Get
    End Property
    ReadOnly Property Same_Source As Color
        Get
            Return _SameSource
        End Get
    End Property
    ReadOnly Property Same_Source_Sel As Color
        Get
            Return _SameSourceSel
        End Get
    End Property

    ''' <summary>
    ''' This group reads from the NotWO fields. The field and parameter names drop the underscores,
    ''' so Not_WO_Title maps to _NotWOTitle and to the NotWOTitle argument.
    ''' </summary>
    ReadOnly Property Not_WO_Title As Color
        Get
            Return _NotWOTitle
        End Get
    End Property
    ReadOnly Property Not_WO_Data As Color
        Get
            Return _NotWOData
        End Get
    End Property
    ReadOnly Property Not_WO_Title_Sel As Color
        Get
            Return _NotWOTitleSel
        End Get
    End Property
    ReadOnly Property Not_WO_Data_Sel As Color
        Get
            Return _NotWODataSel
        End Get
    End Property
    ReadOnly Property Not_WO_Source As Color
        Get
            Return _NotWOSource
        End Get
    End Property
    ReadOnly Property Not_WO_Source_Sel As Color
        Get
            Return _NotWOSourceSel
        End Get
    End Property

    ''' <summary>
    ''' This group follows the same six-slot pattern for the NotBOM state.
    ''' </summary>
    ReadOnly Property Not_BOM_Title As Color
        Get
            Return _NotBOMTitle
        End Get
    End Property
    ReadOnly Property Not_BOM_Data As Color
        Get
            Return _NotBOMData
        End Get
    End Property
    ReadOnly Property Not_BOM_Title_Sel As Color
        Get
            Return _NotBOMTitleSel
        End Get
    End Property
    ReadOnly Property Not_BOM_Data_Sel As Color
        Get
            Return _NotBOMDataSel
        End Get
    End Property
    ReadOnly Property Not_BOM_Source As Color
        Get
            Return _NotBOMSource
        End Get
    End Property
    ReadOnly Property Not_BOM_Source_Sel As Color
        Get
            Return _NotBOMSourceSel
        End Get
    End Property

    ''' <summary>
    ''' These are the last six colour properties; the Diff group fills the end of the constructor's
    ''' colour list.
    ''' </summary>
    ReadOnly Property Diff_Title As Color
        Get
            Return _DiffTitle
        End Get
    End Property
    ReadOnly Property Diff_Data As Color
        Get
            Return _DiffData
        End Get
    End Property
    ReadOnly Property Diff_Title_Sel As Color
        Get
            Return _DiffTitleSel
        End Get
    End Property
    ReadOnly Property Diff_Data_Sel As Color
        Get
            Return _DiffDataSel
        End Get
    End Property
    ReadOnly Property Diff_Source As Color
        Get
            Return _DiffSource
        End Get
    End Property
    ReadOnly Property Diff_Source_Sel As Color
        Get
            Return _DiffSourceSel
        End Get
    End Property


    ''' <summary>
    ''' The value comes straight from the constructor's Optional argument, with no other writer.
    ''' </summary>
    ReadOnly Property Has_Border As Boolean
        Get
            Return _hasBorder
        End Get
    End Property


    ''' <summary>
    ''' Takes 26 colours by position, in the same order as the fields. Swapping two arguments still
    ''' compiles, because all are Color, so named arguments are the way to keep callers right.
    ''' </summary>
    Sub New(ByVal Header As Color, ByVal ControlColor As Color,
            ByVal SameTitle As Color, ByVal SameData As Color, ByVal SameTitleSel As Color, ByVal SameDataSel As Color, ByVal SameSource As Color, ByVal SameSourceSel As Color,
            ByVal NotWOTitle As Color, ByVal NotWOData As Color, ByVal NotWOTitleSel As Color, ByVal NotWODataSel As Color, ByVal NotWOSource As Color, ByVal NotWOSourceSel As Color,
            ByVal NotBOMTitle As Color, ByVal NotBOMData As Color, ByVal NotBOMTitleSel As Color, ByVal NotBOMDataSel As Color, ByVal NotBOMSource As Color, ByVal NotBOMSourceSel As Color,
            ByVal DiffTitle As Color, ByVal DiffData As Color, ByVal DiffTitleSel As Color, ByVal DiffDataSel As Color, ByVal DiffSource As Color, ByVal DiffSourceSel As Color, Optional ByVal HasBorder As Boolean = False)
        ' Nothing here checks the values, so Color.Empty or any other value is stored and returned
        ' as given.
        _Header = Header
        _Control = ControlColor
        ' HasBorder is the 27th parameter. A call passing only the 26 colours leaves it at its
        ' default of False, so a border needs a 27th argument of True, or a named HasBorder
        ' argument.
        _hasBorder = HasBorder

        ' Each state group is copied in the order Title, Data, TitleSel, DataSel, Source,
        ' SourceSel, matching the parameter list.
        _SameTitle = SameTitle
        _SameData = SameData
        _SameTitleSel = SameTitleSel
        _SameDataSel = SameDataSel
        _SameSource = SameSource
        _SameSourceSel = SameSourceSel

        ' Each assignment stands alone and reads no field set earlier, so the order of these
        ' groups can change without effect. The order of the parameter list cannot change without
        ' breaking positional callers.
        _NotWOTitle = NotWOTitle
        _NotWOData = NotWOData
        _NotWOTitleSel = NotWOTitleSel
        _NotWODataSel = NotWODataSel
        _NotWOSource = NotWOSource
        _NotWOSourceSel = NotWOSourceSel

        _NotBOMTitle = NotBOMTitle
        _NotBOMData = NotBOMData
        _NotBOMTitleSel = NotBOMTitleSel
        _NotBOMDataSel = NotBOMDataSel
        _NotBOMSource = NotBOMSource
        _NotBOMSourceSel = NotBOMSourceSel

        ' A Diff colour passed in the wrong position is stored without error, because every slot
        ' has the same type. It would show only as a wrong colour on screen.
        _DiffTitle = DiffTitle
        _DiffData = DiffData
        _DiffTitleSel = DiffTitleSel
        _DiffDataSel = DiffDataSel
        _DiffSource = DiffSource
        ' Once this last copy runs, every field holds its argument and no later member changes any
        ' of them.
        _DiffSourceSel = DiffSourceSel

    End Sub
End Class
