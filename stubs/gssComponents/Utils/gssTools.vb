' Stand-in for the ERP vendor's gssComponents library: gssTools.
Namespace gssComponents.Utils

    ''' <summary>
    ''' Small shared helpers. A class rather than a Module so that its members do not leak
    ''' unqualified into every file that imports the namespace. Holds no state, so every member
    ''' is safe to call from any thread.
    ''' </summary>
    Public NotInheritable Class gssTools

        Private Sub New()
        End Sub

        ''' <summary>
        ''' True for Nothing, DBNull.Value and the empty string; False for everything else,
        ''' including strings made only of blanks.
        ''' </summary>
        Public Shared Function IsNullOrNothing(ByVal value As Object) As Boolean
            If value Is Nothing Then Return True
            If TypeOf value Is DBNull Then Return True
            Dim s As String = TryCast(value, String)
            If s IsNot Nothing AndAlso s.Length = 0 Then Return True
            Return False
        End Function

    End Class

End Namespace
