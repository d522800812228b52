' A stand-in for the Skype4COM library and the Skype desktop client, which these machines lack.
' Client.Start starts the stand-in client; once it runs, Attach reads standard input, where each
' line "handle: text" is a chat message received from that handle, and the messages this account
' sends are written to standard output. Only the members that the bot calls are here.
Imports System.Threading

Public Enum TChatMessageStatus
    cmsSent = 1
    cmsReceived = 2
End Enum

Public Class User
    Public Property Handle As String
End Class

Public Class ChatMessage
    Public Property Body As String
    Public Property Chat As Chat
    Public Property Sender As User
End Class

Public Class Chat
    Friend Owner As Skype

    Public Sub SendMessage(MessageText As String)
        Console.Out.WriteLine(MessageText)
        Owner.Raise(Me, Environment.UserName, MessageText, TChatMessageStatus.cmsSent)
    End Sub
End Class

Public Class Client
    Friend Running As Boolean

    Public Sub Start(Minimized As Boolean, Nosplash As Boolean)
        Running = True
    End Sub
End Class

Public Class Skype
    Public Event MessageStatus(pMessage As ChatMessage, Status As TChatMessageStatus)
    Public ReadOnly Property Client As New Client
    Private Context As SynchronizationContext

    Public Sub Attach(Protocol As Integer, Wait As Boolean)
        If Not Client.Running Then Throw New InvalidOperationException("The Skype client is not running.")
        If Context IsNot Nothing Then Return
        Context = If(SynchronizationContext.Current, New SynchronizationContext)
        Dim Reader As New Thread(AddressOf ReadMessages) With {.IsBackground = True}
        Reader.Start()
    End Sub

    Private Sub ReadMessages()
        Dim Chat As New Chat With {.Owner = Me}
        Dim Line As String = Console.In.ReadLine()
        Do Until Line Is Nothing
            Dim Colon As Integer = Line.IndexOf(":"c)
            If Colon > 0 Then Raise(Chat, Line.Substring(0, Colon).Trim, Line.Substring(Colon + 1).Trim, TChatMessageStatus.cmsReceived)
            Line = Console.In.ReadLine()
        Loop
    End Sub

    Friend Sub Raise(Chat As Chat, Handle As String, Body As String, Status As TChatMessageStatus)
        Dim Message As New ChatMessage With {.Body = Body, .Chat = Chat, .Sender = New User With {.Handle = Handle}}
        Context.Post(Sub(State) RaiseEvent MessageStatus(Message, Status), Nothing)
    End Sub
End Class
