<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="recordedsessions.aspx.vb" Inherits="admin_remotesessions_recordedsessions" EnableViewState="true" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
<link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" runat="server" />
<link href="~/App_Themes/Menu.Metro.css" rel="stylesheet" type="text/css" runat="server" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8397.min.js"></script>
<title></title>
<asp:literal id="litHead" runat="server" />
<telerik:RadCodeBlock runat="server">
                        
        <script type="text/html" id="GridMenuTemplate">        
            <ul class="metroMenu">            
                <li><span style="cursor: pointer;" class="rmExpandDown"></span></li>
		        <li><span onclick="cmd('Edit','#= SessionRecordingID #~#= FileName #~#= InProgress #');" class="BaseColor rmLink rmRootLink"><img src="<%= Telerik.Web.SkinRegistrar.GetWebResourceUrl(Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %>" class="rgActionEdit" />Edit</span></li>
		        <li><span class="BaseColor rmLink rmRootLink" onclick="cmd('Delete','#= SessionRecordingID #~#= FileName #~#= InProgress #');">Delete</span></li>
            </ul>
        </script>

</telerik:RadCodeBlock>
<telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
<script type="text/javascript">

    function onGridMenuClicked(sender, eventArgs) {
        var item = eventArgs.get_item();

        var commandArgs = item.get_value().split("¿");
        
        if (item.get_text() == 'Delete') {
            var alertMessage = "Are you sure you want to delete the recorded session?";
            var proceed = confirm(alertMessage);
            if (!proceed) {
                eventArgs.set_cancel(true);
                sender.findItemByValue("RootMenu").close();
            }
        }        
    }

    function GridActionsIndexChanging(sender, eventArgs) {
        var numberRecords = eventArgs.get_item().get_value()

        if (numberRecords == '0') {
            var alertMessage = "Are you sure you want to display All Records - this could cause slow page loading times depending on how many records there are to display?";
            var proceed = confirm(alertMessage);
            if (!proceed)
                eventArgs.set_cancel(true);
        }
    }
        
    function PlaySessionRecording(SessionRecordingID) {

        var WindowHeight = parseInt(top.self.innerHeight);
        var WindowWidth = parseInt(top.self.innerWidth);
        var strURL = '/admin/remotesessions/playrecordingshell.aspx?SessionRecordingID=' + SessionRecordingID;

        WindowHeight = parseInt(WindowHeight * .95);
        WindowWidth = parseInt(WindowWidth * .95);
        top.openMyRadWindow(strURL, WindowWidth, WindowHeight);
    }

</script>
</telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
     <telerik:RadScriptManager runat="server" ID="RadScriptManager1" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
     <telerik:RadAjaxManager ID="RadAjaxManager1" AsyncPostBackTimeout="3600" runat="server">
     <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="RadGrid1">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                </UpdatedControls>
            </telerik:AjaxSetting>
     </AjaxSettings>

     </telerik:RadAjaxManager>

     <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
         <div class="title"><asp:image runat="server" id="Image2" imageurl="~/images/black-run-16.png" ImageAlign="Baseline" />&nbsp;Remote Session Recordings</div> 
    <div class="line" style="width: 280px;"></div>  
        Below are all the saved recorded Remote Sessions, which you can playback by pressing the appropriate Play button. <br /><br />
    <div>

    </div>
     <telerik:RadGrid ID="RadGrid1" Skin="Metro" EnableLinqExpressions="false" runat="server" AllowPaging="True" AllowSorting="True" 
            AllowMultiRowSelection="true" AutoGenerateColumns="False" PageSize="10" ShowStatusBar="true" AllowColumnResize="True">     
                
        <ClientSettings AllowColumnsReorder="True" EnableRowHoverStyle="True">
            <Resizing AllowResizeToFit="True" AllowColumnResize="True" AllowRowResize="False" ResizeGridOnColumnResize="False" 
                ClipCellContentOnResize="False" EnableRealTimeResize="False" />
        </ClientSettings>       
    
        <GroupingSettings CaseSensitive="false" />
            
        <MasterTableView DataKeyNames="SessionRecordingID, FileName, InProgress" ClientDataKeyNames="SessionRecordingID, FileName, InProgress" AllowFilteringByColumn="True" PagerStyle-Mode="Advanced">

                <Columns>
                              
                    <telerik:GridTemplateColumn DataField="SessionRecordingID" UniqueName="SessionRecordingID" SortExpression="SessionRecordingID" HeaderText="SessionRecordingID" DataType="System.Int32" Visible="false">
                        <ItemTemplate>
                        <%#Eval("SessionRecordingID")%>
                    </ItemTemplate>
                    </telerik:GridTemplateColumn>
            
                    <telerik:GridTemplateColumn UniqueName="ActionsColumn" HeaderText="Actions" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Left" HeaderStyle-Width="60" ItemStyle-Width="60">
                        <ItemTemplate>
                        <telerik:RadMenu ID="RadMenu1" skin="Metro" Style="padding-left: 15px; z-index: 10;" OnClientItemClicking="onGridMenuClicked" OnItemClick="RadMenu1_ItemClick" runat="server"  
                                BorderColor="Transparent" BackColor="Transparent" ForeColor="Transparent" ClickToOpen="True">                                 
                                <ExpandAnimation Duration="1" />
		                        <CollapseAnimation Duration="1" />                 
                                <Items >
                                    <telerik:RadMenuItem GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" Style="height: 18px; margin-top: -2px; cursor: pointer;" PostBack="false" ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png" Value="RootMenu">
                                        <Items>
                                            <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Delete" ImageUrl="~/images/black-delete-16.png" Style="cursor: pointer;" />
                                            <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Mark Recording as Complete" ImageUrl="~/images/black-checkbox-16.png" Style="cursor: pointer;" />
                                        </Items>
                                    </telerik:RadMenuItem>
                                </Items>
                            </telerik:RadMenu>
                    </ItemTemplate>                   
                    </telerik:GridTemplateColumn>

                    <telerik:GridDateTimeColumn DataField="StartTime" HeaderText="Date" SortExpression="StartTime" UniqueName="StartTime" DataType="System.DateTime" ItemStyle-Width="175" HeaderStyle-Width="175" FilterControlWidth="140" AutoPostBackOnFilter="true" 
                            CurrentFilterFunction="Contains">                        
                    </telerik:GridDateTimeColumn>
                                       
                    <telerik:GridTemplateColumn DataField="HostName" UniqueName="HostName" SortExpression="HostName" HeaderText="Host Name Match" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                        <ItemTemplate>
                        <asp:Image runat="Server" ID="HostImage" BorderWidth="0" ImageUrl="~/images/black-hosts-16.png" Style="vertical-align: middle; width: 14px; height: 14px;" />
                        <%# System.Web.HttpUtility.HtmlEncode(Eval("HostName")) %>
                    </ItemTemplate>
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn DataField="RemoteConnectionType" UniqueName="RemoteConnectionType" SortExpression="RemoteConnectionType" HeaderText="Remote Connection Type" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                        <ItemTemplate>
                        <%# System.Web.HttpUtility.HtmlEncode(Eval("RemoteConnectionType")) %>
                    </ItemTemplate>
                    </telerik:GridTemplateColumn>
            
                    <telerik:GridTemplateColumn DataField="UserID" UniqueName="UserID" SortExpression="UserID" HeaderText="Initiated By" DataType="System.String" AllowFiltering="true">
                        <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("UserID")) %></ItemTemplate>
                    </telerik:GridTemplateColumn>
            
                    <telerik:GridTemplateColumn DataField="AuthenticatingUserID" UniqueName="AuthenticatingUserID" SortExpression="AuthenticatingUserID" HeaderText="Authenticating Account" DataType="System.String" AllowFiltering="true">
                        <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("AuthenticatingUserID")) %></ItemTemplate>
                    </telerik:GridTemplateColumn>
            
                    <telerik:GridTemplateColumn DataField="FileName" UniqueName="FileName" SortExpression="FileName" HeaderText="File Name" DataType="System.String" AllowFiltering="true">
                        <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("FileName")) %></ItemTemplate>
                    </telerik:GridTemplateColumn>

                     <telerik:GridTemplateColumn DataField="InProgress" UniqueName="InProgress" SortExpression="InProgress" HeaderText="In Progress" DataType="System.String" HeaderStyle-Width="110" ItemStyle-Width="110" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                        <ItemTemplate><asp:Image runat="Server" ID="InProgressImage" BorderWidth="0" Style="vertical-align: middle;" ImageUrl='<%#IIf(DataBinder.Eval(Container.DataItem, "InProgress") = "True", "~/images/progress.gif", "~/images/spacer.gif")%>' />
                    </ItemTemplate>
                    </telerik:GridTemplateColumn>
            
                    <telerik:GridTemplateColumn DataField="SiteLocation" UniqueName="SiteLocation" SortExpression="SiteLocation" HeaderText="Site Location" DataType="System.String" AllowFiltering="true" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                        <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("SiteLocation")) %></ItemTemplate>
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn DataField="IPAddress" UniqueName="IPAddress" SortExpression="IPAddress" HeaderText="IP Address" DataType="System.String" AllowFiltering="true" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                        <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("IPAddress")) %></ItemTemplate>
                    </telerik:GridTemplateColumn>

                    <telerik:GridTemplateColumn DataField="TotalSessionTime" UniqueName="TotalSessionTime" SortExpression="TotalSessionTime" HeaderText="Duration" DataType="System.String" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center">
                        <ItemTemplate><%# System.Web.HttpUtility.HtmlEncode(Eval("TotalSessionTime")) %></ItemTemplate>
                    </telerik:GridTemplateColumn>
                       
                    <telerik:GridTemplateColumn UniqueName="Enabled" HeaderText="Playback" HeaderStyle-HorizontalAlign="Center" 
                                                ItemStyle-HorizontalAlign="Center" HeaderStyle-Width="100" Reorderable="false" AllowFiltering="false">
						                        <ItemTemplate><asp:ImageButton Runat="server" ID="PlayImage" BorderWidth="0" Style="vertical-align: middle;" ImageUrl='<%#IIf(DataBinder.Eval(Container.DataItem, "InProgress") = "True", "~/images/spacer.gif", "~/images/black-play-16.png")%>' CommandArgument='<%# string.Format("{0}", Eval("SessionRecordingID")) %>' CommandName="PlayRecordedSession" ToolTip="Click to playback recorded session" />
                    </ItemTemplate>
		            </telerik:GridTemplateColumn>       
                </Columns>        
        
        </MasterTableView>
                
        <FilterMenu Skin="Metro" EnableTheming="True">
           <CollapseAnimation Duration="200" Type="OutQuint" />
        </FilterMenu>  
        </telerik:RadGrid>   
    <div style="margin-top: 8px;">
    <div id="GridActions" style="display:inline;" runat="server">
        <asp:LinkButton ID="ReturnButton" CssClass="stLink" CausesValidation="false" runat="server">Return Previous Screen</asp:LinkButton>&nbsp;|&nbsp;
        <telerik:RadComboBox ID="GridActionsComboBox" skin="Metro" Width="160" AutoPostBack="true" OnClientSelectedIndexChanging="GridActionsIndexChanging" runat="server"> 
            <Items>
                <telerik:RadComboBoxItem Text="Grid Layout Actions..." Font-Italic="true" />
                <telerik:RadComboBoxItem Text="Save Grid Layout" value="Save" ImageUrl="/images/black-save-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 10 Records" value="10" ImageUrl="/images/black-bars-10-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 20 Records" value="20" ImageUrl="/images/black-bars-20-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 30 Records" value="30" ImageUrl="/images/black-bars-30-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 40 Records" value="40" ImageUrl="/images/black-bars-40-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 50 Records" value="50" ImageUrl="/images/black-bars-50-16.png" />
                <telerik:RadComboBoxItem Text="Reset to All Records" value="0" ImageUrl="/images/black-bars-all-16.png" />
            </Items>             
        </telerik:RadComboBox>
    </div>
    </div>

    </div>
            </div>
    </telerik:RadAjaxPanel>
    </div>

    
    </form>
</body>
</html>
