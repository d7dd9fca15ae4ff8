''' <summary>
''' The test bench, shared by every test: the serial pair (socat), the beacon stand-in, and the
''' program started by its own start on a thread that then runs the window's messages. The
''' window is that thread's default instance of frmMain, the one that modTest reaches.
''' </summary>
Public Class Banco
    Implements IDisposable

    Public Const PUERTO As String = "/dev/ttyUSB_B360"
    Public Const OTRO_EXTREMO As String = "/tmp/ttyBaliza_B360"

    Public ReadOnly Carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "TestMF20")
    Public ReadOnly TramasBaliza As New Concurrent.BlockingCollection(Of Byte())
    Public Ventana As frmMain
    Private ReadOnly socat As Process
    Private ReadOnly baliza As Process

    Public Sub New()
        'Enlaces que un socat terminado a la fuerza haya dejado
        IO.File.Delete(PUERTO)
        IO.File.Delete(OTRO_EXTREMO)
        socat = Process.Start("socat", $"pty,link={PUERTO},raw,echo=0 pty,link={OTRO_EXTREMO},raw,echo=0")
        Esperar(Function() IO.File.Exists(PUERTO) AndAlso IO.File.Exists(OTRO_EXTREMO))

        Dim inicio As New ProcessStartInfo("mono", $"""{IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Baliza.exe")}"" {OTRO_EXTREMO}")
        inicio.UseShellExecute = False
        inicio.RedirectStandardInput = True
        inicio.RedirectStandardOutput = True
        baliza = Process.Start(inicio)
        AddHandler baliza.OutputDataReceived,
            Sub(s, e)
                If e.Data IsNot Nothing Then TramasBaliza.Add(e.Data.Split("-"c).Select(Function(h) Convert.ToByte(h, 16)).ToArray())
            End Sub
        baliza.BeginOutputReadLine()

        IO.Directory.CreateDirectory(Carpeta)
        For Each nombre In {"basica", "pro", "ritmos"}
            IO.File.WriteAllText(IO.Path.Combine(Carpeta, $"Test B360 {nombre}.txt"), nombre.ToUpper)
        Next
        Environment.CurrentDirectory = Carpeta
        Test_MF20.My.MySettings.Default.SettingPuertoB360 = PUERTO
        Test_MF20.My.MySettings.Default.NumSerie = 5
        Test_MF20.My.MySettings.Default.VersionHw = 2
        Test_MF20.My.MySettings.Default.SubversionHw = 3

        Dim hilo As New Threading.Thread(
            Sub()
                'Una vez cargada la ventana, su instancia por defecto en este hilo es la que se muestra
                AddHandler Application.Idle, Sub() If Ventana Is Nothing Then Ventana = Test_MF20.My.MyProject.Forms.frmMain
                Test_MF20.My.MyApplication.Main(New String() {})
            End Sub)
        hilo.SetApartmentState(Threading.ApartmentState.STA)
        hilo.IsBackground = True
        hilo.Start()
        Esperar(Function() Ventana IsNot Nothing AndAlso Ventana.IsHandleCreated AndAlso Ui(Function() Ventana.Visible))
    End Sub

    ''' <summary>
    ''' Runs f on the window's thread and returns its value.
    ''' </summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return CType(Ventana.Invoke(f), T)
    End Function

    Public Sub Ui(accion As Action)
        Ventana.Invoke(accion)
    End Sub

    ''' <summary>
    ''' Runs accion on the window's thread and returns the frame that the stand-in received then.
    ''' </summary>
    Public Function TramaTras(accion As Action) As Byte()
        Dim trama As Byte() = Nothing
        While TramasBaliza.TryTake(trama)
        End While
        Ui(accion)
        Assert.True(TramasBaliza.TryTake(trama, 2000))
        Return trama
    End Function

    Public Shared Sub Esperar(condicion As Func(Of Boolean), Optional ms As Integer = 5000)
        Dim fin As Date = Date.Now.AddMilliseconds(ms)
        Do Until condicion()
            If Date.Now > fin Then Throw New TimeoutException()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' The text of the test log once it contains texto.
    ''' </summary>
    Public Function EsperarLog(texto As String) As String
        Dim log As String = ""
        Esperar(Function()
                    log = Ui(Function() Ventana.rtbTestEnCurso.Text)
                    Return log.Contains(texto)
                End Function)
        Return log
    End Function

    ''' <summary>
    ''' The colour in which the log shows the last occurrence of texto.
    ''' </summary>
    Public Function ColorEnLog(texto As String) As Color
        Return Ui(Function()
                      Dim rtb As RichTextBox = Ventana.rtbTestEnCurso
                      rtb.Select(rtb.Text.LastIndexOf(texto), texto.Length)
                      Return rtb.SelectionColor
                  End Function)
    End Function

    Public Sub Conectar(abierto As Boolean)
        Ui(Sub()
               If Ventana.comPC.IsOpen <> abierto Then
                   Ventana.cmbPuertoB360.SelectedItem = PUERTO
                   Ventana.btnConectarCom360.PerformClick()
               End If
           End Sub)
    End Sub

    ''' <summary>
    ''' Sends a line from the beacon, as its verbose output.
    ''' </summary>
    Public Sub LineaDeBaliza(linea As String)
        baliza.StandardInput.WriteLine(linea)
        baliza.StandardInput.Flush()
    End Sub

    ''' <summary>
    ''' Writes bytes on the beacon's end of the pair directly, with no CR LF after them.
    ''' </summary>
    Public Sub BytesDeBaliza(datos As Byte())
        Using extremo As New IO.FileStream(OTRO_EXTREMO, IO.FileMode.Open, IO.FileAccess.Write)
            extremo.Write(datos, 0, datos.Length)
        End Using
    End Sub

    ''' <summary>
    ''' Pauses or resumes the stand-in, so that a frame gets no reply.
    ''' </summary>
    Public Sub PausarBaliza(pausada As Boolean)
        Process.Start("kill", If(pausada, "-STOP ", "-CONT ") & baliza.Id).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ventana.BeginInvoke(New Action(AddressOf Ventana.Close))
        baliza.Kill()
        Process.Start("kill", socat.Id.ToString()).WaitForExit() 'SIGTERM: socat quita sus enlaces
    End Sub

End Class

<CollectionDefinition("Banco")>
Public Class ColeccionBanco
    Implements ICollectionFixture(Of Banco)
End Class
