' Stand-in for the maker's DbUtilsModule assembly: FormatDate gives the quoted SQL date literal
' that ClsSaleReports splices into its queries, e.g. '2026-05-01'.
Namespace DbUtilsModule
    Public Module DbUtils

        Public Function FormatDate(ByVal d As Date) As String
            Return "'" & d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function

    End Module
End Namespace
