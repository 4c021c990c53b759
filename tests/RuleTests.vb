Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSReportClass
Imports Layout = POSReportClass.SummarySaleRealTime_Data.DisplayReportType

' The rules that the four jobs rest on, each group through ClsSaleReports on the database.
Public Class RuleTests

    ''' <summary>
    ''' Read once when the class is first used and shared by every test, so each expected date and
    ''' day count comes from the same day.
    ''' </summary>
    Private Shared ReadOnly Today As Date = Date.Today
    Private Shared ReadOnly FirstOfMonth As New Date(Today.Year, Today.Month, 1)
    ' Days left in the month after today, the estimate's addend.
    Private Shared ReadOnly DaysLeft As Integer = Date.DaysInMonth(Today.Year, Today.Month) - Today.Day

    ''' <summary>
    ''' Runs the report job and fails unless it returns exactly one report.
    ''' </summary>
    Private Shared Function Report(ByVal cnn As MySqlConnection) As SummarySaleRealTime_Data
        Return ClsSaleReports.SummarySaleReportRealTime(New CDBUtil, cnn).Single()
    End Function

    ''' <summary>
    ''' The setting row's integer picks the layout, 1 giving ForSyravo_Estimate_Target and 0 or 2
    ''' the default; its text sets the day columns, 6 kept, 9 cut to 7, and NULL or non-numeric text
    ''' giving 5.
    ''' </summary>
    <Theory>
    <InlineData(1, "6", Layout.ForSyravo_Estimate_Target, 6)>
    <InlineData(0, "9", Layout.DefaultView_Target_Estimate, 7)>
    <InlineData(2, Nothing, Layout.DefaultView_Target_Estimate, 5)>
    <InlineData(0, "abc", Layout.DefaultView_Target_Estimate, 5)>
    Public Sub TheSettingRowSetsLayoutAndDayColumns(ByVal value As Integer, ByVal text As String, ByVal layout As Layout, ByVal days As Integer)
        Using cnn = OpenEmpty()
            ' CObj makes both branches Object so that a Nothing text goes in as NULL.
            Exec(cnn, "INSERT INTO ProgramPropertyValue VALUES (2, 18, 1, @p0, @p1)", value, If(text, CObj(DBNull.Value)))

            Dim result As SummarySaleRealTime_Data = Report(cnn)

            Assert.Equal(layout, result.DisplayForm)
            Assert.Equal(days, result.NoOfColumnForDisplaySaleDay)
        End Using
    End Sub

    ''' <summary>
    ''' Shop 1 sells 1000 against 4000, shop 2 sells 500 against a target of 0, in each layout.
    ''' </summary>
    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub DiffAndPercentFollowTheLayout(ByVal value As Integer)
        Using cnn = OpenEmpty()
            Exec(cnn, "INSERT INTO ProgramPropertyValue VALUES (2, 18, 1, @p0, NULL)", value)
            AddShop(cnn, 1, 1)
            AddShop(cnn, 2, 2)
            AddSale(cnn, 1, Today, 1000)
            AddSale(cnn, 2, Today, 500)
            AddTarget(cnn, 1, FirstOfMonth, 4000)
            AddTarget(cnn, 2, FirstOfMonth, 0)

            Dim rows As List(Of SummarySaleReportRealTime_Data) = Report(cnn).SummarySaleData

            Dim estimate1 As Double = 1000 * (1 + DaysLeft)
            Dim estimate2 As Double = 500 * (1 + DaysLeft)
            ' Layout 1: difference is estimate minus target and percent is that difference over
            ' target × 100.
            If value = 1 Then
                Assert.Equal(estimate1 - 4000, rows(0).DiffTargetSale)
                Assert.Equal((estimate1 - 4000) / 4000 * 100, rows(0).PercentPerMonth)
                ' With a target of 0, the difference is the whole estimate.
                Assert.Equal(estimate2, rows(1).DiffTargetSale)
                Assert.Equal(estimate1 + estimate2 - 4000, rows(2).DiffTargetSale)
                Assert.Equal((estimate1 + estimate2 - 4000) / 4000 * 100, rows(2).PercentPerMonth)
            Else
                ' Default layout: difference is target minus estimate and percent is month sales
                ' over target, 1000 / 4000 = 25 and for the total 1500 / 4000 = 37.5.
                Assert.Equal(4000 - estimate1, rows(0).DiffTargetSale)
                Assert.Equal(25, rows(0).PercentPerMonth)
                Assert.Equal(-estimate2, rows(1).DiffTargetSale)
                Assert.Equal(4000 - estimate1 - estimate2, rows(2).DiffTargetSale)
                Assert.Equal(37.5, rows(2).PercentPerMonth)
            End If
            ' A target of 0 gives percent 0 in both layouts rather than a division by zero.
            Assert.Equal(0, rows(1).PercentPerMonth)
        End Using
    End Sub

    ''' <summary>
    ''' Shop 1 sold 1000 today and 500 on another day, so n = 2 and the estimate is 750 × (2 + days
    ''' left), 16500 on the 10th of a 30-day month; shop 2's only sale falls last month and gives 0.
    ''' </summary>
    <Fact>
    Public Sub TheEstimateCountsTheDaysWithASummaryRow()
        ' Another day of this month: the 1st, or tomorrow when today is the 1st.
        Dim otherDay As Date = If(Today.Day > 1, FirstOfMonth, Today.AddDays(1))
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            AddShop(cnn, 2, 2)
            AddSale(cnn, 1, Today, 1000)
            AddSale(cnn, 1, otherDay, 500)
            AddSale(cnn, 2, FirstOfMonth.AddDays(-1), 700)

            Dim rows As List(Of SummarySaleReportRealTime_Data) = Report(cnn).SummarySaleData

            Assert.Equal(1500 * (2 + DaysLeft) / 2, rows(0).AveragePerMonth)
            Assert.Equal(0, rows(1).AveragePerMonth)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyShownShopsAreListedInTheirOrder()
        Using cnn = OpenEmpty()
            ' With no shops the list is empty, with no total row either.
            Assert.Empty(Report(cnn).SummarySaleData)

            ' Shops come in their order value, 2, 3, 1, then the total.
            AddShop(cnn, 1, 3)
            AddShop(cnn, 2, 1)
            AddShop(cnn, 3, 2)
            ' Shops 4 to 6 each fail one flag, not a shop, deleted or hidden, and none is listed.
            AddShop(cnn, 4, 0, isShop:=0)
            AddShop(cnn, 5, 0, deleted:=1)
            AddShop(cnn, 6, 0, showInReport:=0)

            Assert.Equal({2, 3, 1, 0}, Report(cnn).SummarySaleData.Select(Function(r) r.ProductLevelID))
        End Using
    End Sub

    <Fact>
    Public Sub TheTotalRowSumsTheShops()
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            AddShop(cnn, 2, 2)
            ' Both shops sell today, three days back, and on the 1st of each of the two months
            ' before; shop 2 alone also sells seven days back.
            For Each shop As Integer In {1, 2}
                AddSale(cnn, shop, Today, 100 * shop)
                AddSale(cnn, shop, Today.AddDays(-3), 200 * shop)
                AddSale(cnn, shop, FirstOfMonth.AddMonths(-1), 300 * shop)
                AddSale(cnn, shop, FirstOfMonth.AddMonths(-2), 400 * shop)
            Next
            AddSale(cnn, 2, Today.AddDays(-7), 500)

            Dim rows As List(Of SummarySaleReportRealTime_Data) = Report(cnn).SummarySaleData

            Dim total As SummarySaleReportRealTime_Data = rows(2)
            Assert.Equal(0, total.ProductLevelID)
            Assert.Equal("SumTotal :", total.ProductLevelName)
            ' Each column is checked nonzero so that the sum is tested on real amounts.
            For Each column As String In {"SevenDay", "ThreeDay", "CurrentDay", "CurrentMonth", "OneMonth", "TwoMonth", "AveragePerMonth"}
                Dim member = GetType(SummarySaleReportRealTime_Data).GetProperty(column)
                Assert.NotEqual(0, CDbl(member.GetValue(total)))
                Assert.Equal(CDbl(member.GetValue(rows(0))) + CDbl(member.GetValue(rows(1))), CDbl(member.GetValue(total)))
            Next
            ' No targets, so the default-layout difference is 0 minus the estimate and percent is
            ' 0.
            Assert.Equal(-total.AveragePerMonth, total.DiffTargetSale)
            Assert.Equal(0, total.PercentPerMonth)
        End Using
    End Sub

    <Fact>
    Public Sub EachDayLandsInItsOwnColumn()
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            ' Each day from today to seven days back gets its own amount, 100 × (days back + 1),
            ' so a day read from a neighbouring column shows up; all updates are at 20:15.
            For daysAgo As Integer = 0 To 7
                AddSale(cnn, 1, Today.AddDays(-daysAgo), 100 * (daysAgo + 1), Today.AddDays(-daysAgo).AddHours(20.25))
            Next

            Dim shop As SummarySaleReportRealTime_Data = Report(cnn).SummarySaleData(0)

            Assert.Equal({100.0, 200, 300, 400, 500, 600, 700, 800}, {shop.CurrentDay, shop.OneDay, shop.TwoDay, shop.ThreeDay, shop.FourDay, shop.FiveDay, shop.SixDay, shop.SevenDay})
            Assert.Equal("20:15:00", shop.LastTime)
        End Using
    End Sub

    <Fact>
    Public Sub TheHeaderRowIsTheSameInEveryCulture()
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        ' A culture with other date separators and month names shows the header ignores the
        ' current culture.
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Try
            Using cnn = OpenEmpty()
                Dim header As SummarySaleReportRealTime_Columns = Report(cnn).SummarySaleColumn.Single()

                Dim day As Func(Of Integer, String) = Function(daysAgo) Today.AddDays(-daysAgo).ToString("dd/MM/yy", CultureInfo.InvariantCulture)
                Dim month As Func(Of Integer, String) = Function(monthsAgo) CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(Today.AddMonths(-monthsAgo).Month)
                Assert.Equal({day(7), day(6), day(5), day(4), day(3), day(2), day(1), day(0)}, {header.SevenDay, header.SixDay, header.FiveDay, header.FourDay, header.ThreeDay, header.TwoDay, header.OneDay, header.CurrentDay})
                Assert.Equal({month(0), month(1), month(2)}, {header.CurrentMonth, header.OneMonth, header.TwoMonth})
            End Using
        Finally
            ' Restores the culture so later tests are unaffected.
            CultureInfo.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub TargetSaleListsTheChosenShopsForThatYearOnly()
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            AddShop(cnn, 2, 2)
            AddShop(cnn, 3, 3, deleted:=1)
            AddShop(cnn, 4, 4, showInReport:=0)
            AddTarget(cnn, 1, New Date(Today.Year, 3, 1), 100)
            AddTarget(cnn, 1, New Date(Today.Year - 1, 3, 1), 999)

            ' Shop 0 lists every shop not deleted, hidden shop 4 included, deleted shop 3 left
            ' out.
            Assert.Equal({1, 2, 4}, ClsSaleReports.TargetSale(New CDBUtil, cnn, 0, Today.Year).Select(Function(r) r.ProductLevelID))
            Dim shop As TargetSale_Data = ClsSaleReports.TargetSale(New CDBUtil, cnn, 1, Today.Year).Single()
            Assert.Equal(100, shop.March)
            ' Only this year's 100 counts; last year's 999 is left out.
            Assert.Equal("100.00", shop.TotalTarget)
        End Using
    End Sub

    <Fact>
    Public Sub TwoTargetsForOneMonthCountOnceInTheListAndTwiceInTheReport()
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        Using cnn = OpenEmpty()
            AddShop(cnn, 1, 1)
            AddTarget(cnn, 1, FirstOfMonth, 1000)
            AddTarget(cnn, 1, FirstOfMonth, 500)

            ' The list shows only one of the two targets, either one, while the report adds both
            ' to 1500.
            Assert.Contains(ClsSaleReports.TargetSale(New CDBUtil, cnn, 1, Today.Year).Single().TotalTarget, {"1,000.00", "500.00"})
            Assert.Equal(1500, Report(cnn).SummarySaleData(0).TargetSale)
        End Using
    End Sub

End Class
