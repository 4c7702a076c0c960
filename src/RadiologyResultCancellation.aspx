<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RadiologyResultCancellation.aspx.vb" Inherits="Radiology_RadiologyResultCancellation" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
    <link rel="shortcut icon" href="../Img/favicon.ico" />
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
    <link href="node_modules/jquery-ui-dist/jquery-ui.min.css" rel="stylesheet" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/jquery-ui-dist/jquery-ui.min.js"></script>
    <script src="Scripts/RadiologyResultCancellation.js"></script>
    <style>
        .divLoadStatus
        {
            width: 85%;
            height: 8%;
            position: fixed;
            background-color: #ebebe4;
            z-index: 14000;
            font-weight: bold;
            font-size: medium !important;
            padding: 10px;
            bottom: 0;
            top: 0;
            left: 0;
            right: 0;
            margin: auto;
            border-color: #454545;
            border-width: 2px;
        }
        #myProgress
        {
            width: 85%;
            background-color: #454545;
            padding: 0px;
            margin-left: 2%;
        }
        
        #myBar
        {
            width: 1%;
            height: 30px;
            background-color: #4CAF50;
            font-size: large;
            color: #454545;
            font-weight: bold;
        }
    </style>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="scripmanager1" runat="server">
    </asp:ScriptManager>
          <asp:UpdateProgress ID="UpdateProgress1" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
          </asp:UpdateProgress>
           <asp:UpdatePanel ID="UpdParameter" runat="server">
        <ContentTemplate>
            <div id="SearchParam">
                <br />
                <div style="line-height: 30px; height: 30px; vertical-align: middle; margin-left: 20px;">
                    <div class="innerdiv" id="Searchdoc" style="width: 100%; margin-left: 10px;">
                        <div style="margin-bottom: 5px; margin-top: 5px">
                            <input type="hidden" runat="server" id="hidSearchType" value="B" />
                            <table style="line-height: 27px; margin-left: 5px; margin-top: 5px; width: 100%;
                                table-layout: fixed;">
                                <tr>
                                    <td style="box-sizing:border-box;width:1%">
                                        Type
                                    </td>
                                    <td style="box-sizing:border-box;width:23%">
                                        <select runat="server" id="cmbSearchType">
                                            <option value="B">Bill#</option>
                                            <option value="P">Patient#</option>
                                            <option value="O">Order#</option>
                                            <option value="D">Bill Date</option>
                                        </select></td>
                                     
                                    <td style="box-sizing:border-box;width:6%">    <label id="lblSearchType" runat="server" style="margin-left: 5px;">
                        </label>

                                    </td>
                                              
                                                  <td style="box-sizing:border-box;width:14%">        
                                                        <input type="text" runat="server" id="txtSearchType" autofocus="" onkeypress="return NumbersOnly(event);"
                                            style="margin-left: 5px;" />
                                                      <label>
                                                      From Date
                                                      </label>
                                                   <input type="text" runat="server" id="txtFromDate" placeholder="dd/MM/yyyy" style="width: 75px;" />
                                        </td>
                                            <td style="box-sizing:border-box; width:13%;">   
                                             To Date
                                           <input type="text" runat="server" id="txtToDate" placeholder="dd/MM/yyyy" style="width: 75px;" />
                                        </td>
                                          <td style="box-sizing:border-box; width:9%;">   
                                            <asp:Button ID="btnrefresh" runat="server" CssClass="NewButton" AccessKey="R" Text=" Search [Alt+R]"
                                                ToolTip="Show" Style="width: 107px;margin-left: 20px; height: 28px;" />
                                        
                                        </td>
                                        <td style="box-sizing:border-box; width:15%;">
                                            <input type="button" runat="server" id="btnClear" style="  " value="Clear [Alt+C]"
                                                class="NewButton" accesskey="c" />
                                        </td>
                                </tr>
                            </table>
                        </div>
                    </div>
                </div>
                <div style="max-height: 400px; overflow: auto;">
                    <table style="width: 100%; height: 100%; border-collapse: collapse; line-height: 30px;
                        white-space: nowrap;">
                        <asp:Repeater ID="rptCancel" runat="server">
                            <HeaderTemplate>
                            </HeaderTemplate>
                            <ItemTemplate>
                                <tr>
                                    <td>
                                        <%# Container.ItemIndex + 1 %>
                                        <input type="hidden" runat="server" id="hidScanNo" value='<%# Container.DataItem("SCAN_NO") %>' />
                                        <input type="hidden" runat="server" id="hidBmcSlno" value='<%# Container.DataItem("BMC_SLNO") %>' />
                                        <input type="hidden" runat="server" id="hidBmcCnt" value='<%# Container.DataItem("BMC_CNT") %>' />
                                        <input type="hidden" runat="server" id="hidBmNo" value='<%# Container.DataItem("BM_NO") %>' />
                                        <input type="hidden" runat="server" id="hidBmdDate" value='<%# New GenFunction().GetDateString(Container.DataItem("BMD_DATE"), "dd/MM/yyyy hh:mm:ss tt") %>' />
                                        <input type="hidden" runat="server" id="hidPdCode" value='<%# Container.DataItem("PD_CODE") %>' />
                                        <input type="hidden" runat="server" id="hidEntDate" value='<%# If(IsDBNull(Container.DataItem("SCAN_ENTDATE")), "", New GenFunction().GetDateString(Container.DataItem("SCAN_ENTDATE"), "dd/MM/yyyy hh:mm:ss tt")) %>' />
                                        <input type="hidden" runat="server" id="hidEntUsCode" value='<%# Container.DataItem("SCAN_ENTUSCODE") %>' />
                                        <input type="hidden" runat="server" id="hidVerifyDate" value='<%# If(IsDBNull(Container.DataItem("SCAN_CHECKEDDATE")), "", New GenFunction().GetDateString(Container.DataItem("SCAN_CHECKEDDATE"), "dd/MM/yyyy hh:mm:ss tt")) %>' />
                                        <input type="hidden" runat="server" id="hidVerifyUsCode" value='<%# Container.DataItem("SCAN_CHECKUSCODE") %>' />
                                        <input type="hidden" runat="server" id="hidPtno" value='<%# Container.DataItem("PT_NO") %>' />
                                        <input type="hidden" runat="server" id="hidTestName" value='<%# Container.DataItem("PDC_DESC") %>' />
                                    </td>
                                    <td  >
                                        <%# Container.DataItem("SRC_RADORDERNO") %>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("BM_NO") %>
                                    </td>
                                    <td>
                                        <%# New GenFunction().GetDateString(Container.DataItem("BMD_DATE"), "dd/MM/yyyy") %>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("PT_NO") %>
                                    </td>
                                    <td style="">
                                   

   <asp:Label id="lblPatientName" runat="server" Text='<%# Eval("SAC_ALIAS").ToString().Replace(".", "") + ". " & Eval("PTC_PTNAME") %>'></asp:Label>

                                    </td>
                                    <td  style="white-space:initial;line-height:initial;" >
                                        <%# Container.DataItem("PDC_DESC") %>
                                    </td>
                                    <td>
                                        <select runat="server" id="cmbErrType" style="width: 100%; border: none;">
                                        </select>
                                    </td>
                                    <td >
                                        <input type="text" runat="server" id="txtReason" maxlength="50" style="width: 90%;
                                            border: none;" />
                                    </td>
                                    <td style="text-align:center">
                                        <input type="checkbox" runat="server" id="chkSelect" />
                                    </td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate>
                                </table>
                            </FooterTemplate>
                        </asp:Repeater>
                       
                </div>
                   <div style="text-align: center; height: 40px; padding-top: 20px; padding-bottom: 20px;">
                            <asp:Button ID="btSave" runat="server" CssClass="NewButton" AccessKey="S" Text=" Save [Alt+S]"
                                Style=" width: 100px;" ToolTip="Save" />
                             <asp:Button ID="CloseButton" runat="server" CssClass="NewButton" AccessKey="O" Text=" Close [Alt+O]"
                                Style=" width: 100px;" ToolTip="Close" />

                   
                          </div>  
                        </div>
                    </div>
                </div>
            </ContentTemplate>
           </asp:UpdatePanel>
    
    </form>
</body>
</html>
