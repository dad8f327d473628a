''' <summary>
''' Makes IDs comparable whatever form they come in.
''' </summary>
Public Class ClsGuid

    ''' <summary>
    ''' The ID as the standard Guid text (lower case, no braces), from a Guid or from its text in any
    ''' form Guid accepts. Nothing, DBNull or other text throws.
    ''' </summary>
    Public Shared Function ToGuid(ByVal Value As Object) As String
        Return New Guid(Convert.ToString(Value)).ToString
    End Function

End Class
