' Stand-in for the product's sign-in service and for its Passwords tree, which hands the wizard
' its tree context through the session. SignIn.axd?UserID=...&ReturnUrl=... signs that user in
' with a forms-authentication cookie, keeps every other query value in the Session under its own
' name (ParentNodeID, ParentSiteID, InheritingPermissions, NavigatedFromAdministration), and
' redirects to ReturnUrl (the wizard when none).
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim query As Specialized.NameValueCollection = context.Request.QueryString
        If String.IsNullOrEmpty(query("UserID")) Then
            context.Response.ContentType = "text/plain"
            context.Response.Write("Sign in with SignIn.axd?UserID=<user>&ReturnUrl=<page>: no UserID was given.")
            Return
        End If

        context.Session.Clear()
        For Each key As String In query.AllKeys
            If key <> "UserID" AndAlso key <> "ReturnUrl" Then context.Session(key) = query(key)
        Next
        FormsAuthentication.SetAuthCookie(query("UserID"), False)
        context.Response.Redirect(If(query("ReturnUrl"), "~/AddPLWizardShared.aspx"))
    End Sub
End Class
