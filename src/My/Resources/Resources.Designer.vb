Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BOM_WO_Compare.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bom_compare_header() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bom_compare_header", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property bom_compare_header_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bom_compare_header_2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property circle_icon_1_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("circle_icon_1_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property circle_icon_2_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("circle_icon_2_3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property circle_icon_full() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("circle_icon_full", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property collapse_glyph() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("collapse_glyph", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property collapse_up_Office2013() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("collapse_up_Office2013", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property expand_up_Office2013() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("expand_up_Office2013", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gs_logo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gs_logo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gss_close_over() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gss_close_over", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gss_close_up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gss_close_up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gss_logo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gss_logo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gss_logo_full() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gss_logo_full", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gss_logo_full1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gss_logo_full1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property key_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("key_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property key_gray() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("key_gray", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property key_orange() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("key_orange", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property key_purple() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("key_purple", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot; AppearanceGroup.Options.UseBorderColor=&quot;true&quot; /&gt;
        '''    &lt;Item2 ItemName=&quot;item18&quot; ViewType=&quot;LayoutControlItem&quot;&gt;
        '''      &lt;Property Name=&quot;AppearanceItemCaption&quot; Value=&quot;Appearance.Options.UseBorderColor&quot; /&gt;
        '''    &lt;/Item2&gt;
        '''    &lt;Item3 ItemName=&quot;item15&quot; ViewType=&quot;LayoutControlItem&quot;&gt;
        '''      &lt;Property Name=&quot;AppearanceItemCaption&quot; Value=&quot;Appearance.Options.UseBorderColor&quot; /&gt;
        '''    &lt;/Item3&gt;
        '''    &lt;Item4 ItemName=&quot;item22&quot; ViewType=&quot;LayoutControlItem&quot;&gt;
        '''      &lt;Property Name=&quot;AppearanceItemCaption&quot; Value=&quot;Appearance [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property lay_dual_collapse_bom() As String
            Get
                Return ResourceManager.GetString("lay_dual_collapse_bom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot;&gt;
        '''      &lt;Property Name=&quot;BackColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;BorderColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;Color&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;ForeColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;FontSizeDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;FontStyleDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.Default&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.WordWrap&quot; Value=&quot;DefaultValue&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.VAl [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property lay_dual_collapse_file() As String
            Get
                Return ResourceManager.GetString("lay_dual_collapse_file", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot; AppearanceGroup.Options.UseBorderColor=&quot;true&quot; /&gt;
        '''    &lt;Item2 ItemName=&quot;item15&quot; ViewType=&quot;LayoutControlItem&quot;&gt;
        '''      &lt;Property Name=&quot;Location&quot; Value=&quot;0, 0&quot; /&gt;
        '''      &lt;Property Name=&quot;Size&quot; Value=&quot;643, 35&quot; /&gt;
        '''      &lt;Property Name=&quot;AppearanceItemCaption&quot; Value=&quot;Appearance.Options.UseBorderColor&quot; /&gt;
        '''    &lt;/Item2&gt;
        '''    &lt;Item3 ItemName=&quot;layoutControlGroup2&quot; ViewType=&quot;LayoutControlGroup&quot; AppearanceGroup.Options.UseBorderColor=&quot;true&quot; /&gt;
        '''    &lt;Item4 ItemName=&quot;layoutControlGroup3&quot; ViewType=&quot;LayoutControlGroup&quot; AppearanceGroup.Options.UseBorderColor=&quot;true&quot; /&gt;
        '''    &lt;Item5 ItemName=&quot;item [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property lay_dual_detail_bom() As String
            Get
                Return ResourceManager.GetString("lay_dual_detail_bom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot;&gt;
        '''      &lt;Property Name=&quot;BackColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;BorderColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;Color&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;ForeColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;FontSizeDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;FontStyleDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.Default&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.WordWrap&quot; Value=&quot;DefaultValue&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.VAl [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property lay_dual_detail_file() As String
            Get
                Return ResourceManager.GetString("lay_dual_detail_file", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot;&gt;
        '''      &lt;Property Name=&quot;BackColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;BorderColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;Color&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;ForeColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;FontSizeDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;FontStyleDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.Default&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.WordWrap&quot; Value=&quot;DefaultValue&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.VAl [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property lay_single_collapse() As String
            Get
                Return ResourceManager.GetString("lay_single_collapse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot;&gt;
        '''      &lt;Property Name=&quot;BackColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;BorderColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;Color&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;ForeColor&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;FontSizeDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;FontStyleDelta&quot; Value=&quot;0&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.Default&quot; Value=&quot;&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.WordWrap&quot; Value=&quot;DefaultValue&quot; /&gt;
        '''      &lt;Property Name=&quot;TextOptions.VAl [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property lay_single_detail() As String
            Get
                Return ResourceManager.GetString("lay_single_detail", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;XtraSerializer version=&quot;16.1.5.0&quot;&gt;
        '''  &lt;Items&gt;
        '''    &lt;Item1 ItemName=&quot;layoutControlGroup1&quot; ViewType=&quot;LayoutControlGroup&quot; AppearanceGroup.Options.UseBorderColor=&quot;true&quot; /&gt;
        '''    &lt;Item2 ItemName=&quot;item15&quot; ViewType=&quot;LayoutControlItem&quot;&gt;
        '''      &lt;Property Name=&quot;Location&quot; Value=&quot;0, 0&quot; /&gt;
        '''      &lt;Property Name=&quot;Size&quot; Value=&quot;643, 380&quot; /&gt;
        '''      &lt;Property Name=&quot;AppearanceItemCaption&quot; Value=&quot;Appearance.Options.UseBorderColor&quot; /&gt;
        '''    &lt;/Item2&gt;
        '''  &lt;/Items&gt;
        '''&lt;/XtraSerializer&gt;
        '''.
        '''</summary>
        Friend ReadOnly Property lay_single_preview() As String
            Get
                Return ResourceManager.GetString("lay_single_preview", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property load_file_indicator() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_file_indicator", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property taskbar_icon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("taskbar_icon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property title_icon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("title_icon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property treelist_minus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("treelist_minus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property treelist_plus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("treelist_plus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
