' A stand-in for the news server that !whatsnew reads. It serves the files of the folder it is
' started in over HTTP, on the port given as its argument, reading each file at each request.
' The bot reaches it through a proxy setting, as Form1.vb's URL names another host.
Imports System.IO
Imports System.Net

Public Module Server
    Public Sub Main(Args As String())
        Dim Folder As String = Environment.CurrentDirectory
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://+:" & Args(0) & "/")
        Listener.Start()
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Path As String = IO.Path.Combine(Folder, Context.Request.Url.AbsolutePath.TrimStart("/"c))
            If File.Exists(Path) Then
                Dim Page As Byte() = File.ReadAllBytes(Path)
                Context.Response.OutputStream.Write(Page, 0, Page.Length)
            Else
                Context.Response.StatusCode = 404
            End If
            Context.Response.Close()
        Loop
    End Sub
End Module
