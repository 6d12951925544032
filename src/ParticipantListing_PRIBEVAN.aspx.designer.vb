Option Strict On
Option Explicit On


Partial Public Class ParticipantListing_PRIBEVAN

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''GroupingReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GroupingReport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''PaidGroupingReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PaidGroupingReport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''UPaidGroupingReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UPaidGroupingReport As Global.System.Web.UI.WebControls.Button
End Class
