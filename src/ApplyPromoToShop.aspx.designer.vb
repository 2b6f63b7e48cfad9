Option Strict On
Option Explicit On

Partial Public Class Promotions_ApplyPromoToShop
    
    '''<summary>
    '''ColList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ColList As Global.System.Web.UI.WebControls.ListBox
    
    '''<summary>
    '''MoveRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MoveRight As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''MoveLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MoveLeft As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''SelColList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SelColList As Global.System.Web.UI.WebControls.ListBox
    
    '''<summary>
    '''mgsResult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents mgsResult As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''ApplyToShop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ApplyToShop As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''Cancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Cancel As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''SetBarnch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SetBarnch As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
