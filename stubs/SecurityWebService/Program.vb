' Stand-in for the security web service (the real one is not part of these files and cannot be had here).
' An HTTP listener on 127.0.0.1 answering the calls GALROREN.Common.Helpers.SecurityHelper makes (POST, JSON
' in and out, in the shapes of its models and result structures): VerifyLogin, VerifySession,
' TwoFactorAuthenticatorRequest, TwoFactorAccessCodeRequest, passwordreset and passwordchange. It checks
' logins against the program's own PostgreSQL database (database/), the same database login the program
' then connects with through the SQL Server stand-in.
'
' Usage: SecurityWebService.exe [--port 54380] [--pg-host 127.0.0.1] [--pg-port 54320] [--database GALROREN_THN]
'                               [--service-user galroren_securityservice] [--service-password PW]
' (environment: GALROREN_SECURITY_PORT, GALROREN_PGPORT, GALROREN_DATABASE, GALROREN_SERVICE_PASSWORD;
'  the defaults match database/setup.sh). Stops on Ctrl+C or when its standard input reaches its end
' after --exit-on-stdin-close.

Imports System.Net
Imports System.Threading

Namespace Global.SecurityWebServiceStandIn

    Public Module Program

        Public Function Main(args As String()) As Integer
            Dim port As Integer = CInt(If(Environment.GetEnvironmentVariable("GALROREN_SECURITY_PORT"), "54380"))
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
                        Console.Error.WriteLine($"SecurityWebService: unknown option {args(i)}")
                        Return 2
                End Select
                i += 1
            End While

            Dim service As New SecurityService(settings)
            Dim listener As New HttpListener()
            listener.Prefixes.Add($"http://127.0.0.1:{port}/")
            listener.Start()
            Console.WriteLine($"SecurityWebService stand-in listening on http://127.0.0.1:{port}/ (database {settings.Database.ToLowerInvariant()} on {settings.PgHost}:{settings.PgPort})")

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

            Console.WriteLine("SecurityWebService stand-in stopped")
            Return 0
        End Function

    End Module

End Namespace
