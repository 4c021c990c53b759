' Does the back office's part for one job of ClsSaleReports: opens the connection named by the
' setting POS_CONNECTION, runs the job and prints what came back.
Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSReportClass

Module Program

    ''' <summary>
    ''' Returns 1 when no job or an unknown job is named and 0 after a job completes; a malformed
    ''' number, date or amount in args throws from CInt, Date.ParseExact or Decimal.Parse instead of
    ''' giving a code.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: report | targets YEAR [SHOPID] | add-target SHOPID YYYY-MM-DD AMOUNT | delete-target SHOPID YEAR")
            Return 1
        End If

        ' POS_CONNECTION, when set, replaces the built-in local connection string; the connection
        ' is opened once and every job runs on it until Using closes it.
        Using objCnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POS_CONNECTION"), "Server=127.0.0.1;Database=pos;User ID=pos;Password=pos"))
            objCnn.Open()
            Dim objDB As New CDBUtil

            Select Case args(0)
                Case "report"
                    ' Only the first element of the returned list is used; its header row prints
                    ' first, then the shop rows with the total row last.
                    Dim report As SummarySaleRealTime_Data = ClsSaleReports.SummarySaleReportRealTime(objDB, objCnn)(0)
                    Console.WriteLine("Layout: " & report.DisplayForm.ToString() & ", day columns: " & report.NoOfColumnForDisplaySaleDay)
                    PrintRow(report.SummarySaleColumn(0))
                    For Each row As SummarySaleReportRealTime_Data In report.SummarySaleData
                        PrintRow(row)
                    Next
                Case "targets"
                    ' Without SHOPID the shop is 0, which in the tests lists every shop that is
                    ' not deleted.
                    Dim shopID As Integer = If(args.Length > 2, CInt(args(2)), 0)
                    For Each row As TargetSale_Data In ClsSaleReports.TargetSale(objDB, objCnn, shopID, CInt(args(1)))
                        PrintRow(row)
                    Next
                Case "add-target"
                    ' The invariant culture keeps the date at yyyy-MM-dd and the amount's decimal
                    ' point at '.' whatever the machine's culture.
                    ClsSaleReports.InsertTarget(objDB, objCnn, CInt(args(1)), Date.ParseExact(args(2), "yyyy-MM-dd", CultureInfo.InvariantCulture), Decimal.Parse(args(3), CultureInfo.InvariantCulture))
                    Console.WriteLine("Target added.")
                Case "delete-target"
                    ClsSaleReports.DeleteTarget(objDB, objCnn, CInt(args(1)), CInt(args(2)))
                    Console.WriteLine("Targets deleted.")
                Case Else
                    Console.WriteLine("unknown job: " & args(0))
                    Return 1
            End Select
        End Using
        Return 0
    End Function

    ' Prints every member of a row, in the order the class declares them.
    Private Sub PrintRow(ByVal row As Object)
        Console.WriteLine(String.Join(" | ", row.GetType().GetProperties().Select(Function(p) p.GetValue(row))))
    End Sub

End Module
