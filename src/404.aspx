<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="404.aspx.vb" Inherits="error_404" EnableViewState="false" ViewStateEncryptionMode="Always" %>


<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link rel="shortcut icon" type="image/x-icon" href="~/images/favicon.ico" />
    <link rel="stylesheet" type="text/css" href="~/App_Themes/stylesheet-8000.css" />
    <title></title>
    
    <asp:literal id="litHead" runat="server"/>
<style type="text/css">
 html, body, form 
{
height:100%;
margin:0;
padding:0;
overflow:hidden;
}

#wrapper {
width: 100%;
height: 100%;
margin: auto;
position: relative;
}

#header {
height: 62px !important;
}

#headerTable {
    height: 36px !important; /* 36 pixels less than #header  */
}

#content {
position:absolute;
top: 74px !important;
bottom: 50px !important;
width:100%;
overflow: none;
}

#footer {
height: 40px !important;
width:100%;
position:absolute;
bottom:0;
color: #fff;
}           
</style>
<script type="text/javascript">
    function RedirectURL(URL) {
        document.location.href = URL;
    } 
</script>
</head>
<body class="PageBackground">
<form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" AsyncPostBackTimeout='3600' runat="server"></telerik:RadScriptManager>
    <div style="height: 100%;" class="PageBackground">
        <div id="wrapper">
            <!-- Header -->
            <div id="header" class="BaseColor">
                <table style="width: 100%; border-style: none;">
                    <tr>
                        <td style="padding-top: 3px; vertical-align: top;">
                            <a href="/" title="Passwordstate Home Page">
                                <img id="PasswordstateLogo" runat="server" src="/images/logos/passwordstate_logo.png" alt="Passwordstate Home Page" style="float: left; border-style: none; margin-left: -3px; padding-right: 10px;" />
                            </a>
                        </td>
                    </tr>
                </table>
                <div style="height: 25px; background-color: #f5f6f7; padding-top: 7px;">
                    <div id="NavTitle" class="panelTitle" style="float: left; width: 270px; margin-left: 7px;"></div>
                </div>
            </div>

            <!-- Content -->
            <div id="content">
                <div id="pageContainer" class="pageContainer" style="height: 100%">
                    <div id="PageNotFoundDiv" runat="server" visible="true">
                        <div class="title"><asp:image ID="Image2" runat="server" ImageUrl="~/images/black-error-16.png" ImageAlign="Baseline" />&nbsp;Page Not Found Error</div> 
                        <div class="line" style="width: 220px;"></div>
                        Please note the page you were looking for could not be found - we apologise for the inconvenience. <br /><br />
                        If you believe this is caused by an error, CybeNex would appreciate if you could report the issue to us.<br /><br /><br />
                    </div>
                    <div id="PermalinkDiv" runat="server" visible="false">
                        <div class="title"><asp:image ID="Image1" runat="server" ImageUrl="~/images/black-web-servers-16.png" ImageAlign="Baseline" />&nbsp;Permalink Loading</div> 
                        <div class="line" style="width: 200px;"></div>
                        A Permalink URL link is currently loading.<br /><br />
                        Please Wait....&nbsp;&nbsp;&nbsp;&nbsp;<asp:image ID="Image3" runat="server" ImageUrl="~/images/progress.gif" ImageAlign="Baseline" /><br /><br />
                    </div>
                </div>
            </div>
        </div>
    </div>
</form>            
</body>
</html>
