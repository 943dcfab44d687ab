' Describes one field of the comparison, keyed by a FieldCols code. Its value type, default,
' length limit, required flag, optional database source and caption are fixed by the constructor
' and exposed read-only. Display and compare settings (visibility, order, format, fill, compare,
' tooltip and details flags) are also set by the constructor but stay writable afterwards. The
' constructor checks its input before storing anything, so a thrown exception leaves no half-built
' object. FieldComparer sorts these objects by OrderIndex.
Imports BOM_WO_Compare.BOMHelper
Imports DevExpress.Utils

Public Class BOMField

    ''' <summary>
    ''' Stored per field through Visibility. No explicit values are given, so the members are
    ''' numbered 0 to 3 in the order declared.
    ''' </summary>
    Public Enum VisibilityOption
        BOM
        WO
        Neither
        Both
    End Enum

    '********************************************************************************************************************************
    '* Properties
    '********************************************************************************************************************************

    Private _fieldCode As FieldCols         'Identifies the field, i.e. the cm_no icol
    Private _type As Type                  'field type from Microsoft
    Private _default As Object              'default value
    ''' <summary>
    ''' Every constructor call overwrites this initializer with its maxLength argument, which itself
    ''' defaults to Integer.MaxValue.
    ''' </summary>
    Private _maxLength As Integer = Integer.MaxValue        'maximum length of the value
    Private _required As Boolean = False
    Private _databaseField As DatabaseField
    Private _caption As String
    Private _Visibility As VisibilityOption
    Private _OrderIndex As Integer
    Private _FormatType As FormatType
    Private _FormatString As String
    Private _ExpandToFill As Boolean = False
    Private _UsedInCompare As Boolean
    Private _TooltipVisibility As Boolean
    Private _ShowOnDetails As Boolean

    '********************************************************************************************************************************
    '* Functions and Subs
    '********************************************************************************************************************************

    Public Sub New(fieldCode As FieldCols,
                   caption As String,
                   fieldType As Type,
                   defaultValue As Object,
                   Required As Boolean,
                   OrderIndex As Integer,
                   Visibility As VisibilityOption,
                   TooltipVisibility As Boolean,
                   ShowOnDetails As Boolean,
                   UsedInCompare As Boolean,
Optional databaseField As DatabaseField = Nothing,
Optional maxLength As Integer = Integer.MaxValue,
Optional FormatType As FormatType = Nothing,
Optional FormatString As String = Nothing,
Optional ExpandToFill As Boolean = False)
        'Checks for invalid parameters
        If maxLength < 0 Then
            ' Only negative values are rejected, so a maxLength of zero passes this check.
            Throw New Exception("Max Length must be positive.")
        End If
        ' Types are compared by full name, so the default must be non-Nothing because GetType is
        ' called on it. It must also be exactly fieldType, not a derived or convertible type. For
        ' example, an Integer 0 with GetType(Long) fails because System.Int32 differs from
        ' System.Int64.
        If Not defaultValue.GetType.FullName = fieldType.FullName Then
            Throw New Exception("Default value must be of type fieldType.")
        End If
        'sets the private variables
        Me._fieldCode = fieldCode
        Me._type = fieldType
        ' Me.Type reads _type, so this must follow the assignment above. Only String fields have
        ' their default run through Truncate with maxLength; other types keep the default as
        ' given.
        If Me.Type Is GetType(String) Then defaultValue = Truncate(defaultValue.ToString, maxLength)
        Me.ExpandToFill = ExpandToFill
        Me.FormatType = FormatType
        Me.FormatString = FormatString
        Me.Visibility = Visibility
        Me.OrderIndex = OrderIndex
        Me.UsedInCompare = UsedInCompare
        Me.TooltipVisibility = TooltipVisibility
        Me.ShowOnDetails = ShowOnDetails
        Me._default = defaultValue
        Me._maxLength = maxLength
        Me._required = Required
        Me._databaseField = databaseField
        Me._caption = caption
    End Sub

    '********************************************************************************************************************************
    '* Accessors
    '********************************************************************************************************************************

    Public ReadOnly Property FieldCode As FieldCols
        Get
            Return Me._fieldCode
        End Get
    End Property

    ''' <summary>
    ''' The read-only properties from here to Caption have no setters, so their values are fixed
    ''' once the constructor finishes.
    ''' </summary>
    Public ReadOnly Property Type As Type
        Get
            Return Me._type
        End Get
    End Property

    Public ReadOnly Property DefaultValue As Object
        Get
            ' For String fields this is the value after Truncate, which may differ from the
            ' argument passed in.
            Return Me._default
        End Get
    End Property

    Public ReadOnly Property MaxLength As Integer
        Get
            Return Me._maxLength
        End Get
    End Property

    Public ReadOnly Property Required As Boolean
        Get
            Return Me._required
        End Get
    End Property

    ''' <summary>
    ''' Returns the DatabaseField passed as databaseField; this is Nothing when that optional argument
    ''' was omitted.
    ''' </summary>
    Public ReadOnly Property DatabaseField As DatabaseField
        Get
            Return Me._databaseField
        End Get
    End Property

    Public ReadOnly Property Caption As String
        Get
            Return Me._caption
        End Get
    End Property

    ''' <summary>
    ''' Unlike the properties above, this and the following settings can be changed after
    ''' construction, with no validation.
    ''' </summary>
    Public Property Visibility As VisibilityOption
        Get
            Return Me._Visibility
        End Get
        Set(value As VisibilityOption)
            Me._Visibility = value
        End Set
    End Property

    ''' <summary>
    ''' FieldComparer orders fields by this value in ascending order. Equal values compare as 0, so
    ''' their relative order depends on the sort algorithm used.
    ''' </summary>
    Public Property OrderIndex As Integer
        Get
            Return Me._OrderIndex
        End Get
        Set(value As Integer)
            Me._OrderIndex = value
        End Set
    End Property

    ''' <summary>
    ''' When the optional argument is omitted, Nothing gives the zero value of this enum rather than
    ''' a null reference.
    ''' </summary>
    Public Property FormatType As FormatType
        Get
            Return Me._FormatType
        End Get
        Set(value As FormatType)
            Me._FormatType = value
        End Set
    End Property

    Public Property FormatString As String
        Get
            Return Me._FormatString
        End Get
        Set(value As String)
            Me._FormatString = value
        End Set
    End Property

    Public Property ExpandToFill As Boolean
        Get
            Return Me._ExpandToFill
        End Get
        Set(value As Boolean)
            Me._ExpandToFill = value
        End Set
    End Property

    Public Property UsedInCompare As Boolean
        Get
            Return Me._UsedInCompare
        End Get
        Set(value As Boolean)
            Me._UsedInCompare = value
        End Set
    End Property

    Public Property TooltipVisibility As Boolean
        Get
            Return Me._TooltipVisibility
        End Get
        Set(value As Boolean)
            Me._TooltipVisibility = value
        End Set
    End Property

    Public Property ShowOnDetails As Boolean
        Get
            Return Me._ShowOnDetails
        End Get
        Set(value As Boolean)
            Me._ShowOnDetails = value
        End Set
    End Property


End Class
