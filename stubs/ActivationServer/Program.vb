' Stand-in for the licence activation server that src/PrideTorActivation.vb asks.
' It knows no licence: every request is answered with "2" (ServerResponseEnum.UnknownLicense),
' which the add-in reads as "not activated". It never confirms anything.
'
' Start: ActivationServer.exe <port>      (listens on http://127.0.0.1:<port>/)
' The add-in is pointed at it in CommonData settings.ini:
'   [Default]
'   ActivationServer=http://127.0.0.1:<port>/api/

Imports System.Net
Imports System.Text

Module Program

    ''' <summary>ServerResponseEnum.UnknownLicense in PrideTorActivation.vb.</summary>
    Private Const Refusal As String = "2"

    Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("Usage: ActivationServer <port>")
            Return 2
        End If

        Using listener As New HttpListener()
            listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
            listener.Start()
            Console.WriteLine("Activation stand-in listening on http://127.0.0.1:{0}/ (refuses every request)", port)

            Do
                Dim context As HttpListenerContext = listener.GetContext()
                Console.WriteLine("{0:s} {1} {2} -> {3}", Date.Now, context.Request.HttpMethod, context.Request.RawUrl, Refusal)

                Dim body As Byte() = Encoding.UTF8.GetBytes(Refusal)
                context.Response.StatusCode = 200
                context.Response.ContentType = "text/plain; charset=utf-8"
                context.Response.ContentLength64 = body.Length
                context.Response.OutputStream.Write(body, 0, body.Length)
                context.Response.Close()
            Loop
        End Using
    End Function

End Module
