' Stand-in for the maker's BackOfficeClass assembly: ClsSaleReports only constructs CCategory.
Namespace BackOfficeClass.Configuration
    Public Class CCategory
    End Class
End Namespace
