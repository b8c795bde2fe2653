Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' The corrective and preventive action of one retested result, the keys that name the result,
    ''' and who closed it, from which address, when and in which hospital.
    ''' </summary>
    Public Class CorrectivePreventiveActionDto
        Public Property CorrectiveAction As String
        Public Property PreventiveAction As String
        Public Property BMC_SLNO As String
        Public Property BMC_CNT As String
        Public Property PD_CODE As String
        Public Property TSC_PDCODESUB As String
        Public Property CancelCnt As Integer
        Public Property IP As String
        Public Property CLOSEDDATE As String
        Public Property CLOSEDUSCODE As String
        Public Property PAT_id As String
        Public Property MHCODE As String
    End Class
End Namespace
