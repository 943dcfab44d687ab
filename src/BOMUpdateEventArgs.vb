''' <summary>
''' Carries a loading-status update as event data, in one of two shapes. The first constructor only
''' says whether to show, hide or leave the loading indicator. The second carries title and detail
''' text plus progress-bar settings, and leaves ShowOrHideLoading at its default, ShowLoading, the
''' enum's first member.
''' </summary>
Public Class BOMUpdateEventArgs
    Inherits EventArgs
    Public Enum LoadingVisibility
        ShowLoading
        HideLoading
        NoChange
    End Enum
    Public Property Title As String
    Public Property Detail As String
    Public Property ShowProgress As Boolean
    Public Property ProgressMode As gssComponents.Controls.gssProgressBar.ProgressModes
    Public Property Min As Integer
    Public Property Max As Integer
    Public Property Value As Integer
    Public Property ShowOrHideLoading As LoadingVisibility

    ''' <summary>
    ''' Title and Detail stay Nothing here, ShowProgress stays False, and Min, Max and Value stay 0
    ''' rather than -1.
    ''' </summary>
    Public Sub New(LoadingVisibility As LoadingVisibility)
        ShowOrHideLoading = LoadingVisibility
    End Sub

    ''' <summary>
    ''' Min, Max and Value each default to -1 when omitted, not 0. Without ProgressVisible the
    ''' progress bar shows, running continuously.
    ''' </summary>
    Public Sub New(LoadingTitle As String, LoadingDetail As String, Optional ProgressVisible As Boolean = True, Optional ProgressMode As gssComponents.Controls.gssProgressBar.ProgressModes = gssComponents.Controls.gssProgressBar.ProgressModes.Continuous, Optional Min As Integer = -1, Optional Max As Integer = -1, Optional Value As Integer = -1)
        Me.Title = LoadingTitle
        Me.Detail = LoadingDetail
        Me.ShowProgress = ProgressVisible
        Me.ProgressMode = ProgressMode
        Me.Min = Min
        Me.Max = Max
        Me.Value = Value
    End Sub


End Class
