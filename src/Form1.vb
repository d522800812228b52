' Runs a chat bot on a local Skype client through SKYPE4COM: Button1 attaches to the client and
' logs the outcome in the list box, Button2 starts the client, and the MessageStatus handler
' answers commands. Each message whose body begins with the trigger character is logged, stripped
' of that character, lowercased and matched against fixed command words, with the reply sent back
' to the same chat.
Imports SKYPE4COMLib
Imports System.Net

Public Class Form1
    Dim WithEvents oSkype As New SKYPE4COMLib.Skype
    Dim Trigger As String = "!"
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            oSkype.Attach(7, False)
            ListBox1.Items.Add("Successfully connected")
            ListBox1.Items.Add("to Skype !")
        Catch ex As Exception
            ListBox1.Items.Add("Can't connect to Skype !")
        End Try
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        oSkype.Client.Start(False, False)
    End Sub
    Private Sub oSkype_MessageStatus(Msg As ChatMessage, Status As TChatMessageStatus) Handles oSkype.MessageStatus
        ' Messages sent from this account count too, so a command typed locally is answered as
        ' well.
        If Status = TChatMessageStatus.cmsReceived Or Status = TChatMessageStatus.cmsSent Then
            Dim Body As String = Msg.Body
            Dim Chat As Chat = Msg.Chat
            Dim WC As New WebClient
            If Body.StartsWith(Trigger) Then
                ListBox1.Items.Add(Date.Now.ToLongTimeString & ": Command '" & Body & "' by " & Msg.Sender.Handle)
                ' Only the first character is cut, matching the one-character trigger; "!Help"
                ' becomes "help", and a bare "!" becomes empty and falls to the not-found reply.
                Body = Body.Remove(0, 1).ToLower
                ' Matches are whole-body, so "!help me" gets the not-found reply.
                If Body = "help" Then
                    Chat.SendMessage("/me .
Skype4GitHub BOT !
~~~~~~~~~~~~~~~~~~
HELP MENU
~~~~~~~~~~~~~~~~~~
!help - Show this menu
!credit - Show the credit of the bot
!whatsnew - Show activity of SampleDev
[https://github.com/SampleDev]
~~~~~~~~~~~~~~~~~~")
                ElseIf Body = "credit" Then
                    Chat.SendMessage("This BOT has been created by SampleDev for GitHub ! [https://github.com/SampleDev]")
                ElseIf Body = "whatsnew" Then
                    ' This blocks the handler until the page arrives; the page text is posted
                    ' unchanged. A page that can't be had gets a reply that says so.
                    Try
                        Dim source As String = WC.DownloadString("http://botnews.example/whatsnew.html")
                        Chat.SendMessage("On GitHub : " & source)
                    Catch ex As WebException
                        Chat.SendMessage("Can't get the news, try again later !")
                    End Try
                Else
                    Chat.SendMessage("Command not found ! > !help")
                End If
            End If
        End If
    End Sub

End Class
