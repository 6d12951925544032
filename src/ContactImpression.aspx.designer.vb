Partial Public Class ContactImpression
    
    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    
    '''<summary>
    '''sr1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sr1 As Global.iControls.SkinResource
    
    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    
    '''<summary>
    '''lblError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Subject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Subject As Global.Telerik.Web.UI.RadComboBox
    
    '''<summary>
    '''InvitedBy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents InvitedBy As Global.iContact.iContactPickerACTB
    
    '''<summary>
    '''FirstVisit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FirstVisit As Global.System.Web.UI.WebControls.RadioButtonList
    
    '''<summary>
    '''Openness control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Openness As Global.System.Web.UI.WebControls.RadioButtonList
    
    '''<summary>
    '''BeforeChurch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BeforeChurch As Global.System.Web.UI.WebControls.RadioButtonList
    
    '''<summary>
    '''OverallImpression control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverallImpression As Global.System.Web.UI.WebControls.RadioButtonList
    
    '''<summary>
    '''ILike_Interaction control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_Interaction As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''ILike_Worship control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_Worship As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''ILike_Atmosphere control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_Atmosphere As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''ILike_Message control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_Message As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''ILike_Ministry control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_Ministry As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''ILike_Others control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_Others As Global.System.Web.UI.WebControls.CheckBox
    
    '''<summary>
    '''ILike_OthersTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ILike_OthersTxt As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''PeopleImpression control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PeopleImpression As Global.System.Web.UI.WebControls.RadioButtonList
    
    '''<summary>
    '''LikeTo_ComeAgain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LikeTo_ComeAgain As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''LikeTo_KnowMore control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LikeTo_KnowMore As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''LikeTo_KnowBecomeC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LikeTo_KnowBecomeC As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''LikeTo_KnowBecomeCBut control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LikeTo_KnowBecomeCBut As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''LikeTo_KnowBecomeCButTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LikeTo_KnowBecomeCButTxt As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''LikeTo_NotNow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LikeTo_NotNow As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''IamC_New control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IamC_New As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''IamC_Occasional control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IamC_Occasional As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''IamC_Renew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IamC_Renew As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''IamC_LookingForChurch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IamC_LookingForChurch As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''IamC_AttAnotherChurch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IamC_AttAnotherChurch As Global.System.Web.UI.WebControls.RadioButton
    
    '''<summary>
    '''IamC_AttAnotherChurchTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IamC_AttAnotherChurchTxt As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''GodWantsMeTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GodWantsMeTo As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''PlsPrayFor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PlsPrayFor As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''ReasonsForVisit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReasonsForVisit As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''VisitRemarks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VisitRemarks As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''btnSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
End Class
