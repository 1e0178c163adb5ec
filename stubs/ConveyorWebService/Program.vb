' Stand-in for the conveyor web service (remote server 6; the real one is not part of these files and cannot
' be had here). An HTTP listener on 127.0.0.1 answering what the conveyor and the API Testing screen
' (ConveyorTestHarness.Details) send, with query parameters and JSON answers: GET ConveyorMode, POST Login,
' AssetCheckIn and ReSort, and GET ExpireAllCache (WebServiceHelper.ExpireAllCache). It answers from the
' program's own PostgreSQL database (database/) through the procedures the program names.
'
' Usage: ConveyorWebService.exe [--port 54390] [--pg-host 127.0.0.1] [--pg-port 54320] [--database GALROREN_THN]
'                               [--service-user galroren_securityservice] [--service-password PW]
' (environment: GALROREN_CONVEYOR_PORT, GALROREN_PGPORT, GALROREN_DATABASE, GALROREN_SERVICE_PASSWORD; the
'  defaults match database/setup.sh, whose trusted service login it uses). Stops on Ctrl+C or when its
' standard input reaches its end after --exit-on-stdin-close.

Imports System.Net
Imports System.Threading

Namespace Global.ConveyorWebServiceStandIn

    Public Module Program

        Public Function Main(args As String()) As Integer
            Dim port As Integer = CInt(If(Environment.GetEnvironmentVariable("GALROREN_CONVEYOR_PORT"), "54390"))
            Dim settings As New ServiceSettings With {
                .PgHost = "127.0.0.1",
                .PgPort = CInt(If(Environment.GetEnvironmentVariable("GALROREN_PGPORT"), "54320")),
                .Database = If(Environment.GetEnvironmentVariable("GALROREN_DATABASE"), "GALROREN_THN"),
                .ServiceUser = "galroren_securityservice",
                .ServicePassword = If(Environment.GetEnvironmentVariable("GALROREN_SERVICE_PASSWORD"), "SecurityService#1")
            }
            Dim exitOnStdinClose As Boolean = False

            Dim i As Integer = 0
            While i < args.Length
                Dim value As String = If(i + 1 < args.Length, args(i + 1), Nothing)
                Select Case args(i).ToLowerInvariant()
                    Case "--port" : port = CInt(value) : i += 1
                    Case "--pg-host" : settings.PgHost = value : i += 1
                    Case "--pg-port" : settings.PgPort = CInt(value) : i += 1
                    Case "--database" : settings.Database = value : i += 1
                    Case "--service-user" : settings.ServiceUser = value : i += 1
                    Case "--service-password" : settings.ServicePassword = value : i += 1
                    Case "--exit-on-stdin-close" : exitOnStdinClose = True
                    Case Else
                        Console.Error.WriteLine($"ConveyorWebService: unknown option {args(i)}")
                        Return 2
                End Select
                i += 1
            End While

            Dim service As New ConveyorService(settings)
            Dim listener As New HttpListener()
            listener.Prefixes.Add($"http://127.0.0.1:{port}/")
            listener.Start()
            Console.WriteLine($"ConveyorWebService stand-in listening on http://127.0.0.1:{port}/ (database {settings.Database.ToLowerInvariant()} on {settings.PgHost}:{settings.PgPort})")

            AddHandler Console.CancelKeyPress, Sub(sender, e)
                                                   e.Cancel = True
                                                   listener.Stop()
                                               End Sub
            If exitOnStdinClose Then
                Dim watcher As New Thread(Sub()
                                              While Console.In.ReadLine() IsNot Nothing
                                              End While
                                              listener.Stop()
                                          End Sub) With {.IsBackground = True}
                watcher.Start()
            End If

            While listener.IsListening
                Dim context As HttpListenerContext
                Try
                    context = listener.GetContext()
                Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                    Exit While
                End Try
                ThreadPool.QueueUserWorkItem(Sub(state) service.Answer(DirectCast(state, HttpListenerContext)), context)
            End While

            Console.WriteLine("ConveyorWebService stand-in stopped")
            Return 0
        End Function

    End Module

End Namespace
