''' <summary>
''' One shop row, or the total row, of the live sales summary.
''' </summary>
<Serializable()> _
Public Class SummarySaleReportRealTime_Data

    ''' <summary>
    ''' 0 for the total row, which comes after the shop rows.
    ''' </summary>
    Public Property ProductLevelID As Integer
    Public Property ProductLevelCode As String
    Public Property ProductLevelName As String
    Public Property SevenDay As Double
    Public Property SixDay As Double
    Public Property FiveDay As Double
    Public Property FourDay As Double
    Public Property ThreeDay As Double
    Public Property TwoDay As Double
    Public Property OneDay As Double
    ''' <summary>
    ''' Time of the latest update as HH:mm:ss, or 00:00:00 for a shop with no sale.
    ''' </summary>
    Public Property LastTime As String
    Public Property CurrentDay As Double
    Public Property CurrentMonth As Double
    Public Property OneMonth As Double
    Public Property TwoMonth As Double
    ''' <summary>
    ''' Month sales over the n days that have a row, times n plus the days left: 1000 sold on one
    ''' day, the 10th of a 30-day month, gives 21000.
    ''' </summary>
    Public Property AveragePerMonth As Double
    Public Property TargetSale As Double
    Public Property DiffTargetSale As Double
    Public Property PercentPerMonth As Double

End Class
