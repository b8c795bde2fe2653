<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ActionOnRetesting.aspx.vb" Inherits="LabResult_ActionOnRetesting" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>Action On Retesting</title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/jquery-DT-pagination.css" rel="stylesheet" type="text/css" />
    <script src="../Scripts/lib/jquery.min.js" type="text/javascript"></script>
    <script src="../Scripts/lib/jquery.datetimepicker.full.min.js" type="text/javascript"></script>
    <script src="../Scripts/lib/dataTables.min.js" type="text/javascript"></script>
    <script src="../Scripts/ActionOnRetesting.js" type="text/javascript"></script>
    <script type="text/javascript" language="javascript">
        function fncEnable() {
            document.getElementById('btnShow').disabled = false;
            document.getElementById('btnPrevious').disabled = false;
            return false;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server">
        </asp:ScriptManager>
        <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus">
                    Processing.. Please Wait...
                </div>
            </ProgressTemplate>
        </asp:UpdateProgress>

        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <input type="hidden" id="hidHideResultRight" runat="server" />
                <input type="hidden" id="hdnCancelReasonParam" runat="server" />
                <div style="width: 98%; margin: 0px auto">
                    <div style="width: 90%; margin: 0px auto; font-family: Verdana; font-size: 16px;
                        color: white; text-align: center; height: 35px; margin-top: 10px; background-image: url(../Img/TabDot.fw.png);
                        background-repeat: repeat-x;">
                        <div>
                            Action on Retesting</div>
                    </div>
                    <div style="width: 100%; margin: 0px auto; background-color: #F5F7FB; height: 430px">
                        <div style="margin-top: 5px;">
                            <table style="width: 100%">
                                <tbody>
                                    <tr>
                                        <td style="text-align: right; width: 60px">
                                            From Date<span style="color: Red; text-align: left">*</span>:&nbsp;
                                        </td>
                                        <td style="width: 100px">
                                            <input type="text" id="txtFrmDate" class="Mandatory" runat="server" placeholder="dd/MM/yyyy" style="width: 100px;" />
                                        </td>
                                        <td style="text-align: right; width: 50px">
                                            To Date<span style="color: Red; text-align: left">*</span>:&nbsp;
                                        </td>
                                        <td style="width: 100px">
                                            <input type="text" id="txtToDate" runat="server" class="Mandatory" placeholder="dd/MM/yyyy" style="width: 100px;" />

                                </td>
                                <td style="">

                                    <asp:Button ID="btnShow" class="NewButton" AccessKey="R"
                                                Text=" Search [Alt+R]" ToolTip="Show" Style="width: 107px; margin-left: 20px; height: 28px;" runat="server" />
                                        </td>
                                    </tr>
                                </tbody>
                            </table>
                        </div>
                        <div style="width: 100%; margin: 0px auto; background-color: #F5F7FB; margin-top: 10px;
                            height: 350px; overflow: auto">
                            <table style="width: 100%">
                                <tbody>
                                    <asp:Repeater ID="RptRetestList" runat="server">
                                        <HeaderTemplate>
                                            
                                        </HeaderTemplate>
                                        <ItemTemplate>
                                <tr>
                                    <td style="text-align: center">
                                        <%# Container.ItemIndex + 1 %>
                                        <input id="hidSlno" type="hidden" runat="server" value='<%# Container.ItemIndex + 1 %>' />
                                    </td>
                                   
                                    <td style="" title=' <%# Container.DataItem("pt_no") %>'>

                                      <span class="spnPatientName">  <asp:Label ID="lblptno" runat="server" Text='<%# Container.DataItem("pt_no") %>'></asp:Label></span>
                                    </td>
                                    <td style="white-space: initial;" title=' <%# Container.DataItem("ptc_name") %>'>
                                       <span class="spnPatientName"> <%# TrimData(Container.DataItem("ptc_name")) %></span>
                                    </td>
                                    <td>
                                       <%# Container.DataItem("bm_no") %>
                                    </td>
                                    <td style="white-space: initial;">
                                    <span class="spnPatientName">  <asp:Label ID="bmd_date" runat="server" Text='<%# CDate(Container.DataItem("bmd_date")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) %>'></asp:Label></span>

                                    </td>
                                    <td style="white-space: initial;" title='<%# Container.DataItem("mainProcedure") %>'>
                                      <span class="spnPatientName">  <%# TrimData(Container.DataItem("mainProcedure")) %></span>
                                    </td>
                                    <td style="white-space: initial;" title='<%# Container.DataItem("Subprocedure") %>'>
                                       <span class="spnPatientName"> <%# TrimData(Container.DataItem("Subprocedure")) %></span>
                                    </td>
                                    <td style="white-space: initial;" title='<%# Container.DataItem("pdc_desc") %>'>
                                       <span class="spnPatientName"> <%# TrimData(Container.DataItem("pdc_desc")) %></span>
                                    </td>
                                    <td style="width:6%">
                                       <span class="spnPatientName"> <%# Container.DataItem("PreResult") %></span>
                                    </td>
                                    <td style="width:6%">
                                      <span class="spnPatientName">  <%# Container.DataItem("PostResult") %></span>
                                    </td>
                                    <td style="white-space: initial;width:9%">
                                      <span class="spnPatientName">  <%# Container.DataItem("CancelReason") %></span>
                                    </td>
                                    <td style="">
                                       <span class="spnPatientName"> <textarea class="Mandatory" name="txtCorrectiveAction" id="txtCorrectiveAction" runat="server" placeholder="Corrective Action" autocomplete="Off" style="width: 100%; box-sizing: border-box;" maxlength="250" value='<%# Container.DataItem("CorrectiveAction") %>'></textarea></span>
                                    </td>
                                    <td style="">
                                       <span class="spnPatientName"> <textarea name="txtPreventiveAction" id="txtPreventiveAction" runat="server" placeholder="Preventive Action" autocomplete="Off" style="text-align: left; width: 100%; box-sizing: border-box" maxlength="249" value='<%# Container.DataItem("PreventiveAction") %>'></textarea></span>
                                    </td>
                                    
                                    <td style="text-align: center">
                                        <asp:ImageButton CommandArgument="" CommandName="AddActions" ID="imgAdd" class="NewButton" Style="padding: 3px;width: 16px; " autocomplete="off" ToolTip="Save Corrective/Preventive Actions" ImageUrl="../Img/OK.png"
                                            runat="server" />
                                        <input id="hidBmcCnt" type="hidden" runat="server" value='<%# Container.DataItem("BMC_CNT") %>' />
                                        <input id="hidBmcSlno" type="hidden" runat="server" value='<%# Container.DataItem("BMC_SLNO") %>' />
                                        <input id="hidPdCode" type="hidden" runat="server" value='<%# Container.DataItem("PD_CODE") %>' />
                                        <input id="hidSubPdCode" type="hidden" runat="server" value='<%# Container.DataItem("TSC_PDCODESUB") %>' />
                                        <input id="hidCancel" type="hidden" runat="server" value='<%# Container.DataItem("CancelCount") %>' />
                                    </td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate>
                                </tbody>
                            </table>
                            </FooterTemplate>
                            </asp:Repeater>
                        </div>
                        <div style="margin-top: 20px">
                            <input type="button" id="btnPrevious" runat="server" style="min-width: 100px;height:30px;" value="View Previous" title="Load previously updated Corrective/Preventive actions" class="NewButton  BtnStyle" />


                            <asp:Button ID="btnReset" class="NewButton" AccessKey="C" Text=" Clear [Alt+C]" ToolTip="Cancel with non-updated Corrective/Preventive actions"
                                Style="width: 100px;height:30px;" runat="server" />

                            <asp:Button ID="btnClose" class="NewButton" AccessKey="O" Text=" Close [Alt+O]" ToolTip="Close"
                                Style="width: 100px;height:30px;" runat="server" />


                            <input id="hidPreCallStatus" type="hidden" runat="server" />
                        </div>
                    </div>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
