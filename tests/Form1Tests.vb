Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' Drives Form1 as a user would: clicks its buttons, types chat lines into the Skype stand-in's
' standard input and reads the bot's replies from its standard output.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Output As New StringWriter
    Private ReadOnly Bot As New SkypeBot4GitHub.Form1

    Public Sub New()
        ' This must be set before the bot attaches, since Attach captures
        ' SynchronizationContext.Current; otherwise it falls back to a plain
        ' SynchronizationContext, whose Post runs events on the thread pool instead of the form's
        ' thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Console.SetOut(Output)
        Bot.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Bot.Dispose()
    End Sub

    Private Sub Click(Name As String)
        CType(Bot.Controls(Name), Button).PerformClick()
    End Sub

    Private Function Log() As String()
        Return CType(Bot.Controls("ListBox1"), ListBox).Items.Cast(Of String).ToArray
    End Function

    ''' <summary>
    ''' The loop checks Done after each round of DoEvents and a 10 ms sleep, so Pump(10, check)
    ''' returns as soon as check is true, and after 10 seconds at most.
    ''' </summary>
    Private Sub Pump(Seconds As Double, Optional Done As Func(Of Boolean) = Nothing)
        Dim Until As Date = Date.Now.AddSeconds(Seconds)
        Do Until Date.Now > Until OrElse (Done IsNot Nothing AndAlso Done())
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ' Starts the client, connects and types the lines; waits for the expected reply, then a little
    ' longer, so that a reply too many shows too.
    Private Function Chat(Lines As String, Expected As String) As String
        Console.SetIn(New StringReader(Lines))
        Click("Button2")
        Click("Button1")
        Pump(10, Function() Output.ToString.Contains(Expected))
        Pump(0.3)
        Return Output.ToString
    End Function

    <Fact>
    Public Sub ConnectBeforeTheClientStartsFails()
        Click("Button1")
        Assert.Equal({"Can't connect to Skype !"}, Log())
    End Sub

    <Fact>
    Public Sub StartThenConnectSucceeds()
        Click("Button2")
        Click("Button1")
        Assert.Equal({"Successfully connected", "to Skype !"}, Log())
    End Sub

    <Fact>
    Public Sub HelpIsAnsweredOnceAndLogged()
        Dim Replies As String = Chat("alice: !help" & vbLf, "HELP MENU")
        Assert.StartsWith("/me .", Replies)
        Assert.Single(Regex.Matches(Replies, "HELP MENU"))
        ' Two entries come from connecting and the third from the command.
        Assert.Equal(3, Log().Length)
        Assert.EndsWith(": Command '!help' by alice", Log()(2))
    End Sub

    <Fact>
    Public Sub CommandsMatchTheWholeTextInAnyCase()
        Dim Replies As String = Chat("bob: !CREDIT" & vbLf & "carol: !help me" & vbLf & "dave: hello" & vbLf, "Command not found")
        ' Only two replies come back: "!help me" is not an exact command, and "hello" gets no
        ' reply at all.
        Assert.Equal("This BOT has been created by SampleDev for GitHub ! [https://github.com/SampleDev]" & vbLf &
                     "Command not found ! > !help" & vbLf, Replies.Replace(Environment.NewLine, vbLf))
        Assert.Equal(4, Log().Length)
    End Sub

    ' Nothing for the page: the server has none, and the bot says so.
    <Theory>
    <InlineData("Version 2 is out.", "On GitHub : Version 2 is out.")>
    <InlineData(Nothing, "Can't get the news, try again later !")>
    Public Sub WhatsNewPostsTheServedPage(Page As String, Reply As String)
        ' Binding port 0 makes the system pick a free port, which is read and then released for
        ' the server.
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        ' When Page is Nothing, the folder stays empty, so the server answers 404.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName)).FullName
        Dim Server As New Thread(Sub() botnews.Server.Main({Port.ToString})) With {.IsBackground = True}
        Server.Start()
        If Page IsNot Nothing Then File.WriteAllText("whatsnew.html", Page)
        ' The server ignores the host and uses only the URL's path, so proxying sends the bot's
        ' request to this folder.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Port)
        Assert.Equal(Reply & Environment.NewLine, Chat("alice: !whatsnew" & vbLf, Reply))
    End Sub
End Class
