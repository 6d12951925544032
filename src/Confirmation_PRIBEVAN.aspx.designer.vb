Option Strict On
Option Explicit On


Partial Public Class Confirmation_PRIBEVAN

    '''<summary>
    '''eventname0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents eventname0 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''mainfirstname1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mainfirstname1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''eventname1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents eventname1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''eventname3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents eventname3 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''regid2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents regid2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''amtpayable2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amtpayable2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''regid1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents regid1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''mainfirstname2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mainfirstname2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''maincontactno1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents maincontactno1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''groupindDiv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents groupindDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''adultpax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents adultpax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''nwapax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents nwapax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''childpax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents childpax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''infantpax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents infantpax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''youthpax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents youthpax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''grppax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grppax As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''amtpayable1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents amtpayable1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''registrantLbl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents registrantLbl As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''groupinglist control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents groupinglist As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''timing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents timing As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''chequeTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chequeTo As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''eventname2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents eventname2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''grptxtred control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grptxtred As Global.System.Web.UI.WebControls.Literal
End Class
