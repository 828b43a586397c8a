Partial Public Class UL_CSHBusinessAct_Add_can
    Inherits System.Web.UI.Page

End Class
