' Lists lab retest records for a date range and lets the user record corrective and preventive
' actions against each row. On first load the date boxes are set from a back-days parameter and
' the repeater is bound. Show, Reset and Previous rebind through FillRepeater. The hidden
' hidPreCallStatus field remembers which mode the last listing used: "N" for NewDataCallStatus
' True, "Y" for False. Saving a row sends a CorrectivePreventiveActionDto to LabResultBLL, then
' rebinds in the remembered mode so the user stays on the same view.
Imports System.Data
Imports System.Web
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI

Partial Class LabResult_ActionOnRetesting
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    Dim _genFn As New GenFunction
    ''' <summary>
    ''' Refreshed from session on every Load, which runs before ItemCommand, so the save handler
    ''' always sees the current value.
    ''' </summary>
    Dim mhcode As String = ""


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _genFn.CheckSession()
        mhcode = Session("HoCode")
        ' Registered on every request, postbacks included, so the client-side pickers and table
        ' setup run again after each round trip.
        _genFn.RunScript(Me, "FromDatePicker();ToDatePicker();SetDatatable();", True)

        If Not Page.IsPostBack Then
            setDatesBasedonParameter()
            Dim IsFill As Boolean = FillRepeater()
            ' If binding fails on first load, hidPreCallStatus is left unset and later saves
            ' rebind with False.
            If Not IsFill Then Exit Sub

            hidPreCallStatus.Value = "N"
        End If
    End Sub

    ''' <summary>
    ''' Returns False after a bad date or an exception, and True once the repeater is bound.
    ''' NewDataCallStatus is passed straight to GetCorrectivePreventiveActions to pick which set of
    ''' records comes back.
    ''' </summary>
    Private Function FillRepeater(Optional ByVal NewDataCallStatus As Boolean = True) As Boolean
        Try
            Dim dtRetestList As DataTable = New DataTable
            Dim dtGrid As DataTable = New DataTable
            Dim FromDate, ToDate As Date
            ' An empty table with the list's column names, bound instead of a result whenever
            ' there is nothing valid to show, so stale rows are cleared.
            dtGrid.Columns.Add("pt_no")
            dtGrid.Columns.Add("ptc_name")
            dtGrid.Columns.Add("bm_no")
            dtGrid.Columns.Add("bmd_date")
            dtGrid.Columns.Add("mainProcedure")
            dtGrid.Columns.Add("Subprocedure")
            dtGrid.Columns.Add("pdc_desc")
            dtGrid.Columns.Add("PreResult")
            dtGrid.Columns.Add("PostResult")
            dtGrid.Columns.Add("CancelReason")
            dtGrid.Columns.Add("BMC_CNT")
            dtGrid.Columns.Add("BMC_SLNO")
            dtGrid.Columns.Add("PD_CODE")
            dtGrid.Columns.Add("TSC_PDCODESUB")
            dtGrid.Columns.Add("CancelCount")
            ' Both dates must parse as day/month/year; on failure the list is emptied before the
            ' warning is shown.
            If Not _genFn.ConvertToDate(Trim(txtFrmDate.Value), FromDate, "dd/MM/yyyy") Then
                RptRetestList.DataSource = dtGrid
                RptRetestList.DataBind()
                _genFn.RunScript(Me, "ShowError('Warning','Invalid from date');", False)
                Return False
            End If
            If Not _genFn.ConvertToDate(Trim(txtToDate.Value), ToDate, "dd/MM/yyyy") Then
                RptRetestList.DataSource = dtGrid
                RptRetestList.DataBind()
                _genFn.RunScript(Me, "ShowError('Warning','Invalid To date');", False)
                Return False
            End If
            Dim objBlr As New LabResultBLL
            dtRetestList = objBlr.GetCorrectivePreventiveActions(FromDate, ToDate, NewDataCallStatus)
            ' Zero rows binds the empty dtGrid. A Nothing result would throw, be logged, and
            ' return False.
            If (dtRetestList.Rows.Count > 0) Then
                RptRetestList.DataSource = dtRetestList
            Else
                RptRetestList.DataSource = dtGrid
            End If
            RptRetestList.DataBind()
            Return True
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns "" for DBNull. If the trimmed text is over 30 characters, it returns the first 30
    ''' characters of the untrimmed text plus "...", so a 40-character value comes back as 33
    ''' characters. Otherwise it returns the value unchanged.
    ''' </summary>
    Function TrimData(ByVal Val) As String
        If (IsDBNull(Val)) Then
            Return ""
        ElseIf (Val.ToString().Trim().Length > 30) Then
            Return Val.ToString().Substring(0, 30) + "..."
        Else
            Return Val
        End If
    End Function
    Sub setDatesBasedonParameter()
        Dim backdays As Integer = 0
        Dim intBackday As Integer = New LabResultBLL().GetLabBackdaysParameter(Session("HoCode"))
        If Not IsNothing(intBackday) Then
            backdays = intBackday
        End If
        ' With a parameter of 7, the from date is today minus 7 days and the to date is today.
        ' With 0, both dates are today.
        txtFrmDate.Value = _genFn.GetDateString(Now.Date.AddDays(-1 * backdays), "dd/MM/yyyy")
        txtToDate.Value = _genFn.GetDateString(Now.Date, "dd/MM/yyyy")
    End Sub
    ''' <summary>
    ''' Only the "AddActions" command is handled. Corrective action is required, but preventive
    ''' action may be blank. Keys and counts come from the row's hidden inputs, and the closed date
    ''' is taken from the row's displayed date label.
    ''' </summary>
    Protected Sub RptRetestList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptRetestList.ItemCommand
        Try
            If e.CommandName = "AddActions" Then
                Dim CorrectivePreventiveActionDto As New CorrectivePreventiveActionDto
                CorrectivePreventiveActionDto.CorrectiveAction = Trim(CType(e.Item.FindControl("txtCorrectiveAction"), System.Web.UI.HtmlControls.HtmlTextArea).Value)
                CorrectivePreventiveActionDto.PreventiveAction = Trim(CType(e.Item.FindControl("txtPreventiveAction"), System.Web.UI.HtmlControls.HtmlTextArea).Value)
                If Len(CorrectivePreventiveActionDto.CorrectiveAction) <= 0 Then
                    _genFn.RunScript(Me, "ShowError('Warning','Corrective action cannot be blank');", False)
                    CType(e.Item.FindControl("txtCorrectiveAction"), System.Web.UI.HtmlControls.HtmlTextArea).Focus()
                    Exit Sub
                End If
                CorrectivePreventiveActionDto.BMC_SLNO = Trim(CType(e.Item.FindControl("hidBmcSlno"), System.Web.UI.HtmlControls.HtmlInputHidden).Value)
                CorrectivePreventiveActionDto.BMC_CNT = Trim(CType(e.Item.FindControl("hidBmcCnt"), System.Web.UI.HtmlControls.HtmlInputHidden).Value)
                CorrectivePreventiveActionDto.PD_CODE = Trim(CType(e.Item.FindControl("hidPdCode"), System.Web.UI.HtmlControls.HtmlInputHidden).Value)
                CorrectivePreventiveActionDto.TSC_PDCODESUB = Trim(CType(e.Item.FindControl("hidSubPdCode"), System.Web.UI.HtmlControls.HtmlInputHidden).Value)
                ' Val returns 0 for an empty or non-numeric hidden value.
                CorrectivePreventiveActionDto.CancelCnt = Val(Trim(CType(e.Item.FindControl("hidCancel"), System.Web.UI.HtmlControls.HtmlInputHidden).Value))
                CorrectivePreventiveActionDto.IP = _genFn.GetClientIPAddress()
                CorrectivePreventiveActionDto.CLOSEDDATE = Trim(CType(e.Item.FindControl("bmd_date"), System.Web.UI.WebControls.Label).Text)
                CorrectivePreventiveActionDto.CLOSEDUSCODE = Session("UserCode")
                CorrectivePreventiveActionDto.PAT_id = Trim(CType(e.Item.FindControl("lblptno"), System.Web.UI.WebControls.Label).Text)
                CorrectivePreventiveActionDto.MHCODE = mhcode

                Dim IsSaved As Boolean = New LabResultBLL().UpdateCorrectivePreventiveActions(CorrectivePreventiveActionDto)
                ' A False result becomes an exception, so the catch block logs it, shows "Updation
                ' failed", and skips the rebind.
                If Not IsSaved Then Throw New Exception("Updation failed @ DAL")
                _genFn.RunScript(Me, "ShowError('Info','Saved successfully');", False)
                ' Rebinds in the same mode as the last listing: "N" means True, and any other
                ' value means False.
                If hidPreCallStatus.Value = "N" Then
                    FillRepeater()
                Else
                    FillRepeater(False)
                End If
            End If
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Warning','Updation failed');", False)
        End Try
    End Sub
    Protected Sub btnPrevious_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevious.ServerClick
        ' Marks the view as the previous-data listing so later saves rebind with False.
        hidPreCallStatus.Value = "Y"
        FillRepeater(False)
    End Sub

    Protected Sub btnReset_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Behaves the same as Show: the mode returns to "N", and the dates currently in the boxes
        ' are kept rather than recalculated.
        hidPreCallStatus.Value = "N"
        FillRepeater()
    End Sub

    Protected Sub btnClose_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closing is done client-side by the emitted script; nothing is saved.
        _genFn.RunScript(Me, "window.close();", False)
    End Sub

    Protected Sub btnShow_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShow.Click
        hidPreCallStatus.Value = "N"
        FillRepeater()
    End Sub
End Class
