' Orders controls by calling CompareTo on their Tag values, so each Tag must be non-Nothing.
Imports System.Collections

Public Class ControlSortByTag
    Implements IComparer(Of Control)

    Public Function Compare(ByVal x As Control, ByVal y As Control) As Integer Implements IComparer(Of Control).Compare
        Return x.Tag.CompareTo(y.Tag)
    End Function

End Class
