''' <summary>
''' What SummarySaleReportRealTime returns: the layout, the day-column count, the header row and
''' the shop rows with the total row.
''' </summary>
<Serializable()> _
Public Class SummarySaleRealTime_Data

    Public Enum DisplayReportType
        DefaultView_Target_Estimate
        ForSyravo_Estimate_Target
    End Enum

    Public Property DisplayForm As DisplayReportType
    Public Property NoOfColumnForDisplaySaleDay As Integer
    Public Property SummarySaleColumn As List(Of SummarySaleReportRealTime_Columns)
    Public Property SummarySaleData As List(Of SummarySaleReportRealTime_Data)

End Class
