<%@ Control Language="vb" AutoEventWireup="false" Inherits="PRIRIMEX.DNN.Modules.SimpleFeedback.SimpleFeedback" Codebehind="SimpleFeedback.ascx.vb" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<TABLE class="Normal" id="EmailTable" cellSpacing="0" cellPadding="0" border="0" runat="server">
	<TR>
		<TD class="SubHead" id="NameCell" runat="server">Name : </TD>
		<TD class="Normal" id="txtName" runat="server">
			<asp:textbox id="EmailSenderName" runat="server" Columns="45" maxlength="255"></asp:textbox>
		</TD>
	</TR>
	<TR>
		<TD class="SubHead" id="SenderAddressCell" runat="server">My Email Address :</TD>
		<TD class="Normal" id="txtEmail" runat="server">
			<asp:textbox id="EmailSenderEmail" runat="server" Columns="45" maxlength="255"></asp:textbox>
		</TD>
	</TR>
	<TR>
		<TD class="SubHead" id="SubjectCell" runat="server">Subject:</TD>
		<TD class="Normal" id="txtSubject" runat="server">
			<asp:dropdownlist id="EmailSubject" runat="server"></asp:dropdownlist>
		</TD>
	</TR>
	<TR>
		<TD class="SubHead" id="MessageCell" runat="server" vAlign="top">Message:</TD>
		<TD class="Normal" id="txtMsg" runat="server">
			<TEXTAREA id="EmailMessage" style="WIDTH: 318px; HEIGHT: 102px" cols="40" rows="5" name="Message"
				runat="server"></TEXTAREA>
		</TD>
	</TR>
	<TR>
		<TD id="SelectCell" runat="server" colSpan="2">
			<TABLE id="Table7" cellSpacing="1" cellPadding="1" width="100%" border="0">
				<TR>
					<TD class="SubHead" id="RecipientCell" runat="server">Recipient : </TD>
					<TD class="Normal">
						<asp:DropDownList id="EmailRecipient" runat="server" width="216px"></asp:DropDownList></TD>
                                                
				</TR>
			</TABLE>
		</TD>
	</TR>
	<TR>
		<TD class="usr-action-preview" vAlign="right" colSpan="2" height="25">
			
			<asp:linkbutton id="SendButton" cssclass="dnnSecondaryAction" runat="server" text="Enviar" />
			<asp:linkbutton id="CancelButton" cssclass="dnnSecondaryAction" runat="server" text="Cancelar" />
		</TD>
	</TR>
</TABLE>
<asp:linkbutton id="UpdateButton" runat="server" causesvalidation="False" visible="False"></asp:linkbutton>
<br>
<asp:Label ID="lblMessage" runat="server"></asp:Label>
