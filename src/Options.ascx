<%@ Control Language="vb" AutoEventWireup="false" Inherits="PRIRIMEX.DNN.Modules.SimpleFeedback.SimpleFeedbackOptions" Codebehind="Options.ascx.vb" %>
<TABLE class="Normal" id="OptionsTable" cellSpacing="0" cellPadding="2" border="0">
	<TR>
		<TD class="SubHead">Domain :</TD>
		<TD class="Normal">
			<asp:textbox id="DomainTxt" runat="server" Columns="45" maxlength="255"></asp:textbox>
		</TD>
	</TR>
	<TR>
		<TD class="SubHead" vAlign="top">Recipients :</TD>
		<TD class="Normal">
			<asp:textbox id="RecipientTxt" runat="server" Columns="30" maxlength="255"></asp:textbox>
			<asp:linkbutton id="BtnRecipientAdd" cssclass="dnnSecondaryAction" runat="server" text="Add" /><br>
			<asp:ListBox id="RecipientsList" runat="server" width="216px" Rows="5"></asp:ListBox>
			<asp:linkbutton id="BtnRecipientRemove" cssclass="dnnSecondaryAction" runat="server" text="Remove" />
		</TD>
	</TR>
	<TR>
		<TD class="SubHead" vAlign="top">Subjects :</TD>
		<TD class="Normal">
			<asp:textbox id="SubjectTxt" runat="server" Columns="30" maxlength="255"></asp:textbox>
			<asp:linkbutton id="BtnSubjectAdd" cssclass="dnnSecondaryAction" runat="server" text="Add" /><br>
			<asp:ListBox id="SubjectsList" runat="server" width="216px" Rows="5"></asp:ListBox>
			<asp:linkbutton id="BtnSubjectRemove" cssclass="dnnSecondaryAction" runat="server" text="Remove" />
		</TD>
	</TR>
	<TR>
		<TD vAlign="right" colSpan="2" height="25">
			<asp:linkbutton id="cmdUpdateOptions" cssclass="dnnPrimaryAction" runat="server" text="Update" />
			<asp:linkbutton id="cmdCancelOptions" cssclass="dnnSecondaryAction" runat="server" text="Cancel" causesvalidation="False" />
		</TD>
	</TR>
</TABLE>
