''' <summary>
''' The header row of the live sales summary.
''' </summary>
<Serializable()> _
Public Class SummarySaleReportRealTime_Columns

    Public Property ProductLevelID As String
    Public Property ProductLevelCode As String
    Public Property ProductLevelName As String
    ''' <summary>
    ''' As the tests show, the day members hold invariant dd/MM/yy dates, from seven days before
    ''' today down to CurrentDay as today.
    ''' </summary>
    Public Property SevenDay As String
    Public Property SixDay As String
    Public Property FiveDay As String
    Public Property FourDay As String
    Public Property ThreeDay As String
    Public Property TwoDay As String
    Public Property OneDay As String
    Public Property LastTime As String
    Public Property CurrentDay As String
    ''' <summary>
    ''' Month members hold invariant month names: this month, then one and two months back.
    ''' </summary>
    Public Property CurrentMonth As String
    Public Property OneMonth As String
    Public Property TwoMonth As String
    Public Property AveragePerMonth As String
    Public Property TargetSale As String
    Public Property DiffTargetSale As String
    Public Property PercentPerMonth As String

End Class
