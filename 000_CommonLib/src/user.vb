''' <summary>
''' The user who is logged on, with the rights of his user group.
''' </summary>
Partial Public Class user

    Public Shared Property UserID As Guid
    Public Shared Property UserName As String = ""
    Public Shared Property UserGroupID As Guid
    Public Shared Property Administrator As Boolean
    ''' <summary>The user sees every item except those of the groups denied to his user group.</summary>
    Public Shared Property EveryThingExceptThis As Boolean
    Public Shared Property ForbiddenIsAllowed As Boolean
    Public Shared Property CanAddFavorites As Boolean
    Public Shared Property PrivateItem As Boolean
    Public Shared Property ForBiddenWebsites As New List(Of String)
    Public Shared Property ForBiddenWords As New List(Of String)

End Class
