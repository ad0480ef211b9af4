Imports VimApi_60

''' <summary>
''' Connection settings. Current is the vCenter the backup works with; Primary is the host that file
''' copies read from and Secondary the host that host-to-host transfers write to.
''' </summary>
Public Class Config
    Public Shared Current As Config
    Public Shared Primary As Config
    Public Shared Secondary As Config

    Public Connection As Connection
    Public Vim As VimConnection
    Public VimHelper As VimHelper

    Public Sub New(ByVal address As String, ByVal userName As String, ByVal password As String)
        Connection = New Connection With {.Address = address, .UserName = userName, .Password = password}
        Vim = New VimConnection(Connection)
        VimHelper = New VimHelper(Vim)
    End Sub
End Class

Public Class Connection
    ''' <summary>
    ''' The vCenter's service address; datastore files are addressed below it as datastore/path.
    ''' </summary>
    Public Address As String
    Public UserName As String
    Public Password As String
End Class

''' <summary>
''' One vCenter service and its login session.
''' </summary>
Public Class VimConnection
    Private ReadOnly connection As Connection
    Private ReadOnly service As VimService
    Private content As ServiceContent
    Private Shared ReadOnly serviceInstance As New ManagedObjectReference With {.type = "ServiceInstance", .Value = "ServiceInstance"}
    Private Shared ReadOnly sessionManager As New ManagedObjectReference With {.type = "SessionManager", .Value = "SessionManager"}

    Public Sub New(ByVal connection As Connection)
        Me.connection = connection
        service = New VimService With {.Url = connection.Address}
    End Sub

    Public Function GetService() As VimService
        Return service
    End Function

    Public Function GetServiceContent() As ServiceContent
        If content Is Nothing Then content = service.RetrieveServiceContent(serviceInstance)
        Return content
    End Function

    Public Sub OpenSession()
        service.Login(sessionManager, connection.UserName, connection.Password, Nothing)
    End Sub

    Public Sub CloseSession()
        service.Logout(sessionManager)
    End Sub
End Class

Public Class VimHelper
    Private ReadOnly vim As VimConnection

    Public Sub New(ByVal vim As VimConnection)
        Me.vim = vim
    End Sub

    ''' <summary>
    ''' Blocks until the task has succeeded; a failed task throws.
    ''' </summary>
    Public Sub WaitForTask(ByVal task As ManagedObjectReference)
        Do
            Select Case CStr(GetProperty(task, "info.state"))
                Case "success"
                    Return
                Case "error"
                    Throw New InvalidOperationException("Task " & task.Value & " failed.")
            End Select
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    Public Function GetProperty(ByVal moRef As ManagedObjectReference, ByVal propertyPath As String) As Object
        Return vim.GetService().RetrieveProperty(moRef, propertyPath)
    End Function
End Class
