Partial Public Class EventSignup1
    
    '''<summary>headjs control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents headjs As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>EventSignupForm control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents EventSignupForm As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>ScriptManager1 control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    
    '''<summary>lblevent control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblevent As Global.System.Web.UI.WebControls.Label
    
    '''<summary>lblshortdesc control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblshortdesc As Global.System.Web.UI.WebControls.Label
    
    '''<summary>lblusername control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblusername As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtusername control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtusername As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>lblpassword control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblpassword As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtpassword control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtpassword As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>rfvfirstname control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents rfvfirstname As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>lblfirstname control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblfirstname As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtfirstname control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtfirstname As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>rfvlastname control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents rfvlastname As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>lbllastname control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lbllastname As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtlastname control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtlastname As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>rfvnric control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents rfvnric As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>lblnric control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblnric As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtnric control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtnric As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>rfvcontactno control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents rfvcontactno As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>lblcontactno control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblcontactno As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtcontactno control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtcontactno As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>rfvmobile control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents rfvmobile As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>lblmobile control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblmobile As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtmobile control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtmobile As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>rfvemail control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents rfvemail As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>RegularExpressionValidator1 control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents RegularExpressionValidator1 As Global.System.Web.UI.WebControls.RegularExpressionValidator
    
    '''<summary>lblemailaddress control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblemailaddress As Global.System.Web.UI.WebControls.Label
    
    '''<summary>txtemailaddress control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents txtemailaddress As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>lblrolename control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents lblrolename As Global.System.Web.UI.WebControls.Label
    
    '''<summary>ddlrolename control.</summary>
    '''<remarks>Auto-generated field.</remarks>
    Protected WithEvents ddlrolename As Global.iControls.iDropDownList
End Class
