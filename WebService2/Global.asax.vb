Imports System.Web
Imports System.Web.SessionState

Public Class [Global]
    Inherits System.Web.HttpApplication

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        'CODEGEN: The Web Services Designer requires the following method call
        'Do not modify this method with the code editor.
    End Sub

    Public Sub Application_Start(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires when the application is started
    End Sub

    Public Sub Session_Start(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires when the session is started
    End Sub

    Public Sub Application_BeginRequest(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires at the beginning of each request
    End Sub

    Public Sub Application_AuthenticateRequest(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires upon attempting to authenticate the use
    End Sub

    Public Sub Application_Error(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires when an error occurs
    End Sub

    Public Sub Session_End(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires when the session ends
    End Sub

    Public Sub Application_End(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Fires when the application ends
    End Sub

End Class
