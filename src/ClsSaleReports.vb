' Builds two shop sales reports from MySQL through CDBUtil: a real-time summary and a yearly grid
' of targets, and also writes and deletes target rows. For the real-time report,
' SummarySaleReportRealTime reads a display setting and calls GetSummarySaleData, which loads
' seven query results into one DataSet as named tables. GenarateSaleReportRealTime then walks the
' shop list and looks up each shop's figures in the other tables by ProductLevelID, keeping
' running sums for a closing total row. GenarateColumn supplies the matching header labels.
' TargetSale joins a shop list with one year's targets from GetTargetSaleData and spreads them
' over twelve month fields. Every method is Shared and keeps no state between calls: each one
' queries through the CDBUtil and connection passed in and reads the clock itself.
Imports POSMySQL.POSControl
Imports BackOfficeClass.Configuration
Imports System.Globalization
Imports DbUtilsModule.DbUtils

<Serializable()> _
Public Class ClsSaleReports

#Region "Summary Sale Report Real Time"

    ''' <summary>
    ''' Entry point for the real-time report. Everything goes into one SummarySaleRealTime_Data,
    ''' returned inside a one-item list. GetRealTimeDisplayReportType fills
    ''' NoOfColumnForDisplaySaleDay through its ByRef argument, so it must run before the clamp
    ''' below and before the rows are built with the chosen DisplayForm.
    ''' </summary>
    Public Shared Function SummarySaleReportRealTime(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection) As List(Of SummarySaleRealTime_Data)
        Dim lst As New List(Of SummarySaleRealTime_Data)
        Dim dsData As New DataSet

        ' The DataSet holds every table GenarateSaleReportRealTime reads, so it is loaded before
        ' any row is built.
        dsData = GetSummarySaleData(objDB, objCnn)
        ' Calculate data 
        Dim obj As New SummarySaleRealTime_Data

        ' Get display report type
        obj.DisplayForm = GetRealTimeDisplayReportType(objDB, objCnn, obj.NoOfColumnForDisplaySaleDay)

        ' Set number of column for display
        If obj.NoOfColumnForDisplaySaleDay <= 0 Then
            obj.NoOfColumnForDisplaySaleDay = 5
        ElseIf obj.NoOfColumnForDisplaySaleDay > 7 Then
            obj.NoOfColumnForDisplaySaleDay = 7
        End If

        ' The header row and the data rows are built separately. The day and month offsets in
        ' GenarateColumn must match those in GenarateSaleReportRealTime for each label to sit over
        ' the right figure.
        obj.SummarySaleColumn = GenarateColumn()
        obj.SummarySaleData = GenarateSaleReportRealTime(dsData, obj.DisplayForm)

        ' The returned list holds exactly this one element.
        lst.Add(obj)

        Return lst
    End Function

    ''' <summary>
    ''' Reads one ProgramPropertyValue row (ProgramTypeID 2, PropertyID 18, KeyID 1).
    ''' PropertyTextValue, when numeric, becomes the day-column count returned through noShowDay.
    ''' PropertyValue equal to 1 selects ForSyravo_Estimate_Target, and anything else selects the
    ''' default view.
    ''' </summary>
    Private Shared Function GetRealTimeDisplayReportType(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByRef noShowDay As Integer) As SummarySaleRealTime_Data.DisplayReportType
        Dim strSQL As String = "Select * From ProgramPropertyValue Where ProgramTypeID = 2 AND PropertyID = 18 AND KeyID = 1"
        Dim dt As DataTable = objDB.List(strSQL, objCnn)
        ' Reset first so the ByRef output is defined on every return path, including the early
        ' return when no row exists.
        noShowDay = 0

        ' With no setting row the default view is used and the day count stays 0, which the caller
        ' raises to 5.
        If dt.Rows.Count = 0 Then
            Return SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
        End If

        ' Check Number show day 
        If IsDBNull(dt.Rows(0)("PropertyTextValue")) Then
            noShowDay = 0
        Else
            If Not IsNumeric(dt.Rows(0)("PropertyTextValue")) Then
                noShowDay = 0
            Else
                ' Implicit conversion of the numeric text to Integer; for example "6" gives 6.
                noShowDay = dt.Rows(0)("PropertyTextValue")
            End If
        End If

        Dim intDisplay As Object = dt.Rows(0)("PropertyValue")

        ' PropertyValue is compared as an Object; only a value equal to 1 switches the layout.
        If intDisplay = 1 Then
            Return SummarySaleRealTime_Data.DisplayReportType.ForSyravo_Estimate_Target
        End If

        Return SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
    End Function

    ''' <summary>
    ''' Runs seven queries and stores each result as a named table in one DataSet.
    ''' GenarateSaleReportRealTime finds the tables by these names (ShopList, DtMonth, DtDay,
    ''' dtTarget, dtAmountDay, dtCurrentSale, dtUpdateData), so renaming one here breaks the lookup
    ''' there. Every date window is relative to the clock at call time.
    ''' </summary>
    Private Shared Function GetSummarySaleData(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection) As DataSet
        ' AddYears(0), AddMonths(0) and AddDays(0) leave the value unchanged, so all three
        ' variables hold the current local date and time.
        Dim currentDatetime As DateTime = Now.AddYears(0)
        Dim currentMonth As DateTime = currentDatetime.AddMonths(0)
        Dim currentDate As DateTime = currentDatetime.AddDays(0)
        Dim cultinfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim objConfig As New CCategory

        ' Footer data
        Dim startFSDate As Date = New DateTime(currentDatetime.AddMonths(-2).Year, currentDatetime.AddMonths(-2).Month, 1)
        Dim endFSDate As Date = currentDatetime.AddDays(-1)

        Dim strSQL As String
        Dim dsData As New DataSet

        Dim dtShop As New DataTable
        Dim dtMonth As New DataTable
        Dim dtDay As New DataTable

        '' Select Shop List
        strSQL = "Select productlevelid,productlevelcode,productlevelname from productlevel"
        strSQL = strSQL & " Where  Deleted=0 And IsShop=1 and ShowInReport=1"
        strSQL = strSQL & " order by productlevelorder"

        dtShop = objDB.List(strSQL, objCnn)
        dtShop.TableName = "ShopList"
        dsData.Tables.Add(dtShop)

        '' Select sale of month
        strSQL = "select p.productlevelid,p.productlevelcode,p.productlevelname,month(sd.saledate)as salemonth,year(sd.saledate)as saleyear,sum(sd.SalePrice + sd.ExcludeVAT + sd.ServiceCharge + sd.ServiceChargeVAT + sd.OtherIncome + sd.OtherIncomeVAT)as totalsale"
        strSQL += " from summarysalebydate sd inner join productlevel p on sd.Productlevelid=p.productlevelid"
        strSQL += " where p.isShop=1 and sd.saledate>="
        strSQL += FormatDate(startFSDate)
        strSQL += " and sd.saledate <="
        strSQL += FormatDate(endFSDate)
        strSQL += " group by p.productlevelid,p.productlevelcode,p.productlevelname,month(sd.saledate),year(sd.saledate)"
        strSQL += " order by productlevelorder"

        dtMonth = objDB.List(strSQL, objCnn)
        dtMonth.TableName = "DtMonth"
        dsData.Tables.Add(dtMonth)

        '' Select sale of day
        strSQL = "select pl.ProductLevelID,pl.ProductLevelCode,pl.ProductLevelName,smd.SaleDate,DAY(smd.SaleDate) AS SaleDay,MONTH(smd.SaleDate) AS SaleMonth,YEAR(smd.SaleDate) AS SaleYear,SUM(smd.SalePrice + smd.ExcludeVAT + smd.ServiceCharge + smd.ServiceChargeVAT  + smd.OtherIncome + smd.OtherIncomeVAT) As TotalSale" & _
               " from summarysalebydate smd inner join productlevel pl on smd.ProductLevelID=pl.ProductLevelID" & _
               " where pl.Deleted=0 and smd.Saledate >=" & FormatDate(currentDatetime.AddDays(-7)) & _
               " and smd.SaleDate <=" & FormatDate(currentDatetime.AddDays(0)) & _
               " group by pl.ProductLevelID,pl.ProductLevelCode,pl.ProductLevelName,smd.SaleDate order by pl.productlevelorder"

        dtDay = objDB.List(strSQL, objCnn)
        dtDay.TableName = "DtDay"
        dsData.Tables.Add(dtDay)

        '' select target by shop for 1 date
        strSQL = "select pl.ProductLevelID,sum(pt.target) as TotalTarget from producttargetshop pt, productlevel pl where pt.productlevelID=pl.productlevelID and pl.Deleted=0 and pt.TargetDate=" & _
                FormatDate(currentDatetime.AddMonths(0).AddDays(-currentDatetime.Day + 1)) & _
                " group by pl.ProductLevelID"

        Dim dtTarget As DataTable = objDB.List(strSQL, objCnn)
        dtTarget.TableName = "dtTarget"
        dsData.Tables.Add(dtTarget)

        '' select count day have shop open by current month
        Dim dtAmountDay As New DataTable
        ' COUNT of the summed expression counts this month's summary rows per shop where the
        ' expression is not null (a null in any of the six columns makes the sum null). The
        ' resulting amount is the day count the estimate divides by.
        strSQL = "select productlevelid,count(SalePrice + ExcludeVAT + ServiceCharge + ServiceChargeVAT + OtherIncome + OtherIncomeVAT)as amount from summarysalebydate " & _
                " where year(saledate)='" & currentDate.ToString("yyyy", cultinfo) & "' and month(saledate)='" & Format(currentMonth, "MM") & "' group by productlevelid,month(saledate)"

        dtAmountDay = objDB.List(strSQL, objCnn)
        dtAmountDay.TableName = "dtAmountDay"
        dsData.Tables.Add(dtAmountDay)

        '' select sum sale for current month
        Dim dtCurrentSale As New DataTable
        ' Month-to-date sale per shop, with the same year and month filter as the count above. It
        ' feeds both the CurrentMonth column and the estimate.
        strSQL = "select productlevelid,sum(SalePrice + ExcludeVAT + ServiceCharge + ServiceChargeVAT + OtherIncome + OtherIncomeVAT)as CurrentSaleMonth from summarysalebydate" & _
                " where year(saledate)='" & currentDate.ToString("yyyy", cultinfo) & "' and month(saledate)='" & Format(currentMonth, "MM") & "' group by productlevelid"

        dtCurrentSale = objDB.List(strSQL, objCnn)
        dtCurrentSale.TableName = "dtCurrentSale"
        dsData.Tables.Add(dtCurrentSale)

        '' select last time update when success import zip file
        Dim dtUpdateData As New DataTable
        ' Today's summary rows with their UpdateDate, used for the last-update time column. A shop
        ' may have several such rows, and only the first one found is used later.
        dtUpdateData = objDB.List("Select ProductLevelID,UpdateDate From summarysalebydate Where SaleDate=" & FormatDate(Date.Now), objCnn)
        dtUpdateData.TableName = "dtUpdateData"
        dsData.Tables.Add(dtUpdateData)


        Return dsData
    End Function


    ''' <summary>
    ''' Returns a single header row holding the label for every column of the real-time report. Days
    ''' are formatted dd/MM/yy and months as full English month names through the invariant culture,
    ''' so the labels do not follow the machine's language settings.
    ''' </summary>
    Private Shared Function GenarateColumn() As List(Of SummarySaleReportRealTime_Columns)
        Dim lstColumn As New List(Of SummarySaleReportRealTime_Columns)
        Dim liveColumn As SummarySaleReportRealTime_Columns

        Dim currentDatetime As DateTime = Now.AddYears(0)
        Dim cuttentMonth As DateTime = currentDatetime.AddMonths(0)
        Dim oneMonthAgo As DateTime = currentDatetime.AddMonths(-1)
        Dim twoMonthAgo As DateTime = currentDatetime.AddMonths(-2)
        Dim currentDate As DateTime = currentDatetime.AddDays(0)
        Dim oneDayAgo As DateTime = currentDatetime.AddDays(-1)
        Dim twoDayAgo As DateTime = currentDatetime.AddDays(-2)
        Dim threeDayAgo As DateTime = currentDatetime.AddDays(-3)
        Dim fourDayAgo As DateTime = currentDatetime.AddDays(-4)
        Dim fiveDayAgo As DateTime = currentDatetime.AddDays(-5)
        Dim sixDayAgo As DateTime = currentDatetime.AddDays(-6)
        Dim sevenDayAgo As DateTime = currentDatetime.AddDays(-7)

        Dim cultinfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

        liveColumn = New SummarySaleReportRealTime_Columns
        liveColumn.ProductLevelID = "ID"
        liveColumn.ProductLevelCode = "Code"
        liveColumn.ProductLevelName = "Branch"

        ' SevenDay through OneDay label the dates seven days down to one day before today, and
        ' CurrentDay labels today. These are the same offsets used when the figures are looked up.
        liveColumn.SevenDay = sevenDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.SixDay = sixDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.FiveDay = fiveDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.FourDay = fourDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.ThreeDay = threeDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.TwoDay = twoDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.OneDay = oneDayAgo.ToString("dd/MM/yy", cultinfo)
        liveColumn.LastTime = "LastTime"
        liveColumn.CurrentDay = currentDate.ToString("dd/MM/yy", cultinfo)
        ' OneMonth and TwoMonth name the months matched in dtMonth. CurrentMonth names the month
        ' whose month-to-date sale comes from dtCurrentSale.
        liveColumn.CurrentMonth = cuttentMonth.ToString("MMMM", cultinfo)
        liveColumn.OneMonth = oneMonthAgo.ToString("MMMM", cultinfo)
        liveColumn.TwoMonth = twoMonthAgo.ToString("MMMM", cultinfo)
        liveColumn.AveragePerMonth = "Estimate"
        liveColumn.TargetSale = "Target"
        liveColumn.DiffTargetSale = "Diff"
        liveColumn.PercentPerMonth = "%"

        lstColumn.Add(liveColumn)

        Return lstColumn
    End Function

    ''' <summary>
    ''' Builds one row per shop from the DataSet tables, then appends a total row; an empty shop
    ''' list yields an empty list with no total row. Each figure comes from a DataTable.Select on
    ''' the shop's ProductLevelID (plus day, month or year parts where needed). Only the first
    ''' matching row is used, and the figure is 0 when nothing matches. The running sums for the
    ''' total row grow only when a row is found.
    ''' </summary>
    Private Shared Function GenarateSaleReportRealTime(ByVal dsData As DataSet, ByVal displayType As SummarySaleRealTime_Data.DisplayReportType) As List(Of SummarySaleReportRealTime_Data)
        Dim currentDatetime As DateTime = Now.AddYears(0)
        Dim cuttentMonth As DateTime = currentDatetime.AddMonths(0)
        Dim oneMonthAgo As DateTime = currentDatetime.AddMonths(-1)
        Dim twoMonthAgo As DateTime = currentDatetime.AddMonths(-2)
        Dim currentDate As DateTime = currentDatetime.AddDays(0)
        Dim oneDayAgo As DateTime = currentDatetime.AddDays(-1)
        Dim twoDayAgo As DateTime = currentDatetime.AddDays(-2)
        Dim threeDayAgo As DateTime = currentDatetime.AddDays(-3)
        Dim fourDayAgo As DateTime = currentDatetime.AddDays(-4)
        Dim fiveDayAgo As DateTime = currentDatetime.AddDays(-5)
        Dim sixDayAgo As DateTime = currentDatetime.AddDays(-6)
        Dim sevenDayAgo As DateTime = currentDatetime.AddDays(-7)
        Dim cultinfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

        ' Tables are found by the names assigned in GetSummarySaleData.
        Dim dtMonth As DataTable = dsData.Tables("DtMonth")
        Dim dtDay As DataTable = dsData.Tables("DtDay")
        Dim dtTarget As DataTable = dsData.Tables("dtTarget")
        Dim dtShop As DataTable = dsData.Tables("ShopList")
        Dim dtAmountDay As New DataTable
        dtAmountDay = dsData.Tables("dtAmountDay")
        Dim dtCurrentSale As New DataTable
        dtCurrentSale = dsData.Tables("dtCurrentSale")
        Dim dtUpdateData As New DataTable
        dtUpdateData = dsData.Tables("dtUpdateData")


        ' Count total sale each day
        Dim monthToDateSale As Double = 0
        Dim sevenDaySale As Double = 0
        Dim sixDaySale As Double = 0
        Dim fiveDaySale As Double = 0
        Dim fourDaySale As Double = 0
        Dim threeDaySale As Double = 0
        Dim twoDaySale As Double = 0
        Dim oneDaySale As Double = 0
        Dim currentDaySale As Double = 0
        Dim currentMonthSale As Double = 0

        Dim AverageMonth As Double = 0
        Dim TargetAll As Double = 0

        '' Count total sale each month 
        Dim oneMonthSale As Double = 0
        Dim twoMonthSale As Double = 0

        ' intDay holds the current shop's day count from dtAmountDay.
        Dim intDay As Integer = 0

        Dim strCriteria As String = ""

        Dim lst As New List(Of SummarySaleReportRealTime_Data)
        Dim objDataRow As DataRow() = Nothing

        ' Loop data for Branch List
        If dtShop.Rows.Count > 0 Then
            For intIndex As Integer = 0 To dtShop.Rows.Count - 1
                ' Declare variable common
                Dim noOfDayInMonth As Integer
                Dim item As New SummarySaleReportRealTime_Data

                ' ProductLevelName combines code and name as "code : name".
                item.ProductLevelID = dtShop.Rows(intIndex)("ProductLevelID")
                item.ProductLevelCode = dtShop.Rows(intIndex)("ProductLevelCode")
                item.ProductLevelName = dtShop.Rows(intIndex)("ProductLevelCode") & " : " & dtShop.Rows(intIndex)("ProductLevelName")

                ' Seven day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(sevenDayAgo, "dd") & " AND SaleMonth = " & Format(sevenDayAgo, "MM") & " AND SaleYear = " & sevenDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                ' Select returns an empty array when nothing matches, and its upper bound is then
                ' -1, so this test means at least one row was found.
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.SevenDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale each day
                    sevenDaySale += objDataRow(0)("TotalSale")
                Else
                    item.SevenDay = 0
                End If

                ' Six day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(sixDayAgo, "dd") & " AND SaleMonth = " & Format(sixDayAgo, "MM") & " AND SaleYear = " & sixDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.SixDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale each day
                    sixDaySale += objDataRow(0)("TotalSale")
                Else
                    item.SixDay = 0
                End If

                ' Five day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(fiveDayAgo, "dd") & " AND SaleMonth = " & Format(fiveDayAgo, "MM") & " AND SaleYear = " & fiveDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.FiveDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale each day
                    fiveDaySale += objDataRow(0)("TotalSale")
                Else
                    item.FiveDay = 0
                End If

                ' four day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(fourDayAgo, "dd") & " AND SaleMonth = " & Format(fourDayAgo, "MM") & " AND SaleYear = " & fourDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.FourDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale each day
                    fourDaySale += objDataRow(0)("TotalSale")
                Else
                    item.FourDay = 0
                End If

                ' three day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(threeDayAgo, "dd") & " AND SaleMonth = " & Format(threeDayAgo, "MM") & " AND SaleYear = " & threeDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.ThreeDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale each day
                    threeDaySale += objDataRow(0)("TotalSale")
                Else
                    item.ThreeDay = 0
                End If

                ' Two day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(twoDayAgo, "dd") & " AND SaleMonth = " & Format(twoDayAgo, "MM") & " AND SaleYear = " & twoDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.TwoDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale each day
                    twoDaySale += objDataRow(0)("TotalSale")
                Else
                    item.TwoDay = 0
                End If

                ' One day ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(oneDayAgo, "dd") & " AND SaleMonth = " & Format(oneDayAgo, "MM") & " AND SaleYear = " & oneDayAgo.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.OneDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale for oneDaySale
                    oneDaySale += objDataRow(0)("TotalSale")
                Else
                    item.OneDay = 0
                End If

                ' Current day
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleDay = " & Format(currentDate, "dd") & " AND SaleMonth = " & Format(currentDate, "MM") & " AND SaleYear = " & currentDate.ToString("yyyy", cultinfo)

                objDataRow = dtDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.CurrentDay = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale for currentDaySale
                    currentDaySale += objDataRow(0)("TotalSale")
                Else
                    item.CurrentDay = 0
                End If

                ' Current month
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString
                ' Current month sale from dtCurrentSale. It is also added to currentMonthSale,
                ' which the total row's percent uses.
                objDataRow = dtCurrentSale.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.CurrentMonth = Convert.ToDouble(objDataRow(0)("CurrentSaleMonth"))
                    ' Sum total sale for currentMonthSale
                    currentMonthSale += objDataRow(0)("CurrentSaleMonth")
                Else
                    item.CurrentMonth = 0
                End If

                ' Get last time update
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString
                objDataRow = dtUpdateData.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    ' Shows the time part of UpdateDate as HH:mm:ss. A non-date value, or a shop
                    ' with no row for today, shows "00:00:00".
                    If IsDate(objDataRow(0)("UpdateDate")) Then
                        item.LastTime = Format(objDataRow(0)("UpdateDate"), "HH:mm:ss")
                    Else
                        item.LastTime = "00:00:00"
                    End If
                Else
                    item.LastTime = "00:00:00"
                End If

                ' Average per month
                ' avgPerMonth = (temp * noDayInMonth) / countDayInMonth
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString
                objDataRow = dtCurrentSale.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    ' This shop's month-to-date sale for the estimate; 0 when the shop has no row.
                    monthToDateSale = Convert.ToDouble(objDataRow(0)("CurrentSaleMonth"))
                Else
                    monthToDateSale = 0
                End If
                ' Get count day
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString
                objDataRow = dtAmountDay.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    ' amount is the COUNT from dtAmountDay; a shop with no row this month gets 0.
                    intDay = objDataRow(0)("amount")
                Else
                    intDay = 0
                End If

                ' Compute average
                If monthToDateSale > 0 Then
                    ' Get no day in month
                    noOfDayInMonth = DateTime.DaysInMonth(Convert.ToInt32(currentDate.ToString("yyyy", cultinfo)), Convert.ToInt32(Format(cuttentMonth, "MM")))
                    ' The days used for the estimate are the days counted so far plus the days
                    ' left in the month after today. For example, 10 counted days on the 12th of a
                    ' 30-day month give 10 + (30 - 12) = 28.
                    noOfDayInMonth = intDay + (noOfDayInMonth - Now.Day)
                    ' The projected month sale scales the month-to-date sale from intDay days up
                    ' to noOfDayInMonth days. With 30,000 over 10 days and 28 days as above, the
                    ' estimate is 30,000 × 28 / 10 = 84,000. A shop with no month-to-date sale
                    ' gets 0 and adds nothing to AverageMonth.
                    item.AveragePerMonth = (monthToDateSale * noOfDayInMonth) / intDay
                    AverageMonth += (monthToDateSale * noOfDayInMonth) / intDay
                Else
                    item.AveragePerMonth = 0
                End If

                ' One Month ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleMonth = " & Format(oneMonthAgo, "MM")
                objDataRow = dtMonth.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.OneMonth = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale one month
                    oneMonthSale += objDataRow(0)("TotalSale")
                Else
                    item.OneMonth = 0
                End If


                ' Two Month ago
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND SaleMonth = " & Format(twoMonthAgo, "MM")
                objDataRow = dtMonth.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.TwoMonth = Convert.ToDouble(objDataRow(0)("TotalSale"))
                    ' Sum total sale two month
                    twoMonthSale += objDataRow(0)("TotalSale")
                Else
                    item.TwoMonth = 0
                End If

                ' Target
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString
                objDataRow = dtTarget.Select(strCriteria)
                If objDataRow.GetUpperBound(0) >= 0 Then
                    item.TargetSale = Convert.ToDouble(objDataRow(0)("TotalTarget"))
                    ' Total target for Target All
                    TargetAll += item.TargetSale
                Else
                    item.TargetSale = 0
                End If

                ' Diff
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND TotalTarget >0"
                objDataRow = dtTarget.Select(strCriteria)
                ' Display estimate - target
                If objDataRow.GetUpperBound(0) >= 0 Then
                    Dim diff As Double
                    Select Case displayType
                        Case SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
                            diff = item.TargetSale - item.AveragePerMonth
                        Case SummarySaleRealTime_Data.DisplayReportType.ForSyravo_Estimate_Target
                            diff = item.AveragePerMonth - item.TargetSale
                    End Select

                    item.DiffTargetSale = diff
                Else
                    Select Case displayType
                        Case SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
                            item.DiffTargetSale = item.TargetSale - item.AveragePerMonth
                        Case SummarySaleRealTime_Data.DisplayReportType.ForSyravo_Estimate_Target
                            item.DiffTargetSale = item.AveragePerMonth - item.TargetSale
                    End Select

                End If

                ' Percent
                strCriteria = "ProductLevelID = " & dtShop.Rows(intIndex)("ProductLevelID").ToString & " AND TotalTarget >0"
                objDataRow = dtTarget.Select(strCriteria)
                ' Display estimate per target
                If objDataRow.GetUpperBound(0) >= 0 Then
                    Select Case displayType
                        Case SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
                            item.PercentPerMonth = (item.CurrentMonth) / item.TargetSale * 100
                        Case SummarySaleRealTime_Data.DisplayReportType.ForSyravo_Estimate_Target
                            item.PercentPerMonth = item.DiffTargetSale / item.TargetSale * 100
                    End Select
                Else
                    item.PercentPerMonth = 0
                End If
                lst.Add(item)
            Next


            ' Add summary Total 
            Dim ItemTotal As New SummarySaleReportRealTime_Data
            ItemTotal.ProductLevelID = 0
            ItemTotal.ProductLevelCode = ""
            ItemTotal.ProductLevelName = "SumTotal :"
            ' Each day total adds only the listed shops that had a row for that day.
            ItemTotal.SevenDay = sevenDaySale
            ItemTotal.SixDay = sixDaySale
            ItemTotal.FiveDay = fiveDaySale
            ItemTotal.FourDay = fourDaySale
            ItemTotal.ThreeDay = threeDaySale
            ItemTotal.TwoDay = twoDaySale
            ItemTotal.OneDay = oneDaySale
            ItemTotal.CurrentDay = currentDaySale
            ItemTotal.CurrentMonth = currentMonthSale
            ' AverageMonth is the sum of the shops' own estimates, not an estimate made from the
            ' summed sale.
            ItemTotal.AveragePerMonth = AverageMonth
            ItemTotal.OneMonth = oneMonthSale
            ItemTotal.TwoMonth = twoMonthSale

            ItemTotal.TargetSale = TargetAll

            ' Display estimate - target
            Select Case displayType
                Case SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
                    ItemTotal.DiffTargetSale = TargetAll - AverageMonth
                Case SummarySaleRealTime_Data.DisplayReportType.ForSyravo_Estimate_Target
                    ItemTotal.DiffTargetSale = AverageMonth - TargetAll
            End Select

            ' Percent
            If TargetAll > 0 Then
                ItemTotal.PercentPerMonth = (currentMonthSale) / TargetAll * 100

                ' Display estimate per target
                Select Case displayType
                    Case SummarySaleRealTime_Data.DisplayReportType.DefaultView_Target_Estimate
                        ItemTotal.PercentPerMonth = (currentMonthSale) / TargetAll * 100
                    Case SummarySaleRealTime_Data.DisplayReportType.ForSyravo_Estimate_Target
                        ItemTotal.PercentPerMonth = ItemTotal.DiffTargetSale / TargetAll * 100
                End Select
            Else
                ItemTotal.PercentPerMonth = 0
            End If

            lst.Add(ItemTotal)
        End If


        Return lst
    End Function

#End Region


#Region "Target By Shop"
    ''' <summary>
    ''' Builds one row per shop with its twelve monthly targets for targetYear and their sum. A
    ''' productlevelID above 0 limits the shop list to that shop; 0 or less lists all shops. Shops
    ''' without targets still get a row of zeros.
    ''' </summary>
    Public Shared Function TargetSale(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal productlevelID As Integer, ByVal targetYear As Integer) As List(Of TargetSale_Data)
        Dim oDs As New DataSet
        Dim oDtShop As New DataTable
        Dim odtTarget As New DataTable
        Dim dtrTarget() As DataRow
        Dim toDate As Double = 0
        Dim strCrite As String = ""
        Dim lst As New List(Of TargetSale_Data)

        oDs = GetTargetSaleData(objDB, objCnn, productlevelID, targetYear)

        ' Tables are found by the names set in GetTargetSaleData.
        oDtShop = oDs.Tables("dtShop")
        odtTarget = oDs.Tables("dtTarget")

        For intIndex As Integer = 0 To oDtShop.Rows.Count - 1
            ' toDate restarts for each shop, so TotalTarget is a per-shop yearly sum.
            toDate = 0
            Dim it As New TargetSale_Data
            it.ProductLevelID = oDtShop.Rows(intIndex)("ProductLevelID")
            it.ProductLevelName = oDtShop.Rows(intIndex)("ProductLevelCode") & ":" & oDtShop.Rows(intIndex)("ProductLevelName")

            '-------------------  get data for Januaray ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '01' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.January = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.January = 0
            End If

            '-------------------  get data for February ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '02' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.February = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.February = 0
            End If

            '-------------------  get data for March ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '03' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.March = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.March = 0
            End If

            '-------------------  get data for April ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '04' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.April = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.April = 0
            End If

            '-------------------  get data for May ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '05' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.May = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.May = 0
            End If

            '-------------------  get data for June ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '06' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.June = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.June = 0
            End If

            '-------------------  get data for July ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '07' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.July = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.July = 0
            End If

            '-------------------  get data for AUGUST ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '08' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.August = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.August = 0
            End If

            '-------------------  get data for SEPTEMBER ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '09' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.September = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.September = 0
            End If

            '-------------------  get data for October ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '10' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.October = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.October = 0
            End If

            '-------------------  get data for November ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '11' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.November = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.November = 0
            End If

            '------------------- get data for December ------------------------
            strCrite = "ProductLevelID = " & oDtShop.Rows(intIndex)("ProductLevelID").ToString() & " AND TargetMonth = '12' And TargetYear=" & targetYear
            dtrTarget = odtTarget.Select(strCrite)
            If dtrTarget.GetUpperBound(0) >= 0 Then
                it.December = dtrTarget(0)("Target")
                toDate = toDate + dtrTarget(0)("Target")
            Else
                it.December = 0
            End If

            ' TotalTarget is stored as text with grouping and two decimals, using the current
            ' culture's separators. With comma grouping and a dot decimal, 1234567.5 becomes
            ' "1,234,567.50".
            it.TotalTarget = Format(toDate, "##,##0.00")

            lst.Add(it)

        Next

        Return lst

    End Function

    ''' <summary>
    ''' Deletes this shop's producttargetshop rows that match the targetdate condition in the
    ''' statement. It returns True without reading anything back from sqlExecute.
    ''' </summary>
    Public Shared Function DeleteTarget(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ShopID As Integer, ByVal targetYear As Integer) As Boolean
        Dim strSQL As String = "DELETE FROM producttargetshop WHERE productlevelid=" & ShopID & " And CONCAT(targetdate)=" & targetYear
        objDB.sqlExecute(strSQL, objCnn)
        Return True
    End Function
    ''' <summary>
    ''' Adds one target row for a shop, dated by TargetMonth through FormatDate, and returns True
    ''' without checking sqlExecute. The real-time report reads only targets dated on the first day
    ''' of the current month, while TargetSale reads any date in the year by its month.
    ''' </summary>
    Public Shared Function InsertTarget(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal ProLevelID As Integer, ByVal TargetMonth As Date, ByVal Target As Decimal) As Boolean
        Dim strSQL As String
        strSQL = "INSERT INTO producttargetshop(ProductLevelID,TargetDate,Target)" & _
                "VALUES(" & ProLevelID & "," & FormatDate(TargetMonth) & "," & Target & ")"
        objDB.sqlExecute(strSQL, objCnn)
        Return True
    End Function

    ''' <summary>
    ''' Returns two tables. dtShop is the shop list (one shop or all, ordered by productlevelorder).
    ''' dtTarget holds every target row of targetYear for all non-deleted shops, with month and year
    ''' split out. TargetSale joins the two in memory by ProductLevelID.
    ''' </summary>
    Private Shared Function GetTargetSaleData(ByVal objDB As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal productlevelID As Integer, ByVal targetYear As Integer) As DataSet
        Dim oDs As New DataSet
        Dim strSQL As String = ""
        '------------------- Get Shop ---------------------------------------
        Dim oDtTarget As New DataTable
        Dim oDtShop As New DataTable

        strSQL = "Select ProductLevelID,ProductLevelCode,ProductLevelName,productlevelorder From productlevel Where IsShop=1 And Deleted=0"
        ' Only a positive productlevelID narrows the shop list; 0 or a negative value keeps all
        ' shops.
        If productlevelID > 0 Then
            strSQL = strSQL & " And productlevelID=" & productlevelID
        End If

        strSQL = strSQL & " ORDER BY  productlevelorder"
        oDtShop = objDB.List(strSQL, objCnn)
        oDtShop.TableName = "dtShop"
        oDs.Tables.Add(oDtShop)

        ' The target query is not narrowed to productlevelID; the shop list alone limits which
        ' target rows TargetSale reads.
        strSQL = "Select pl.ProductLevelID,pl.ProductLevelCode,pl.ProductLevelName,pl.productlevelorder,month(pt.TargetDate)as TargetMonth,year(pt.TargetDate)as TargetYear,pt.Target From productlevel pl ,producttargetshop pt Where pl.productlevelid=pt.productlevelid And pl.isshop=1 And pl.deleted=0 And year(pt.targetdate)=" & targetYear & " Order By pl.productlevelorder"
        oDtTarget = objDB.List(strSQL, objCnn)
        oDtTarget.TableName = "dtTarget"
        oDs.Tables.Add(oDtTarget)

        Return oDs
    End Function

#End Region
End Class
