Imports System.Configuration
Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' The lab's retested results on PostgreSQL, through the LabResult connection string.
    ''' </summary>
    Public Class LabResultBLL

        ''' <summary>
        ''' Each call opens a new connection from the LabResult connection string, and the caller's
        ''' Using block closes it. Because the connection opens here, a missing setting or an
        ''' unreachable server throws before any command is built.
        ''' </summary>
        Private Function OpenConnection() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("LabResult").ConnectionString)
            conn.Open()
            Return conn
        End Function

        ''' <summary>
        ''' The back-days setting of the hospital; 0 where it has none or it cannot be read.
        ''' </summary>
        Public Function GetLabBackdaysParameter(ByVal HoCode As String) As Integer
            Try
                ' The connection opens inside the Try, so a failure to connect is caught as well
                ' and yields 0, the same as a hospital with no row.
                Using conn As NpgsqlConnection = OpenConnection(),
                      cmd As New NpgsqlCommand("SELECT COALESCE(MAX(backdays), 0) FROM lab_parameter WHERE ho_code = @ho_code", conn)
                    ' A Nothing hospital code is sent as an empty string. COALESCE(MAX(backdays),
                    ' 0) returns 0 when no row matches, never NULL. Where several rows share the
                    ' code, the largest value wins.
                    cmd.Parameters.AddWithValue("ho_code", If(HoCode, ""))
                    ' A stored value that does not fit in an Integer makes CInt throw, which ends
                    ' in the Catch and returns 0.
                    Return CInt(cmd.ExecuteScalar())
                End Using
            Catch ex As Exception
                Dim _genFun As New GenFunction
                ' The method name comes from reflection, so the log line reads "Method :
                ' GetLabBackdaysParameter , Exception: " followed by the message. Both detail
                ' fields stay empty.
                _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message, ex, "", "")
                ' Callers cannot tell a failed read from a hospital whose setting is 0 or missing.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' The retested results dated from FromDate to ToDate, both days whole. NewDataCallStatus
        ''' True gives those with no corrective action saved yet, False those saved before.
        ''' </summary>
        Public Function GetCorrectivePreventiveActions(ByVal FromDate As Date, ByVal ToDate As Date, ByVal NewDataCallStatus As Boolean) As DataTable
            ' There is no Try here, so connection and query errors reach the caller instead of the
            ' log.
            Using conn As NpgsqlConnection = OpenConnection(),
                  cmd As New NpgsqlCommand("SELECT pt_no, ptc_name, bm_no, bmd_date, mainprocedure, subprocedure, pdc_desc, preresult, postresult, cancelreason, " +
                                           "correctiveaction, preventiveaction, bmc_cnt, bmc_slno, pd_code, tsc_pdcodesub, cancelcount FROM lab_retest_result " +
                                           "WHERE bmd_date >= @from_date AND bmd_date < @to_date AND (correctiveaction IS NULL) = @new_data ORDER BY bmd_date", conn)
                ' Only the day of FromDate counts, because its time is dropped and the range
                ' starts at that midnight.
                cmd.Parameters.AddWithValue("from_date", FromDate.Date)
                ' The upper bound is the midnight after ToDate's day and is excluded. With ToDate
                ' on day D at 15:00, a result at 23:59 on D is listed, but one at 00:00 on D+1 is
                ' not. A FromDate after ToDate gives an empty table.
                cmd.Parameters.AddWithValue("to_date", ToDate.Date.AddDays(1))
                ' This is compared with (correctiveaction IS NULL). True keeps rows whose
                ' corrective action is NULL. False keeps every other row, including an empty
                ' string, which counts as saved.
                cmd.Parameters.AddWithValue("new_data", NewDataCallStatus)
                ' The columns take their names from the SELECT list. When nothing matches, the
                ' table has those columns and no rows.
                Dim dtRetestList As New DataTable
                Using adapter As New NpgsqlDataAdapter(cmd)
                    adapter.Fill(dtRetestList)
                End Using
                Return dtRetestList
            End Using
        End Function

        ''' <summary>
        ''' Saves both actions, with who closed the result, from where, when and in which hospital,
        ''' on the result that the keys name. False where no result matched.
        ''' </summary>
        Public Function UpdateCorrectivePreventiveActions(ByVal dto As CorrectivePreventiveActionDto) As Boolean
            Using conn As NpgsqlConnection = OpenConnection(),
                  cmd As New NpgsqlCommand("UPDATE lab_retest_result SET correctiveaction = @corrective, preventiveaction = @preventive, closeduscode = @user, ip = @ip, " +
                                           "closeddate = to_timestamp(@closeddate, 'DD/MM/YYYY HH12:MI:SS AM')::timestamp, mhcode = @mhcode " +
                                           "WHERE bmc_slno = @bmc_slno AND bmc_cnt = @bmc_cnt AND pd_code = @pd_code AND tsc_pdcodesub = @tsc_pdcodesub " +
                                           "AND cancelcount = @cancelcount AND pt_no = @pt_no", conn)
                cmd.Parameters.AddWithValue("corrective", dto.CorrectiveAction)
                cmd.Parameters.AddWithValue("preventive", dto.PreventiveAction)
                cmd.Parameters.AddWithValue("user", dto.CLOSEDUSCODE)
                cmd.Parameters.AddWithValue("ip", dto.IP)
                ' CLOSEDDATE is text that PostgreSQL parses with the pattern DD/MM/YYYY HH12:MI:SS
                ' AM. It must be day first, on a 12-hour clock, with an AM or PM marker.
                cmd.Parameters.AddWithValue("closeddate", dto.CLOSEDDATE)
                cmd.Parameters.AddWithValue("mhcode", dto.MHCODE)
                ' The six parameters from here on form the key, and a row is updated only where
                ' all of them match. Every key is sent as text except cancelcount, which is sent
                ' as an Integer.
                cmd.Parameters.AddWithValue("bmc_slno", dto.BMC_SLNO)
                cmd.Parameters.AddWithValue("bmc_cnt", dto.BMC_CNT)
                cmd.Parameters.AddWithValue("pd_code", dto.PD_CODE)
                cmd.Parameters.AddWithValue("tsc_pdcodesub", dto.TSC_PDCODESUB)
                cmd.Parameters.AddWithValue("cancelcount", dto.CancelCnt)
                ' The patient number is matched against the pt_no column.
                cmd.Parameters.AddWithValue("pt_no", dto.PAT_id)
                ' A result of False means no row matched, and no exception is raised. If several
                ' rows share the keys, all of them are updated and the result is still True.
                Return cmd.ExecuteNonQuery() > 0
            End Using
        End Function
    End Class
End Namespace
