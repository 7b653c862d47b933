' Puts a newline and the styling returned by Common.ReturnCSSStyling into the head literal, on
' first load only.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class error_blockedipaddress
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            litHead.Text = System.Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()
        End If
    End Sub

End Class
