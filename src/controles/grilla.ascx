<%@ Control Inherits="samm_controles.controles_grilla" %>
<asp:GridView ID="grv_grilla" runat="server" AutoGenerateColumns="true" AllowPaging="true" PageSize="10" AllowSorting="true"
    DataKeyNames="id" CellPadding="3" OnPageIndexChanging="grv_grilla_PageIndexChanging" OnSorting="grv_grilla_Sorting"
    OnSelectedIndexChanged="grv_grilla_SelectedIndexChanged">
    <Columns>
        <asp:CommandField ShowSelectButton="true" SelectText="&gt;" />
    </Columns>
    <HeaderStyle BackColor="#DDDDDD" />
    <SelectedRowStyle Font-Bold="true" BackColor="#FFE08C" />
</asp:GridView>
<asp:Label ID="lbl_cantidad" runat="server" />
