' Fetches the signed-in user's role names from the business tier and reapplies a stored role list
' to the current request's user, so that IsInRole checks answer from that list.
Imports System.Security.Principal
Imports System.Web

Public Class RoleBasedSecurity

    Public Sub New()

    End Sub

    Public Sub RestoreRoles(ByVal sRoles() As String)
        If (Not System.Web.HttpContext.Current.User Is Nothing) Then
            If (System.Web.HttpContext.Current.User.Identity.IsAuthenticated) Then
                ' Keeps the existing identity. The user is replaced only when authenticated.
                System.Web.HttpContext.Current.User = New System.Security.Principal.GenericPrincipal( _
                    System.Web.HttpContext.Current.User.Identity, sRoles)
            End If
        End If
    End Sub

    Public Function GetRoles() As String()
        Dim objBusinessLogic As SurveyAdminLogic.BusinessLogic
        Dim asRoles As String()

        Dim iError As Int32
        objBusinessLogic = New SurveyAdminLogic.BusinessLogic()
        Try
            ' If this call throws, asRoles stays Nothing and is returned as is. iError is never
            ' checked.
            asRoles = objBusinessLogic.GetRoles(System.Web.HttpContext.Current.User.Identity.Name, iError)
        Catch x As Exception

        End Try
        objBusinessLogic = Nothing
        Return asRoles

    End Function

End Class
