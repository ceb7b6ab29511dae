<%@ Control Language="C#" AutoEventWireup="true" Inherits="galdeno.Modules.ContentPro.View" %>
<asp:HiddenField ID="userid" runat="server" />
<asp:HiddenField ID="Reply" runat="server" />
<asp:HiddenField ID="ReplyID" runat="server" />
<asp:HiddenField ID="CID" runat="server" />
<asp:HiddenField ID="H_ID" runat="server" />
<asp:HiddenField ID="H_ModuleID" runat="server" />
<div id="pnlStepOne" runat="server">
    <asp:LinkButton ID="BConfig" runat="server" CausesValidation="false" OnClick="BConfig_Click" />
</div>
<div id="pnlStepNormal" runat="server">
    <asp:LinkButton ID="BAddArtEditMode" runat="server" CausesValidation="false" OnClick="BAddArtEditMode_Click" />
    <asp:PlaceHolder ID="PH_Content" runat="server" />
    <div id="pnlList" runat="server" class="cpPaging">
        <asp:PlaceHolder ID="pnlFirst" runat="server" />
        <asp:PlaceHolder ID="pnlPrev" runat="server" />
        <asp:PlaceHolder ID="pnlPages" runat="server" />
        <asp:PlaceHolder ID="pnlNext" runat="server" />
        <asp:PlaceHolder ID="pnlLast" runat="server" />
    </div>
    <div id="pnlComments" runat="server" class="cpComments">
        <asp:Label ID="lblCommentsJoin" runat="server" Text="Join the conversation." />
        <asp:Label ID="lblCommentsMsg" runat="server" Text="Leave a comment below." />
        <asp:PlaceHolder ID="PHComments" runat="server" />
        <asp:PlaceHolder ID="pnlNewCommentLogged" runat="server">
            <div>
                <textarea id="CommentAreaLogged" runat="server" rows="5" cols="60"></textarea>
                <asp:RequiredFieldValidator ID="valComment" runat="server" ControlToValidate="CommentAreaLogged" ValidationGroup="CommentLogged" Display="Dynamic" ErrorMessage="Please write a comment." />
            </div>
            <asp:LinkButton ID="BAddCommentLogged" runat="server" Text="Submit comment" ValidationGroup="CommentLogged" OnClick="BAddComment_Click" />
        </asp:PlaceHolder>
        <asp:PlaceHolder ID="pnlNewComment" runat="server">
            <div>
                <span id="Nicknamelbl" runat="server">Name</span>
                <asp:TextBox ID="Nicknametxt" runat="server" />
                <asp:RequiredFieldValidator ID="valCommentName" runat="server" ControlToValidate="Nicknametxt" ValidationGroup="CommentAnon" Display="Dynamic" ErrorMessage="Please enter your name." />
            </div>
            <div>
                <span id="Emaillbl" runat="server">Email</span>
                <asp:TextBox ID="Emailtxt" runat="server" />
                <asp:RequiredFieldValidator ID="valCommentEmail" runat="server" ControlToValidate="Emailtxt" ValidationGroup="CommentAnon" Display="Dynamic" ErrorMessage="Please enter your email." />
            </div>
            <div>
                <span id="YourCommentlbl" runat="server">Your comment</span>
                <textarea id="CommentArea" runat="server" rows="5" cols="60"></textarea>
                <asp:RequiredFieldValidator ID="valCommentAnon" runat="server" ControlToValidate="CommentArea" ValidationGroup="CommentAnon" Display="Dynamic" ErrorMessage="Please write a comment." />
            </div>
            <asp:LinkButton ID="BAddComment" runat="server" Text="Submit comment" ValidationGroup="CommentAnon" OnClick="BAddComment_Click1" />
            <asp:LinkButton ID="BRAddComment" runat="server" Text="Cancel" CausesValidation="false" OnClick="BRAddCommentLogged_Click" />
        </asp:PlaceHolder>
        <div id="pnlEditComment" runat="server">
            <span id="EditCommentlbl" runat="server">Edit comment</span>
            <textarea id="EditCommentArea" runat="server" rows="5" cols="60"></textarea>
            <asp:LinkButton ID="BEditComment" runat="server" Text="Save" CausesValidation="false" OnClick="BEditComment_Click" />
            <asp:LinkButton ID="BREditComment" runat="server" Text="Cancel" CausesValidation="false" OnClick="BREditComment_Click" />
        </div>
    </div>
</div>
