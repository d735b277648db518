Partial Public Class EMR_ExaminationSummary

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''lblFrom control.
    '''</summary>
    Protected WithEvents lblFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblTo control.
    '''</summary>
    Protected WithEvents lblTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtFrmDate control.
    '''</summary>
    Protected WithEvents txtFrmDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtToDate control.
    '''</summary>
    Protected WithEvents txtToDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnShow control.
    '''</summary>
    Protected WithEvents btnShow As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''divTreatmentPacs control.
    '''</summary>
    Protected WithEvents divTreatmentPacs As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divPeriod control.
    '''</summary>
    Protected WithEvents divPeriod As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdnPrintRights control.
    '''</summary>
    Protected WithEvents hdnPrintRights As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''rptrExm control.
    '''</summary>
    Protected WithEvents rptrExm As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
End Class
