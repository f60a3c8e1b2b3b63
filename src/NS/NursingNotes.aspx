<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="NursingNotes.aspx.vb" Inherits="NS_NursingNotes" %>

<%@ Register Assembly="CKEditor.NET" Namespace="CKEditor.NET" TagPrefix="CKEditor" %>


<!DOCTYPE html>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=UTF-8"/>
    <meta name="theme-color" content="#3F51B5">
<title>Nursing Notes</title>

    <script src="../theme/PlugIn/jquery-1.11.0.min.js" type="text/javascript"></script>
    <script src="../Theme/PlugIn/Datatables/jquery.dataTables.min.js" type="text/javascript"></script>
    <script src="../Theme/PlugIn/ModalPopUp/Alert.js" type="text/javascript"></script>
    <script src="../theme/PlugIn/GridPlugIn/jquery-dataTables-columnFilter.js" type="text/javascript"></script>
    <script src="../theme/PlugIn/AutoComplete/jquery.ui.core.js" type="text/javascript"></script>
    <script src="../theme/PlugIn/AutoComplete/jquery.ui.widget.js" type="text/javascript"></script>
  
    <script src="../Theme/PlugIn/ModalPopUp/jquery.blockUI.js" type="text/javascript"></script>
    <script src="../theme/PlugIn/GridPlugIn/ColReorder.min.js" type="text/javascript"></script>
    <script src="../theme/PlugIn/AutoComplete/jquery.ui.datepicker.js" type="text/javascript"></script>
    <link href="../Theme/PlugIn/AutoComplete/jquery-ui.css" rel="stylesheet" type="text/css" />
      <script type="text/javascript" src="../FA/Js/api-interface.js"></script>
    <script type="text/javascript" src="../Theme/PlugIn/Multiselect/jquery.multiselect.filter.js"></script>
    <script src="../theme/PlugIn/PopUpModal/popup-box-render-1.js" type="text/javascript"></script>

<script src="JS/NursingNotes.js" type="text/javascript"></script>

  
    <link rel="stylesheet" type="text/css" href="../Theme/PlugIn/GridPlugIn/dataTables.fixedHeader.css" />
    <link rel="stylesheet" type="text/css" href="../Theme/PlugIn/Multiselect/filter.css" />
    <link href="../Theme/PlugIn/GridPlugIn/css/datatables.min.css" rel="stylesheet" type="text/css" />
  <link href="../Theme/PlugIn/ModalPopUp/css/custom_alert.css" rel="stylesheet" type="text/css" />
<link href="CSS/NursingNotes.css" rel="stylesheet" type="text/css"  />
<script type="text/javascript">
    function DisplayPreviousEntryView() {
        var win = window.top;

        var Url = win.strPageURL, PgCode = win.strPageCode;
        var Params = [];


        var vdate = "<%= DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt") %>";


        vdate = document.getElementById("Div_Admission_Date").textContent.trim();


        var URLstr = 'Pt_No=' + '<%= HttpUtility.JavaScriptStringEncode(Request("Pt_No")) %>' + '&IpNo=' + '<%= HttpUtility.JavaScriptStringEncode(Request("IpNo")) %>' + '&IP_NO=' + '<%= HttpUtility.JavaScriptStringEncode(Request("IpNo")) %>' + '&DoCode=' + '<%= HttpUtility.JavaScriptStringEncode(Request("DoCode")) %>' + '&AdmitDate=' + '<%= HttpUtility.JavaScriptStringEncode(Request("DoCode")) %>';

        top.OBJ.OpenPage($('#divPageTitle').text(), '/games/product_catalog_crud.ashx?fl=EventReport1.rpt&rn=nnd_od&pn=nddiag&t=' + 'OD_UHID=' + URLstr, PgCode + "_" + "Previous Nursing Diagnosis");

       

    }

    function PrintDet() {

        var win = window.top;

        var Url = win.strPageURL, PgCode = win.strPageCode;
        var Params = [];
        var vdate = "<%= DateTime.Now.ToString("dd'/'MM'/'yyyy hh:mm:ss tt") %>";
        var URLstr = 'Pt_No=' + document.getElementById("Div_Patient_ID").textContent.trim() + '&IpNo=' + document.getElementById("Div_IP_Number").textContent.trim() + '&IP_NO=' + document.getElementById("Div_IP_Number").textContent.trim() + '&DoCode=' + document.getElementById("Div_Doctor_Name").textContent.trim() + '&AdmitDate=' + document.getElementById("Div_Doctor_Name").textContent.trim();

        top.OBJ.OpenPage($('#divPageTitle').text(), '/games/product_catalog_crud.ashx?fl=EventReport1.rpt&rn=nnd_od&pn=nddiag&t=' + 'OD_UHID=' + URLstr, PgCode + "_" + "Previous Nursing Diagnosis");

    }
</script>
</head>
<body>
    <form id="NursingNotes" runat="server">
    <asp:ScriptManager runat="server" ID="ScriptManager1"  ScriptMode="Release">
    </asp:ScriptManager>
     
        <asp:UpdateProgress runat="server" ID="divLoadMessage" >
            <ProgressTemplate>
                <div class="divNormalMessage">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
        </asp:UpdateProgress>
        <div id="divMessage" class="divNormalMessage" style="display: none">
        </div>
        <asp:UpdatePanel runat="server" ID="UpdatePanel1">
            <ContentTemplate>

                 <div id="SummaryDiv" style="width:100%;box-sizing:border-box;padding: 2px;">
                <input type="hidden" id="templatetype" value="" runat="server" />
                <table cellspacing="0" cellpadding="0" border="0" style="width: 100%">
                    <tr>
                        <td>
                            Patient ID
                        </td>
                        <td>
                            <div id="Div_Patient_ID" runat="server" Style="font-weight: bold;">
                                  </div>
                            </td>
                            <td>
                                Patient Name
                            </td>
                            <td>
                                  <div id="Div_Patient_Name" runat="server" Style="font-weight: bold;">
                                   </div>
                            </td>
                            <td>
                                  Doctor
                            </td>
                            <td>
                                <div id="Div_Doctor_Name" runat="server" Style="font-weight: bold;">
                                </div>
                        </td>
                    </tr>
                    <tr>
                        <td>
                           IP Number
                        </td>
                        <td>
                            <div id="Div_IP_Number" runat="server" Style="font-weight: bold;">
                                 </div>
                            </td>
                            <td>
                                Admission Date
                            </td>
                            <td>
                                <div id="Div_Admission_Date" runat="server" Style="font-weight: bold;">
                                 </div>
                            </td>
                            <td>
                                Nursing Station
                            </td>
                            <td>
                                <div id="Div_Nursing_Station" runat="server" Style="font-weight: bold;">
                               </div>
                        </td>
                       
                    </tr>
                    <tr>
                         <td  >
                          Room Type
                        </td>
                     <td>
                            <div id="Div_Room_Type" runat="server" Style="font-weight: bold;">
                                 </div>
                            </td>
                            <td>
                                Room
                            </td>
                            <td>
                                <div id="Div_Room" runat="server" Style="font-weight: bold;">
                           </div>
                            </td>
                            <td>
                                Bed
                            </td>
                            <td>
                                <div id="Div_Bed_Number" runat="server" Style="font-weight: bold;">
                             </div>
                        </td>
                    </tr>
                    <tr>
                        <td style="width:10%;">
                            Nursing Note Date
                        </td>
                        <td>
                            <input type="text" id="txtNNDate" runat="server" class="input_allocate Mandatory" style="padding:3px;" />
                        <input type="hidden" id="hidDefentryDate" runat="server" />
                            </td>
                            <td>
                                 <input type="checkbox" id="ChkPrecautionAlert" runat="server" value="30" />: Precaution Alert
                        </td>
                        <td colspan="3" align="right">
                            <a id="showControlDiv" runat="server" href="javascrip:void(0)" class="NewButton ButClass">Add New Notes
                             </a>
                             <asp:Repeater ID="rptNursingNotes" runat="server">
                                                <HeaderTemplate>
                             <br />
                          

                        </td>
                    </tr>
                   
                    <tr>
                        <td colspan="6">
                            <div id="Div_Nursing_Notes_List" style="clear: both;">
                                <table width="100%" cellpadding="2" cellspacing="0" border="0">
                                               
                                                </HeaderTemplate>
                                                <ItemTemplate>
                                     <tr>
                                         <td style="width: 2%;">
                                             <asp:Label ID="lblSlno" runat="server" Text='<%# Container.DataItem("Slno") %>' ></asp:Label>
                                         </td>
                                         <td style="width: 20%;">
                                             <asp:Label ID="LblDate" runat="server" Text='<%# Container.DataItem("NursingNote_Date") %>'></asp:Label>
                                         </td>
                                         <td style="width: 35%;">
                                             <asp:Label ID="LblPlanOfAction" runat="server" Text='<%# Container.DataItem("Planof_Action") %>' Style="white-space: pre-wrap; word-break: break-word;"></asp:Label>
                                         </td>
                                         <td style="width: 35%;">
                                             <asp:Label ID="LblNursingNote" runat="server" Text='<%# Container.DataItem("Nursing_Note") %>' Style="white-space: pre-wrap; word-break: break-word;"></asp:Label>
                                         </td>
                                         <td style="width: 5%;">
                                             <asp:Label ID="LblUser" runat="server" Text='<%# Container.DataItem("UseName") %>'></asp:Label>
                                         </td>
                                         <td style="width: 3%;">
                                             <input type="hidden" id="hidEntryDate" runat="server" value='<%# Container.DataItem("NursingNote_Date") %>' />
                                             <input type="hidden" id="hidPrecAlert" runat="server" value='<%# Container.DataItem("PrecAlert") %>' />
                                             <input type="hidden" id="HidUsCode" runat="server" value='<%# Container.DataItem("UseCode") %>' />
                                             <asp:ImageButton ID="imgEdit" Style="padding: 0px" class="NewButton" ImageUrl="../Img/Edit.png" ToolTip="Edit Row" CommandArgument='<%# Container.DataItem("ReqNo") %>' CommandName="EditRow" runat="server"></asp:ImageButton>
                                         </td>
                                     </tr>
                                 </ItemTemplate>
                                 <FooterTemplate>
                                     </table>
                                 </FooterTemplate>
                             </asp:Repeater>
                       
                        </div></td>
                    </tr>
                    <tr>
                        
                     <td colspan="6" style="width:100%" >
                         Nursing Note  <input id="btnTemplatesNotes" name="btnTemplatesNotes" type="button" runat="server" value="T" title="Nurse Notes Templates" class="TemplateView ForDisable NewButton" autocomplete="off" style="margin-left:10px;width:20px;font-weight:bold;font-size:16px;padding: 1px; margin-top: 3px; margin-bottom: 3px;"  />
                              
                              <CKEditor:CKEditorControl ID="txtNursingNotes" Height="150px"  runat="server" Enabled="true" BasePath="~/ckeditor"></CKEditor:CKEditorControl>
                                        


                                         </td>
                         

                    </tr>
                    <tr>
                        <td>
                            Plan of Action <input id="btnTemplatesAction" name="btnTemplatesAction" type="button" runat="server" value="T" title="Plan of Action Templates" class="TemplateView ForDisable NewButton" autocomplete="off" style="margin-left:10px;width:20px;font-weight:bold;font-size:16px;padding: 1px; margin-top: 3px; margin-bottom: 3px;"  />
                        </td>
                        <td colspan="7">
                            <textarea id="TxtPlanofAction" class="multy" name="message" style="width: 98%;height:48px;; resize: none;" runat="server" placeholder="Plan of Action" maxlength="500"></textarea>
                                         </td>

                                     </tr>


                                 </table>

                                 <div id="DivTemplate" runat="server" class="LGShadow LGBorder NotesTemplates" style="/*position: sticky;height: 183px;width: 286px;margin: -131px  530px;*/display:none;">
                                        <table cellpadding="2" cellspacing="0" border="0" width="100%">

                                            <tr>
                                                <td class="TempTableHead"  align="center">Template List   
                                                </td>

                                            </tr>

                                            <tr>
                                                <td style="height: 150px; vertical-align: top;width:350px; ">
                                                    <div class="alertMsgScroll">
                                                            <asp:Repeater ID="rptTemplate" runat="server">

                                                                <HeaderTemplate>
                                                                    <table cellpadding="2" cellspacing="0" border="0" width="100%">
                                                                    <tr>

                                                                       
                                                                    </tr>
                                                                </HeaderTemplate>
                                                                <ItemTemplate>
                                                                         <tr class="TableData">
                                                                             <td nowrap align="center">
                                                                                 <%# Ctype(Container,RepeaterItem).ItemIndex + 1 %>
                                                                             </td>
                                                                             <td>
                                                                                 <input id="hidTempDesc" value='<%# Container.DataItem("TMC_DESC") %>' type="hidden" />
                                                                                 <%# Container.DataItem("TMC_DESC") %>
                                                                                 <input type="hidden" id="hidTempslno" runat="server" value='<%# Container.DataItem("TMN_SLNO") %>' />
                                                                                    <input type="checkbox" id="chkSelect" runat="server" />
                                                                             </td>
                                                                         </tr>
                                                                     </ItemTemplate>
                                                                <FooterTemplate>
                                                                         </table>
                                                                     </FooterTemplate>
                                                            </asp:Repeater>
                                                                 <asp:Label ID="lblEmptyData" runat="server" Text="No Data To Display" Visible="false"></asp:Label>

                                                </td>
                                            </tr>
                                            <tr>
                                                <td align="right">
                                                          <input type="button" id="btnClose" runat="server" value="Close"  title="Close" class="NewButton" style="width:80px;"/>
                                                          </td></tr></table>
                                            </div>
                                                             
                                                            





                             <input type="hidden" id="hiddivstat" runat="server" value="0" />

                             <input type="hidden" id="hdnMode" runat="server" />
                             <input type="hidden" id="hidReqNo" runat="server" />
                             <table width="100%" cellpadding="2" cellspacing="0" border="0">
                                 <tr>
                                     <td align="right">
                                         <input type="button" id="btnBack" runat="server" value="View Previous"  class="NewButton" onclick="DisplayPreviousEntryView()" style="height: 30px; width: 100px;" />
                                
                            </td>
                            <td>
                                  <asp:Button ID="btSave" runat="server" Text="Save[Alt+S]" Style="height: 30px; width: 100px;" CssClass="NewButton" UseSubmitBehavior="false"/>
                                        </td>
                                    <td align="right">
                                        <asp:Button ID="btnClear" runat="server" Text="Clear" Style="height: 30px; width: 100px;display:none;" CssClass="NewButton" />
                            </td>
                        </tr>
                    </table>
                  
                   
                </div>

            </ContentTemplate>
        </asp:UpdatePanel>
  
    <!--SummaryDiv"-->
    </form>
</body>
</html>
