Imports System.Globalization
Imports POSMySQL.POSControl
Imports POSReportClass

' One test a job, each through ClsSaleReports and CDBUtil on the database.
Public Class JobTests

    ''' <summary>
    ''' Shop 1 sells 1000 today, updated at 09:30, against a 20000 target; shop 2 sells nothing.
    ''' </summary>
    <Fact>
    Public Sub SummarySaleReportRealTimeListsEachShopAndTheTotal()
        Dim today As Date = Date.Today
        Dim firstOfMonth As New Date(today.Year, today.Month, 1)
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            AddShop(cnn, 2, 2)
            AddSale(cnn, 1, today, 1000, today.AddHours(9.5))
            AddTarget(cnn, 1, firstOfMonth, 20000)

            ' Single fails the test unless the job returns exactly one report.
            Dim report As SummarySaleRealTime_Data = ClsSaleReports.SummarySaleReportRealTime(New CDBUtil, cnn).Single()

            Assert.Equal(SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate, report.DisplayForm)
            Assert.Equal(5, report.NoOfColumnForDisplaySaleDay)
            Assert.Equal(today.ToString("dd/MM/yy", CultureInfo.InvariantCulture), report.SummarySaleColumn.Single().CurrentDay)
            ' Shops come in order with the total row last, marked by ID 0.
            Assert.Equal({1, 2, 0}, report.SummarySaleData.Select(Function(r) r.ProductLevelID))

            ' Estimate with sales on one day: that day's 1000 times today plus the days left, so
            ' 1000 × 21 = 21000 on the 10th of a 30-day month.
            Dim estimate As Double = 1000 * (1 + Date.DaysInMonth(today.Year, today.Month) - today.Day)
            Dim shop As SummarySaleReportRealTime_Data = report.SummarySaleData(0)
            Assert.Equal("S1 : Shop 1", shop.ProductLevelName)
            Assert.Equal(1000, shop.CurrentDay)
            Assert.Equal(1000, shop.CurrentMonth)
            Assert.Equal("09:30:00", shop.LastTime)
            Assert.Equal(estimate, shop.AveragePerMonth)
            ' In the default layout the difference is target minus estimate.
            Assert.Equal(20000 - estimate, shop.DiffTargetSale)
            ' Percent is month sales over target: 1000 / 20000 × 100 = 5.
            Assert.Equal(5, shop.PercentPerMonth)

            ' A shop without sales still gets a row, its time 00:00:00 and its sales 0.
            Assert.Equal("00:00:00", report.SummarySaleData(1).LastTime)
            Assert.Equal(0, report.SummarySaleData(1).CurrentMonth)

            Dim total As SummarySaleReportRealTime_Data = report.SummarySaleData(2)
            Assert.Equal("SumTotal :", total.ProductLevelName)
            Assert.Equal(1000, total.CurrentMonth)
            Assert.Equal(estimate, total.AveragePerMonth)
            ' The total's target is the sum of the shop targets, here shop 1's alone.
            Assert.Equal(20000, total.TargetSale)
        End Using
    End Sub

    <Fact>
    Public Sub TargetSaleListsTheTwelveMonthsOfAYear()
        ' The invariant culture fixes TotalTarget's grouping comma and decimal point.
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        Dim year As Integer = Date.Today.Year
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            AddTarget(cnn, 1, New Date(year, 1, 1), 1000)
            AddTarget(cnn, 1, New Date(year, 12, 1), 1234567.5D)

            Dim shop As TargetSale_Data = ClsSaleReports.TargetSale(New CDBUtil, cnn, 0, year).Single()

            ' Unlike the report's Code : Name, this list joins code and name with a bare colon.
            Assert.Equal("S1:Shop 1", shop.ProductLevelName)
            Assert.Equal(1000, shop.January)
            Assert.Equal(0, shop.June)
            Assert.Equal(1234567.5, shop.December)
            ' TotalTarget is text: 1000 + 1234567.5 = 1235567.5, grouped and with two decimals;
            ' months without a target read 0.
            Assert.Equal("1,235,567.50", shop.TotalTarget)
        End Using
    End Sub

    <Fact>
    Public Sub InsertTargetAddsTheShopsTarget()
        Dim month As New Date(Date.Today.Year, Date.Today.Month, 1)
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)

            Assert.True(ClsSaleReports.InsertTarget(New CDBUtil, cnn, 1, month, 2500.5D))

            ' Read back directly to check the stored row, not through TargetSale.
            Dim rows As DataTable = New CDBUtil().List("SELECT ProductLevelID, TargetDate, Target FROM producttargetshop", cnn)
            Assert.Equal(1, rows.Rows.Count)
            Assert.Equal(1, CInt(rows.Rows(0)("ProductLevelID")))
            Assert.Equal(month, CDate(rows.Rows(0)("TargetDate")))
            Assert.Equal(2500.5D, CDec(rows.Rows(0)("Target")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteTargetRemovesThatShopsYear()
        Dim year As Integer = Date.Today.Year
        Using cnn = OpenEmpty()
            ' Shop 1 has two targets this year and one last year, shop 2 one this year; only shop
            ' 1's targets for this year should go.
            AddTarget(cnn, 1, New Date(year, 3, 1), 100)
            AddTarget(cnn, 1, New Date(year, 11, 1), 100)
            AddTarget(cnn, 1, New Date(year - 1, 3, 1), 200)
            AddTarget(cnn, 2, New Date(year, 3, 1), 300)

            Assert.True(ClsSaleReports.DeleteTarget(New CDBUtil, cnn, 1, year))

            Dim rows As DataTable = New CDBUtil().List("SELECT Target FROM producttargetshop ORDER BY Target", cnn)
            ' What survives is last year's 200 for shop 1 and shop 2's 300.
            Assert.Equal({200D, 300D}, rows.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("Target"))))
        End Using
    End Sub

End Class
