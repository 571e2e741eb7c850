' Builds a reorder report for a pharmacy store. For a chosen date and category, it totals item
' quantities over three look-back windows, sets them beside on-hand and pharmacy quantities, and
' shows in a repeater how far stock falls below a selected level. The window lengths, in days,
' come from stored parameters. Page_Load fills the date and the three day counts once, and
' btnShow_Click reads those fields back on postback, so the parameter load must run before a
' report can be built. Every table comes from the business-layer object, and failures are logged
' and reported through a client-side error script.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web

Partial Class PharmacyStore_SalesPosition
    Inherits System.Web.UI.Page

    Public InveDecimal As Integer
    Public QtyDecimal As Integer
    ''' <summary>
    ''' Helper used here for date parsing, writing the log file and registering client script.
    ''' </summary>
    Dim _genFn As New GenFunction
    ''' <summary>
    ''' Business-layer object that supplies the parameter row and every sales and stock table the
    ''' report combines.
    ''' </summary>
    Dim objBLL As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first request fills the fields; on postbacks the user's edited date and day
        ' counts are kept and read by btnShow_Click.
        If Page.IsPostBack = False Then
            ' The date is written as dd/MM/yyyy with the invariant culture because btnShow_Click
            ' parses it back with that exact pattern.
            txtDate.Value = DateTime.Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            FillDetails()
        End If
    End Sub

    ''' <summary>
    ''' Shortens a value for display. Database nulls become an empty string, values whose trimmed
    ''' text is longer than 16 characters are cut to the first 16 characters, and shorter values are
    ''' returned as they are. For example, "Paracetamol 500mg tablet" becomes "Paracetamol 500m".
    ''' </summary>
    Protected Function TrimString(ByVal Val As Object) As String
        If IsDBNull(Val) Then
            TrimString = ""
        Else
            ' The length test uses the trimmed text but the cut uses the original, so leading
            ' spaces count toward the 16 kept characters. The original is never shorter than its
            ' trimmed form, so Substring cannot run past the end.
            If Val.ToString().Trim().Length > 16 Then
                TrimString = Val.ToString().Substring(0, 16)
            Else
                TrimString = Val
            End If
        End If
    End Function


    ''' <summary>
    ''' Loads the three day counts that set the minimum, medium and maximum look-back windows used
    ''' by btnShow_Click.
    ''' </summary>
    Private Sub FillDetails()
        Try
            Dim dtList As DataTable = objBLL.GetStoreParameters()
            ' Only the first parameter row is read. An empty table makes Rows(0) throw, so control
            ' goes to the Catch below and the fields are not filled.
            txtMinimum.Value = dtList.Rows(0)("psn_min")
            txtMedium.Value = dtList.Rows(0)("psn_med")
            txtMaximum.Value = dtList.Rows(0)("psn_max")
        Catch ex As Exception
            ' Logs the method name, the message and the requested URL, then asks the browser to
            ' show an error dialog.
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Error','Failed to load List ');", True)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Builds the report when Show is clicked. The chosen date ends all three windows. Each
    ''' window's sales are fetched for the category, and the item codes of the minimum window drive
    ''' one report row each. Stock and sales quantities are then looked up per code, and a reorder
    ''' amount is computed from the selected level.
    ''' </summary>
    Protected Sub btnShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShow.Click
        Try
            Dim dtMinimumData As New DataTable
            Dim dtMediumData As New DataTable
            Dim dtMaximumData As New DataTable
            Dim dtStoreIssue As New DataTable
            Dim dtPharmacy As New DataTable
            Dim dtDistinctItms As New DataTable
            Dim dtRept As DataTable
            Dim dtTempRept As DataTable
            Dim dtTemp As DataTable


            Dim dtTochk As DateTime

            Dim fromDateEnd As DateTime
            Dim fromDateEndMed As DateTime
            Dim fromDateEndMin As DateTime

            ' Parses the date with the same dd/MM/yyyy pattern Page_Load writes; the result is the
            ' shared end date of every window.
            _genFn.ConvertToDate(txtDate.Value, dtTochk, "dd/MM/yyyy")
            ' Unbinding first means that a missing category, an exception or a Nothing minimum
            ' result leaves an empty list rather than the previous report.
            rptSalesList.DataSource = Nothing
            rptSalesList.DataBind()


            ' Only the visible category text is checked here; the data calls below are passed
            ' hidCategoryCode instead.
            If txtCategory.Text = "" Then
                _genFn.RunScript(Me, "ShowError('Warning','Please Select a Category ');", False)
            Else
                ' Value "2" takes window sales from GetSalesMedicineOnDates; any other value takes
                ' them from GetSalesPharmacyMedicineOnDates. Both branches otherwise build the
                ' same table.
                If cmbSalesPosition.Value = "2" Then
                    '--------------------------------------------------Pharmacy issue
                    'MINIMUM 
                    If Convert.ToInt32(txtMinimum.Value.Trim()) > 0 Then
                        ' The window starts that many days before the chosen date, so a date on
                        ' the 20th with a minimum of 7 gives a start on the 13th. The
                        ' Convert.ToInt32 test throws on non-numeric text, which sends control to
                        ' the Catch.
                        fromDateEndMin = dtTochk.AddDays(Val(txtMinimum.Value.Trim()) * -1)
                    Else
                        fromDateEndMin = dtTochk.AddDays(Val(txtMinimum.Value.Trim()) * -1)
                    End If

                    ' Later lookups read only the first row for each item code, using ITC_DESC as
                    ' the name and sin_qty as the window's quantity.
                    dtMinimumData = objBLL.GetSalesMedicineOnDates(fromDateEndMin, dtTochk, hidCategoryCode.Value)
                    '-----------end

                    'MEDIUM
                    If Convert.ToInt32(txtMedium.Value.Trim()) > 0 Then
                        fromDateEndMed = dtTochk.AddDays(Val(txtMedium.Value.Trim()) * -1)
                    Else
                        fromDateEndMed = dtTochk.AddDays(Val(txtMedium.Value.Trim()) * -1)
                    End If
                    dtMediumData = objBLL.GetSalesMedicineOnDates(fromDateEndMed, dtTochk, hidCategoryCode.Value)
                    '----------------end
                    'maximum
                    If Convert.ToInt32(txtMaximum.Value.Trim()) > 0 Then

                        fromDateEnd = dtTochk.AddDays(Val(txtMaximum.Value.Trim()) * -1)

                    Else
                        fromDateEnd = dtTochk.AddDays(Val(txtMaximum.Value.Trim()) * -1)
                    End If
                    dtMaximumData = objBLL.GetSalesMedicineOnDates(fromDateEnd, dtTochk, hidCategoryCode.Value)
                    '----------------end
                    dtStoreIssue = objBLL.GetStoreIssueSales(hidCategoryCode.Value)
                    ' This table feeds the Pharmacy column and the one above feeds QOH, both from
                    ' their qty column; neither depends on the date.
                    dtPharmacy = objBLL.GetPharmacyStoreSales(hidCategoryCode.Value)
                    Dim dndtCon As New DataView
                    ' Only a Nothing minimum table stops the report; an empty one binds an empty
                    ' list.
                    If Not IsNothing(dtMinimumData) Then
                        dndtCon = dtMinimumData.DefaultView
                        ' Report rows come only from the distinct item codes of the minimum
                        ' window, so an item sold only within the medium or maximum window gets no
                        ' row.
                        dtDistinctItms = dndtCon.ToTable(True, "IT_CODE")

                        dtRept = New DataTable

                        ' These columns have no declared type, so they hold strings, and the
                        ' reorder step below converts them back to Decimal.
                        dtRept.Columns.Add("Medicine Name")
                        dtRept.Columns.Add("QOH")
                        dtRept.Columns.Add("Pharmacy")
                        dtRept.Columns.Add("Minimum")
                        dtRept.Columns.Add("Medium")
                        dtRept.Columns.Add("Maximum")
                        dtRept.Columns.Add("ReOrder")

                        Dim intCnt As Integer

                        ' Each pass appends exactly one row, so row intCnt of dtRept always
                        ' matches distinct item intCnt; all the indexing below relies on that.
                        For intCnt = 0 To dtDistinctItms.Rows.Count - 1

                            dtRept.Rows.Add()

                            dtTemp = New DataTable
                            ' Each lookup filters by the trimmed item code, copies the matches
                            ' into a new table and reads only its first row; a code with no match
                            ' gets 0.
                            If dtStoreIssue.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtStoreIssue.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtRept.Rows(intCnt)("QOH") = dtTemp.Rows(0)("qty")
                            Else
                                dtRept.Rows(intCnt)("QOH") = 0
                            End If
                            ' Clear empties only the copied table, so the source tables are not
                            ' affected.
                            dtTemp.Clear()
                            If dtMinimumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtMinimumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtRept.Rows(intCnt)("Medicine Name") = dtTemp.Rows(0)("ITC_DESC")
                                dtRept.Rows(intCnt)("Minimum") = dtTemp.Rows(0)("sin_qty")
                            Else
                                dtRept.Rows(intCnt)("Medicine Name") = ""
                                dtRept.Rows(intCnt)("Minimum") = 0
                            End If
                            dtTemp.Clear()
                            If dtMediumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtMediumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtRept.Rows(intCnt)("Medium") = dtTemp.Rows(0)("sin_qty")
                            Else
                                dtRept.Rows(intCnt)("Medium") = 0
                            End If
                            dtTemp.Clear()
                            If dtMaximumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtMaximumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtRept.Rows(intCnt)("Maximum") = dtTemp.Rows(0)("sin_qty")
                            Else
                                dtRept.Rows(intCnt)("Maximum") = 0
                            End If
                            dtTemp.Clear()
                            If dtPharmacy.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtPharmacy.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtRept.Rows(intCnt)("Pharmacy") = dtTemp.Rows(0)("qty")
                            Else
                                dtRept.Rows(intCnt)("Pharmacy") = 0
                            End If
                            ' ReOrder is the selected level minus QOH, but only when the level is
                            ' higher. A Minimum of 120 against a QOH of 45 gives 75, while a QOH
                            ' of 150 leaves ReOrder blank. If no option is selected, no row gets a
                            ' value.
                            Dim dcqoh As Decimal = Convert.ToDecimal(dtRept.Rows(intCnt)("QOH"))
                            ' The options are tested in the order minimum, maximum, medium, so the
                            ' first checked one decides the level.
                            If radMinimum.Checked = True Then
                                Dim dcMinimum As Decimal = Convert.ToDecimal(dtRept.Rows(intCnt)("Minimum"))
                                If dcMinimum > dcqoh Then

                                    dtRept.Rows(intCnt)("ReOrder") = dcMinimum - dcqoh
                                End If
                            ElseIf radMaximum.Checked = True Then
                                Dim dcMaximum As Decimal = Convert.ToDecimal(dtRept.Rows(intCnt)("Maximum"))
                                If dcMaximum > dcqoh Then

                                    dtRept.Rows(intCnt)("ReOrder") = dcMaximum - dcqoh
                                End If
                            ElseIf radMedium.Checked = True Then
                                Dim dcMedium As Decimal = Convert.ToDecimal(dtRept.Rows(intCnt)("Medium"))
                                If dcMedium > dcqoh Then

                                    dtRept.Rows(intCnt)("ReOrder") = dcMedium - dcqoh
                                End If
                            End If
                        Next

                        ' Binding happens only after every row is complete, so the repeater never
                        ' shows a partial table.
                        rptSalesList.DataSource = dtRept
                        rptSalesList.DataBind()
                    End If

                Else

                    'PHARMACY SALES

                    'MINIMUM 
                    If Convert.ToInt32(txtMinimum.Value.Trim()) > 0 Then
                        ' The window arithmetic is the same as in the other branch; only the data
                        ' source for the three windows differs.
                        fromDateEndMin = dtTochk.AddDays(Val(txtMinimum.Value.Trim()) * -1)
                    Else
                        fromDateEndMin = dtTochk.AddDays(Val(txtMinimum.Value.Trim()) * -1)
                    End If

                    ' Pharmacy-side sales for each window; they must expose the same IT_CODE,
                    ' ITC_DESC and sin_qty columns that the loop below reads.
                    dtMinimumData = objBLL.GetSalesPharmacyMedicineOnDates(fromDateEndMin, dtTochk, hidCategoryCode.Value)
                    '-----------end

                    'MEDIUM
                    If Convert.ToInt32(txtMedium.Value.Trim()) > 0 Then
                        fromDateEndMed = dtTochk.AddDays(Val(txtMedium.Value.Trim()) * -1)
                    Else
                        fromDateEndMed = dtTochk.AddDays(Val(txtMedium.Value.Trim()) * -1)
                    End If
                    dtMediumData = objBLL.GetSalesPharmacyMedicineOnDates(fromDateEndMed, dtTochk, hidCategoryCode.Value)
                    '----------------end
                    'maximum
                    If Convert.ToInt32(txtMaximum.Value.Trim()) > 0 Then

                        fromDateEnd = dtTochk.AddDays(Val(txtMaximum.Value.Trim()) * -1)

                    Else
                        fromDateEnd = dtTochk.AddDays(Val(txtMaximum.Value.Trim()) * -1)
                    End If
                    dtMaximumData = objBLL.GetSalesPharmacyMedicineOnDates(fromDateEnd, dtTochk, hidCategoryCode.Value)
                    '----------------end
                    dtStoreIssue = objBLL.GetStoreIssueSales(hidCategoryCode.Value)
                    ' Stock tables are the same as in the other branch, so QOH and Pharmacy mean
                    ' the same thing whichever source is chosen.
                    dtPharmacy = objBLL.GetPharmacyStoreSales(hidCategoryCode.Value)

                    Dim dndtCon As New DataView
                    If Not IsNothing(dtMinimumData) Then
                        dndtCon = dtMinimumData.DefaultView
                        ' As before, only item codes from the minimum window become report rows.
                        dtDistinctItms = dndtCon.ToTable(True, "IT_CODE")

                        ' Same seven-column layout as dtRept, so the repeater markup binds either
                        ' table alike.
                        dtTempRept = New DataTable

                        dtTempRept.Columns.Add("Medicine Name")
                        dtTempRept.Columns.Add("QOH")
                        dtTempRept.Columns.Add("Pharmacy")
                        dtTempRept.Columns.Add("Minimum")
                        dtTempRept.Columns.Add("Medium")
                        dtTempRept.Columns.Add("Maximum")
                        dtTempRept.Columns.Add("ReOrder")

                        Dim intCnt As Integer

                        For intCnt = 0 To dtDistinctItms.Rows.Count - 1

                            ' Row intCnt of dtTempRept is paired with distinct item intCnt, as in
                            ' the other branch.
                            dtTempRept.Rows.Add()

                            dtTemp = New DataTable
                            ' First-match lookups with a zero default, the same as in the other
                            ' branch.
                            If dtStoreIssue.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtStoreIssue.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtTempRept.Rows(intCnt)("QOH") = dtTemp.Rows(0)("qty")
                            Else
                                dtTempRept.Rows(intCnt)("QOH") = 0
                            End If
                            dtTemp.Clear()
                            If dtMinimumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtMinimumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtTempRept.Rows(intCnt)("Medicine Name") = dtTemp.Rows(0)("ITC_DESC")
                                dtTempRept.Rows(intCnt)("Minimum") = dtTemp.Rows(0)("sin_qty")
                            Else
                                dtTempRept.Rows(intCnt)("Medicine Name") = ""
                                dtTempRept.Rows(intCnt)("Minimum") = 0
                            End If
                            dtTemp.Clear()
                            If dtMediumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtMediumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtTempRept.Rows(intCnt)("Medium") = dtTemp.Rows(0)("sin_qty")
                            Else
                                dtTempRept.Rows(intCnt)("Medium") = 0
                            End If
                            dtTemp.Clear()
                            If dtMaximumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtMaximumData.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtTempRept.Rows(intCnt)("Maximum") = dtTemp.Rows(0)("sin_qty")
                            Else
                                dtTempRept.Rows(intCnt)("Maximum") = 0
                            End If
                            dtTemp.Clear()
                            If dtPharmacy.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").Count > 0 Then
                                dtTemp = dtPharmacy.Select("IT_CODE='" + Trim(dtDistinctItms.Rows(intCnt)(0)) + "'").CopyToDataTable
                                dtTempRept.Rows(intCnt)("Pharmacy") = dtTemp.Rows(0)("qty")
                            Else
                                dtTempRept.Rows(intCnt)("Pharmacy") = 0
                            End If
                            ' Same reorder rule: the selected level minus QOH when the level is
                            ' higher, otherwise left blank.
                            Dim dcqoh As Decimal = Convert.ToDecimal(dtTempRept.Rows(intCnt)("QOH"))
                            If radMinimum.Checked = True Then
                                Dim dcMinimum As Decimal = Convert.ToDecimal(dtTempRept.Rows(intCnt)("Minimum"))
                                If dcMinimum > dcqoh Then

                                    dtTempRept.Rows(intCnt)("ReOrder") = dcMinimum - dcqoh
                                End If
                            ElseIf radMaximum.Checked = True Then
                                Dim dcMaximum As Decimal = Convert.ToDecimal(dtTempRept.Rows(intCnt)("Maximum"))
                                If dcMaximum > dcqoh Then

                                    dtTempRept.Rows(intCnt)("ReOrder") = dcMaximum - dcqoh
                                End If
                            ElseIf radMedium.Checked = True Then
                                Dim dcMedium As Decimal = Convert.ToDecimal(dtTempRept.Rows(intCnt)("Medium"))
                                If dcMedium > dcqoh Then

                                    dtTempRept.Rows(intCnt)("ReOrder") = dcMedium - dcqoh
                                End If
                            End If
                        Next

                        ' Binds the finished pharmacy-sales report in place of the list cleared at
                        ' the start.
                        rptSalesList.DataSource = dtTempRept
                        rptSalesList.DataBind()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a bad date, a non-numeric day count or a missing column, is
            ' logged with the request URL and shown as a warning. The list was already unbound
            ' above.
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Warning','Failed to load List ');", True)
        Finally
        End Try
    End Sub


End Class
