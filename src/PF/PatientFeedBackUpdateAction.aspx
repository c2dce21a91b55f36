<%@ Page Language="VB" AutoEventWireup="false" Inherits="PF_PatientFeedBackUpdateAction" CodeBehind="PatientFeedBackUpdateAction.aspx.vb" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Action Update Foer Patient Feed Back</title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/LaundryStyle.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <link rel="stylesheet" type="text/css" href="../jqueryui/css/stickytooltip.css" />
    <link rel="stylesheet" type="text/css" href="../jqueryui/css/stickytooltip.css" />
    <link href="../scripts/jquery-ui/dist/themes/base/jquery-ui.min.css" rel="stylesheet" type="text/css" />
    <script src="../scripts/jquery/dist/jquery.min.js" type="text/javascript"></script>
    <script src="../scripts/jquery-ui/dist/jquery-ui.min.js" type="text/javascript"></script>
    <script src="PatientFeedBackUpdateAction.js" type="text/javascript"></script>
    <%: Request("verify") %>
    <%: Request("verify") %>
    <%: Request("actreq") %>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
   
        <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
        </asp:UpdateProgress>

        <div id="divTitle" runat="server" class="TitleDisplay">
            FeedBacK ACTION ENTRY
            <div id="DivPageNavi">
                <span class="SubTitleRight"></span>
            </div>
        </div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                                <table id="tblIp" runat="server" style="width:100%;">
                                    <tr>
                                        <td style="width: 10%">
                                            <asp:Label ID="Label3" runat="server">Ip#</asp:Label>
                                        </td>
                                        <td style="width: 10%">
                                            <input id="txtIpNo" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td style="width: 9%">
                                            &nbsp;
                                            <asp:Label ID="Label6" runat="server">Patient ID</asp:Label>
                                        </td>
                                        <td style="width: 10%">
                                            <input id="txtPtNo" type="text" style="width: 96%" class="bedshift_popup_txt2"  runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td style="width: 11%">
                                            &nbsp;
                                            <asp:Label ID="Label7" runat="server">Patient Name</asp:Label>
                                        </td>
                                        <td>
                                            <input id="txtPtName" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td style="width: 8%">
                                            &nbsp;
                                            <asp:Label ID="Label10" runat="server">Gender</asp:Label>
                                        </td>
                                        <td style="width: 8%">
                                            <input id="txtGender" type="text" style="width: 60px;" runat="server" tabindex="3" readonly="readonly" class="bedshift_popup_txt2"/>
                                        </td>
                                        <td style="width: 8%">
                                            &nbsp;&nbsp;&nbsp;&nbsp; Age
                                        </td>
                                        <td>
                                            <input id="txtAge0" type="text" style="width:57%;" runat="server" tabindex="3" readonly="readonly" class="bedshift_popup_txt2"/>
                                        </td>
                                    </tr>
                                    <tr>
                                        <td class="style1">
                                            <asp:Label ID="Label2" runat="server">Room/Bed</asp:Label>
                                        </td>
                                        <td class="style1">
                                            <input id="txtRoom" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td class="style1">
                                            &nbsp;
                                            <asp:Label ID="Label5" runat="server">Admn Date</asp:Label>
                                        </td>
                                        <td class="style1">
                                            <input id="txtAdmnDate" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td class="style1">
                                            &nbsp;
                                            <asp:Label ID="Label8" runat="server">Disch Date</asp:Label>
                                        </td>
                                        <td class="style1">
                                            <input id="txtDiscDate" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td class="style1">
                                            &nbsp;
                                            <asp:Label ID="Label11" runat="server">Doctor</asp:Label>
                                        </td>
                                        <td colspan="3" class="style1">
                                            <input id="txtDoctor" type="text" style="width: 81%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                    </tr>
                                </table>
                                <table id="tblOp" runat="server" style="width: 100%">
                                    <tr>
                                        <td style="width: 10%">
                                            <asp:Label ID="Label4" runat="server">Patient ID</asp:Label>
                                        </td>
                                        <td style="width: 17%">
                                            <input id="txtOpPatientId" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td colspan="4">
                                            <table>
                                                <tr>
                                                    <td>
                                                        <asp:Label ID="Label9" runat="server">Patient Name</asp:Label>
                                                    </td>
                                                    <td>
                                                        <input id="txtOpPtName" type="text" style="width: 99%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                                    </td>
                                                </tr>
                                            </table>
                                        </td>
                                        <td style="width: 8%">
                                            &nbsp;
                                            <asp:Label ID="Label12" runat="server">Gender</asp:Label>
                                        </td>
                                        <td style="width: 8%">
                                            <input id="txtOpGender" type="text" style="width: 60px; height: 21px;" runat="server"
                                                tabindex="3" readonly="readonly" class="bedshift_popup_txt2"/>
                                        </td>
                                        <td style="width: 5%">
                                            &nbsp;&nbsp;&nbsp;&nbsp; Age
                                        </td>
                                        <td>
                                            <input id="txtOpAge1" type="text" style="width: 73px; height: 21px;" runat="server"
                                                tabindex="3" readonly="readonly" class="bedshift_popup_txt2"/>
                                        </td>
                                    </tr>
                                    <tr>
                                        <td>
                                            <asp:Label ID="Label13" runat="server">Consultation Room</asp:Label>
                                        </td>
                                        <td>
                                            <input id="txtOpConsRoom" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td>
                                            &nbsp;
                                            <asp:Label ID="Label14" runat="server">Consult Date</asp:Label>
                                        </td>
                                        <td>
                                            <input id="txtOpConsDate" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td>
                                            &nbsp;
                                            <asp:Label ID="Label15" runat="server">Next Of Kin</asp:Label>
                                        </td>
                                        <td>
                                            <input id="txtopNOK" type="text" style="width: 96%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                        <td>
                                            &nbsp;
                                            <asp:Label ID="Label16" runat="server">Doctor</asp:Label>
                                        </td>
                                        <td colspan="3">
                                            <input id="txtOpDoctor" type="text" style="width: 95%" class="bedshift_popup_txt2" runat="server" tabindex="3" readonly="readonly"/>
                                        </td>
                                    </tr>
                                </table>
                        
                        <div style="width: 5%; float: left; height: 20px">
                        </div>
                        <input id="val0" runat="server" type="hidden" />
                        <input id="val1" runat="server" type="hidden" />
                        <input id="val2" runat="server" type="hidden" />
                        <input id="val3" runat="server" type="hidden" />
                        <input id="val4" runat="server" type="hidden" />
                        <input id="val5" runat="server" type="hidden" />
                        <input id="hdnptno" runat="server" type="hidden" />
                        <input id="hdnIpNo" runat="server" type="hidden" />
                        <input id="hdnFormSlNo" runat="server" type="hidden" />
                        <input id="hdnFBSlNo" runat="server" type="hidden" />
                        <input id="hdnFbDate" runat="server" type="hidden" />
                        <input id="hdnType" runat="server" type="hidden" />
                        <input id="hdnNavigateUrl" runat="server" type="hidden" />
                        <input id="hdnPatType" runat="server" type="hidden" />
                        <input id="hdnHideAction" runat="server" type="hidden" />
                        <div id="DivRank" runat="server" style="text-align: center; width: 100%; float: left;
                            border-radius: 10px; font-size: 16px; margin-top: -10px;">
                            &nbsp;</div>
                        <asp:GridView ID="grdOptions" runat="server" BorderStyle="None" CssClass="CommonTable dataTable"
                            AutoGenerateColumns="false" GridLines="None" Width="100%" cellpadding="4" DataKeyNames="forder,PFOP_SLNO,GR_CODE,SG_CODE,ActionReq"
                            Style="border-collapse: inherit" >
                            <RowStyle CssClass="grdItemStyle" Height="30" />
                            <AlternatingRowStyle CssClass="grdItemStyle" Height="30" />
                            <HeaderStyle Height="30" />
                            <PagerSettings FirstPageText="First" LastPageText="Last" Mode="NumericFirstLast"
                                NextPageText="Next" PreviousPageText="Prev." />
                            <PagerStyle CssClass="pgr"></PagerStyle>
                            <Columns>
                                <asp:BoundField HeaderText="SlNo" DataField="SiNo">
                                    <ControlStyle Width="3%" />
                                    <FooterStyle Width="3%" />
                                    <HeaderStyle Width="3%" />
                                    <ItemStyle Width="3%" />
                                </asp:BoundField>
                                <asp:BoundField DataField="GRC_DESC" HeaderText="Group">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:BoundField DataField="SGC_DESC" HeaderText="Sub Group">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:BoundField DataField="PFC_OPTION" HeaderText="Option /Question">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:TemplateField HeaderText="5" Visible="false">
                                <ItemTemplate>
                                            <asp:CheckBox ID="chk5" runat="server" class="chk" Checked='<%# Convert.ToBoolean(Eval("A5")) %>' Enabled='<%# IIf(Eval("rights") = False , "False" , "True") %>' />
                                        </ItemTemplate>
                                </asp:TemplateField>
 
                                 <asp:TemplateField HeaderText="4" Visible="false">
                                <ItemTemplate>
                                            <asp:CheckBox ID="chk4" runat="server" class="chk" Checked='<%# Convert.ToBoolean(Eval("A4")) %>' Enabled='<%# IIf(Eval("rights") = False , "False" , "True") %>'  />
                                        </ItemTemplate>
                                </asp:TemplateField>
 
                                 <asp:TemplateField HeaderText="3" Visible="false">
                                <ItemTemplate>
                                            <asp:CheckBox ID="chk3" runat="server" class="chk" Checked='<%# Convert.ToBoolean(Eval("A3")) %>' Enabled='<%# IIf(Eval("rights") = False, "False", "True") %>' />
                                        </ItemTemplate>
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="2" Visible="false">
                                <ItemTemplate>
                                            <asp:CheckBox ID="chk2" runat="server" class="chk" Checked='<%# Convert.ToBoolean(Eval("A2")) %>' Enabled='<%# IIf(Eval("rights") = False, "False", "True") %>'/>
                                        </ItemTemplate>
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="1" Visible="false">
                                <ItemTemplate>
                                            <asp:CheckBox ID="chk1" runat="server" class="chk" Checked='<%# Convert.ToBoolean(Eval("A1")) %>' Enabled='<%# IIf(Eval("rights") = False, "False", "True") %>'/>
                                        </ItemTemplate>
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="0" Visible="false">
                                <ItemTemplate>
                                            <asp:CheckBox ID="chk0" runat="server" class="chk" Checked='<%# Convert.ToBoolean(Eval("A0")) %>' Enabled='<%# IIf(Eval("rights") = False, "False", "True") %>'/>
                                        </ItemTemplate>
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="Remarks">
                                <ItemTemplate>
                                            <asp:TextBox ID="txtRemarks" runat="server" Height="30Px"
                                                        TextMode="MultiLine" MaxLength="4000" Style="resize: none;" Width="220Px" Text='<%# Bind("PFB_REMARKS") %>'
                                                        Enabled='<%# IIf(Eval("rights") = False, "False", "True") %>'>
                                                    </asp:TextBox>
                                        </ItemTemplate>
                                    <ControlStyle Width="220px" />
                                    <FooterStyle Width="220px" />
                                    <HeaderStyle Width="220px" />
                                    <ItemStyle Width="220px" />
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="Action">
                                <ItemTemplate>
                                            <asp:TextBox ID="txtAction" runat="server" Height="30Px"
                                                        TextMode="MultiLine" MaxLength="4000" Style="resize: none;" Width="220Px" Text='<%# Bind("PFB_ACTIONS") %>'
                                                       CssClass="txt" Visible='<%# iif(Eval("ActionReq")=False , "False","True") %>' Enabled='<%# IIf(Eval("rights") = False, "False", "True") %>'>
                                                    </asp:TextBox>
                                        </ItemTemplate>
                                    <ControlStyle Width="220px" />
                                    <FooterStyle Width="220px" />
                                    <HeaderStyle Width="220px" />
                                    <ItemStyle Width="220px" />
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="Action">
                                <ItemTemplate>
                                             <asp:checkbox ID="chkActionReq" runat="server" class="actreq1"  Checked='<%# iif(Eval("ActionReq")=True , "true","false") %>' Visible='<%# iif(Request("actreq")="N","False","True") %>' > </asp:checkbox>
                                            
                                        </ItemTemplate>
                                    <HeaderStyle HorizontalAlign="Center" CssClass="Right1" VerticalAlign="Middle"/>
                                    <ItemStyle HorizontalAlign="Center" VerticalAlign="Middle"/>
                                </asp:TemplateField>
                          
                            </Columns>
                        </asp:GridView>
                            <div id="DivNoContent" runat="server" style="height: 180px; top: 28px; left: 0px;">
                            </div>

                        <input id="hdnVerify" runat="server" type="hidden" />
                  <input id="hdnScreen" runat="server" type="hidden" />
                        <div id="DivImage" runat="server" class="NewButton" style="width: 130px; height: 15px;
                        float: left; color: black;">
                        <img src="../Img/Clip.png" id="AttachView" title="View Attachment">View Attachment
                       
                    </div>
                    <input id="btnRemarks" runat="server" class="NewButton" value="Department Remarks"
                        type="button" style="font-size: small; width: 150px; float: left; top: 0px;height: 30px;">
                    <asp:Label ID="Label1" runat="server" CssClass="UserName">Comments</asp:Label>
                    &nbsp;&nbsp; &nbsp;
                    <asp:TextBox ID="txtComments" runat="server" Width="9%"
                        Style="margin: -15px;
                        height: 26px; resize: none;" TextMode="MultiLine"></asp:TextBox>
                    &nbsp; &nbsp;&nbsp; &nbsp;<asp:CheckBox ID="chkStatus" runat="server" class="UserName" Text="  Verified"
                        />
                    
                    &nbsp;&nbsp;
                    <asp:CheckBox ID="chkUnverify" runat="server" class="UserName" Text=" Un Verified"  />
                    &nbsp;&nbsp;
                    <asp:CheckBox ID="chkActionComplete" runat="server" class="UserName" Text="  Action Completed"  />
                    &nbsp;&nbsp;
                    <asp:Button ID="btnSave" runat="server" AccessKey="s"
                        Style="width: 100px;top: 0px; left: 0px;height: 30px;" Text="Save[Alt+S]" CssClass="NewButton" UseSubmitBehavior="false" />
                    <asp:Button ID="btnSaveAndPrint" runat="server" Style="width: 100px; top: 0px; left: 0px;height: 30px;"
                        Text="Save & Print" CssClass="NewButton" UseSubmitBehavior="false" />
                    <input id="btnPrint" runat="server" class="NewButton" accesskey="p" value="Print[Alt+P]"
                        type="button" style="font-size: small; width: 100px; top: 0px; left: 0px;height: 30px;">
                    
                    <input name="CloseButton" type="button" accesskey="o" class="NewButton" id="CloseButton" value="Close[Alt+O] "
                        style="width: 100px;height: 30px;">
                    <asp:Button ID="btnLoadIngredients" runat="server"
                        Style="width: 100px;height: 30px;display: none;" Text="Load" CssClass="NewButton" />
                    <div id="MaxLimitDiv" style="float: left; width: auto;border-radius:initial!important;left: 14px;
    top: -4px; text-align: left; color: rgb(19, 18, 18);">
                        <label id="lblcapMaxCredit" runat="server">
                            Current PSI :
                            <asp:Label ID="lblPSI" runat="server"></asp:Label></label>
                        <asp:Label ID="lblMaxCreditLimit" runat="server" Style="font-weight: bold"></asp:Label>
                    </div>
            </ContentTemplate>
            <Triggers>
                <asp:AsyncPostBackTrigger ControlID="btnSave" EventName="Click" />
                <asp:AsyncPostBackTrigger ControlID="btnSaveAndPrint" EventName="Click" />
            </Triggers>
        </asp:UpdatePanel>
  
    </form>
</body>
</html>
