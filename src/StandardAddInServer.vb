' Serves as the add-in's entry point. Activate publishes the application in the shared InvApp for
' other code, then builds MyButton, which registers and places the ribbon command. If that throws,
' the message is shown and activation ends without the button. The other members are empty.
Imports System.Runtime.InteropServices
Imports Inventor

''' <summary>
''' MyButton reads this GUID to build the command's client id.
''' </summary>
<ComVisible(True)>
<Guid("34a1d805-27d7-4008-b28c-6e158508b4fa")>
Public Class StandardAddInServer
    Implements ApplicationAddInServer

    Public Shared InvApp As Application

    Private _myButton As MyButton

    Public Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean) Implements ApplicationAddInServer.Activate

        ' Makes Inventor Application objects available elsewhere in the AddIn
        InvApp = AddInSiteObject.Application

        Try
            _myButton = New MyButton(AddInSiteObject.Application)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    Public Sub Deactivate() Implements ApplicationAddInServer.Deactivate
    End Sub

    Public Sub ExecuteCommand(CommandID As Integer) Implements ApplicationAddInServer.ExecuteCommand
    End Sub

    Public ReadOnly Property Automation As Object Implements ApplicationAddInServer.Automation
        Get
            Return Nothing
        End Get
    End Property

End Class
