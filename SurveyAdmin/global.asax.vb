Option Strict On
Option Explicit On 

Imports System.Security.Principal

''' <summary>
''' Application class for the admin pages; only the session events below do any work.
''' </summary>
Public Class _Global
    Inherits System.Web.HttpApplication

#Region " Component Designer generated code "

    'Required by the Component Designer.  Do not modify using the code editor.
    Private components As System.ComponentModel.Container

    Private Sub InitializeComponent()
        '
        'Global
        '
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started

    End Sub

    ''' <summary>
    ''' Every new session starts with no pending error and only the anonymous role, so pages that
    ''' read the code or restore roles find values on their first request.
    ''' </summary>
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session.Add(Constants.SESSION_CODE, Constants.ERROR_NO_ERROR)
        Session.Add(Constants.SESSION_ROLES, New String() {Constants.ROLE_USER})
        ' Fires when the session is started

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs

    End Sub

    ''' <summary>
    ''' Session_End fires only for in-process session state.
    ''' </summary>
    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        Session.Clear()
        Session.RemoveAll()
        ' Fires when the session ends

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends

    End Sub

End Class
