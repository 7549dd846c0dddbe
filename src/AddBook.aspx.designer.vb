Option Strict On
Option Explicit On


Namespace Prototype
Partial Public Class AddBook

    '''<summary>
    '''TB_BookName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_BookName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TB_Author control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_Author As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TB_Year control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_Year As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rbl_stars control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbl_stars As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''TB_Series control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_Series As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''f_picture control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents f_picture As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''TB_Desc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_Desc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TB_MainCh control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_MainCh As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TB_Pages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_Pages As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TB_WikiLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TB_WikiLink As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Btn_add control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Btn_add As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
