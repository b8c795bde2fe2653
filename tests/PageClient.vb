Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Drives the page over HTTP as a browser does, on the site that run.sh serves: it keeps the
''' session cookie, and posts back every field of the last page with the changes a user makes.
''' </summary>
Public Class PageClient
    Public Const Site As String = "http://127.0.0.1:8080"
    Public Const PagePath As String = "/LabResult/ActionOnRetesting.aspx"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Html As String
    Public Address As Uri

    Private Sub Send(ByVal request As HttpRequestMessage)
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Address = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    Public Sub Open()
        Send(New HttpRequestMessage(HttpMethod.Get, Site & PagePath))
    End Sub

    ''' <summary>Signs in through the sign-in stand-in, which returns to the page.</summary>
    Public Sub SignIn(ByVal userCode As String, ByVal hoCode As String)
        Send(New HttpRequestMessage(HttpMethod.Post, Site & "/stubs/Login.aspx?ReturnUrl=" & WebUtility.UrlEncode(PagePath)) With {
            .Content = New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UserCode", userCode}, {"HoCode", hoCode}})})
    End Sub

    ''' <summary>Posts the form back with name and value pairs changed or added.</summary>
    Public Sub PostBack(ByVal ParamArray changes() As String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            If Attribute(input.Value, "type") = "hidden" OrElse Attribute(input.Value, "type") = "text" Then
                fields(Attribute(input.Value, "name")) = Attribute(input.Value, "value")
            End If
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea\b[^>]*\sname=""([^""]+)""[^>]*>([^<]*)</textarea>")
            fields(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Send(New HttpRequestMessage(HttpMethod.Post, Site & PagePath) With {.Content = New FormUrlEncodedContent(fields)})
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The value of the input with that id.</summary>
    Public Function Value(ByVal id As String) As String
        Return Attribute(Regex.Match(Html, "<input\b[^>]*\sid=""" & id & """[^>]*>").Value, "value")
    End Function

    ''' <summary>Whether the list shows the patient's result.</summary>
    Public Function Lists(ByVal ptNo As String) As Boolean
        Return Regex.IsMatch(Html, "_lblptno[^""]*"">" & ptNo & "<")
    End Function

    ''' <summary>Clicks the Save button of the patient's row, with its two actions typed in.</summary>
    Public Sub Save(ByVal ptNo As String, ByVal corrective As String, ByVal preventive As String)
        Dim row As String = "RptRetestList$" & Regex.Match(Html, "RptRetestList_(ctl\d+)_lblptno[^""]*"">" & ptNo & "<").Groups(1).Value & "$"
        PostBack(row & "txtCorrectiveAction", corrective, row & "txtPreventiveAction", preventive, row & "imgAdd.x", "5", row & "imgAdd.y", "5")
    End Sub
End Class

''' <summary>The page's PostgreSQL database, where each test puts the rows it needs.</summary>
Public Module LabDb
    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using conn As New NpgsqlConnection("Host=127.0.0.1;Port=5432;Database=labresult;Username=labresult;Password=labresult"),
              cmd As New NpgsqlCommand(sql, conn)
            conn.Open()
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A retested result of the day that many days back, with its actions where given.</summary>
    Public Sub AddResult(ByVal ptNo As String, ByVal daysBack As Integer, Optional ByVal corrective As String = Nothing,
                         Optional ByVal preventive As String = Nothing, Optional ByVal name As String = "Asha Menon")
        Scalar("INSERT INTO lab_retest_result (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, cancelcount, pt_no, ptc_name, bm_no, bmd_date, " &
               "mainprocedure, subprocedure, pdc_desc, preresult, postresult, cancelreason, correctiveaction, preventiveaction) VALUES " &
               "(@p0, '1', 'PD1', 'SUB1', 1, @p0, @p1, 'B' || @p0, current_date - @p2 + time '10:30', 'Haematology', 'CBC', 'Haemoglobin', " &
               "'9.1', '12.4', 'Clotted sample', @p3, @p4)", ptNo, name, daysBack, corrective, preventive)
    End Sub
End Module
