''' <summary>
''' On first load the page checks the session and, when no billing outlet code is stored, asks the
''' browser to run changeOutlet(). It then copies that code to OutletCode, and any exception is
''' logged instead of rethrown.
''' </summary>
Public Class Billing_BillingHome
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objGen As New GenFunction
        Try

            objGen.CheckSession()
            If IsPostBack = False Then

                objGen.RunScript(Me, "if('" + Session("Billingoucode") + "'==''){ changeOutlet();}", True)


                ' Runs on every non-postback load, even when the stored code is empty.
                Session("OutletCode") = Session("Billingoucode")

            End If


        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
