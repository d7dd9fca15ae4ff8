''' <summary>
''' The test commands of modTest and the framing of modComunicaciones, against the beacon
''' stand-in through the window's port.
''' </summary>
<Collection("Banco")>
Public Class ModTestTests

    Private ReadOnly banco As Banco

    Public Sub New(banco As Banco)
        Me.banco = banco
        ' xUnit builds a new instance for each test, so every test starts with the port open;
        ' Conectar clicks the button only when the port's state differs, so this never closes a
        ' port that is already open.
        banco.Conectar(True)
    End Sub

    ''' <summary>
    ''' Runs a modTest function on the window's thread; returns its result and the frame that the
    ''' stand-in received.
    ''' </summary>
    Private Function Enviar(llamada As Func(Of Boolean), ByRef trama As Byte()) As Boolean
        Dim resultado As Boolean
        trama = banco.TramaTras(Sub() resultado = llamada())
        Return resultado
    End Function

    <Fact>
    Public Sub CadaFuncionEnviaSuGrupoSubcodigoYParametros()
        ' The payload that the calls switching a PIN-taking modem on are expected to send after
        ' the subcode.
        Dim pin As Byte() = {4, 87}
        Caso(Function() Test_Activar_Test(), 1, 1)
        Caso(Function() Test_DESActivar_Test(), 1, 0)
        Caso(Function() Test_Echo(), 1, 3)
        Caso(Function() Test_General_Analogicas(True), 1, 5)
        Caso(Function() Test_General_Analogicas(False), 1, 4)
        Caso(Function() Test_GPS_Alimentacion_ON(), 2, 1)
        Caso(Function() Test_GPS_Alimentacion_OFF(), 2, 0)
        Caso(Function() Test_GPS_ON(True), 2, 3)
        Caso(Function() Test_GPS_ON(False), 2, 4)
        Caso(Function() Test_Bluetooth_Power(True), 3, 1)
        Caso(Function() Test_Bluetooth_Power(False), 3, 0)
        Caso(Function() Test_Bluetooth_General(), 3, 2)
        Caso(Function() Test_Bluetooth_ModoVerboso(False), 3, 3)
        Caso(Function() Test_Bluetooth_ModoVerboso(True), 3, 4)
        Caso(Function() Test_Bluetooth_Sleep(), 3, 5)
        Caso(Function() Test_Pantalla(), 4, 3)
        Caso(Function() Test_DIPS_ModoVerboso(False), 5, 0)
        Caso(Function() Test_DIPS_ModoVerboso(True), 5, 1)
        Caso(Function() Test_RTC_GetDatetime(), 6, 0)
        Caso(Function() Test_Puerto_Telecontrol(True), 7, 0)
        Caso(Function() Test_Puerto_Telecontrol(False), 7, 1)
        Caso(Function() Test_Temperatura(False), 8, 0)
        Caso(Function() Test_Temperatura(True), 8, 1)
        Caso(Function() Test_Fotocelula_Activado(False), 8, 2)
        Caso(Function() Test_Fotocelula_Activado(True), 8, 3)
        Caso(Function() Test_IR_ModoVerboso(False), 9, 0)
        Caso(Function() Test_IR_ModoVerboso(True), 9, 1)
        Caso(Function() Test_Memoria_Verificar(), 10, 0)
        Caso(Function() Test_Bateria_ModoVerboso(False), 11, 0)
        Caso(Function() Test_Bateria_ModoVerboso(True), 11, 1)
        ' The float setters send the four bytes that BitConverter gives for the value, in the
        ' machine's byte order.
        Caso(Function() Test_Bateria_Ajuste(3.3F), 11, 2, BitConverter.GetBytes(3.3F))
        Caso(Function() Test_Led_PWMx(7), 12, 2, {7})
        Caso(Function() Test_Corriente_LEDS_ModoVerboso(False), 12, 3)
        Caso(Function() Test_Corriente_LEDS_ModoVerboso(True), 12, 4)
        Caso(Function() Test_CorrienteLed_Ajuste(0.5F), 12, 5, BitConverter.GetBytes(0.5F))
        Caso(Function() Test_Corriente_PANEL_ModoVerboso(False), 13, 0)
        Caso(Function() Test_Corriente_PANEL_ModoVerboso(True), 13, 1)
        Caso(Function() Test_Corriente_Panel_Ajuste(1.5F), 13, 2, BitConverter.GetBytes(1.5F))
        Caso(Function() Test_gsm_4G_ModoVerboso(False, False), 14, 0)
        Caso(Function() Test_gsm_4G_ModoVerboso(True, False), 14, 1, pin)
        Caso(Function() Test_iridium_ModoVerboso(False), 15, 0)
        Caso(Function() Test_iridium_ModoVerboso(True), 15, 1)
        Caso(Function() Test_gsm_4G_ModoVerboso(False, True), 16, 0)
        Caso(Function() Test_gsm_4G_ModoVerboso(True, True), 16, 1, pin)
        Caso(Function() Test_4G_LP_ModoVerboso(False), 17, 0)
        Caso(Function() Test_4G_LP_ModoVerboso(True), 17, 1, pin)
        Caso(Function() Test_4G_LP_EnviarSMS("+34600"), 17, 2, {6, 0, 3, 4, 6, 0, 0})
        Caso(Function() Test_AIS_ModoVerboso(False), 19, 0)
        Caso(Function() Test_AIS_ModoVerboso(True), 19, 1)
    End Sub

    ''' <summary>
    ''' The call returns True on the stand-in's OK reply, and its frame is a test command of that
    ''' group, subcode and payload.
    ''' </summary>
    Private Sub Caso(llamada As Func(Of Boolean), grupo As Byte, subcodigo As Byte, Optional parametros As Byte() = Nothing)
        ' A missing payload is compared as an empty one.
        parametros = If(parametros, New Byte() {})
        Dim trama As Byte() = Nothing
        Assert.True(Enviar(llamada, trama))
        ' The fixed part is 11 bytes: header 4, length, command, group, subcode 3 and payload
        ' length. The CRC adds 2, hence 13 plus the payload. For Test_Led_PWMx(7) that gives
        ' length 14 and payload length 1. The subcode's two high bytes are 0 because every subcode
        ' here is below 256.
        Dim esperada As Byte() = {64, 77, 70, 50, 13 + parametros.Length, COMANDO_TEST, grupo, 0, 0, subcodigo, parametros.Length}
        Assert.Equal(esperada.Concat(parametros), trama.Take(trama.Length - 2))
    End Sub

    <Fact>
    Public Sub RotarPantallaEnviaSuPropiaTrama()
        Dim trama As Byte() = Nothing
        Assert.True(Enviar(Function() Test_RotarPantalla(2), trama))
        ' The expected bytes are written out literally, with 1 in the command byte, group 1 and
        ' subcode 44 with payload {2}. Only the first 12 bytes are compared, so the CRC is not
        ' part of the check.
        Assert.Equal(New Byte() {64, 77, 70, 50, 14, 1, 1, 0, 0, 44, 1, 2}, trama.Take(12))
    End Sub

    <Fact>
    Public Sub SinRespuestaDevuelveFalse()
        ' Starting at True means the assertion passes only if Test_Echo really returned False.
        Dim resultado As Boolean = True
        banco.PausarBaliza(True)
        Try
            'La baliza recibe la trama al reanudarse y contesta tarde
            banco.TramaTras(Sub()
                                resultado = Test_Echo()
                                banco.PausarBaliza(False)
                            End Sub)
        Finally
            banco.PausarBaliza(False)
        End Try
        Assert.False(resultado)
        ' Gives the late reply time to arrive before the next test sends its own frame.
        Threading.Thread.Sleep(200)
    End Sub

    <Fact>
    Public Sub ComprobarTensionesEnRango()
        Dim tramas As New List(Of Byte()) From {
            banco.TramaTras(Sub()
                                For Each i In {DAQ_TENSION_MICRO, DAQ_TENSION_GPS, DAQ_TENSION_BLUETOOTH, DAQ_TENSION_SENSORES}
                                    ' The voltages are set on the window's thread, before the
                                    ' check reads them.
                                    banco.Ventana.mvarTensionesDAQ(i) = 3.3
                                Next
                                Assert.True(Test_Comprobar_Tensiones())
                            End Sub)}
        Dim trama As Byte() = Nothing
        ' TramaTras returns only the first frame; the rest are gathered until 500 ms pass with
        ' none. Each frame is then keyed by its group (byte 6) and the subcode's low byte (byte
        ' 9).
        While banco.TramasBaliza.TryTake(trama, 500)
            tramas.Add(trama)
        End While
        'GPS encendido, analógicas on y off, bluetooth apagado: no se pide encenderlo con 3.3 V
        Assert.Equal({"2-1", "1-5", "1-4", "3-0"}, tramas.Select(Function(t) t(6) & "-" & t(9)))
        Dim log As String = banco.EsperarLog("Tensión bluetooth: 03.30v.")
        Assert.Contains("  ** ALIMENTACIÓN DE DISPOSITIVOS: ", log)
        Assert.Contains("Tensión micro    : 03.30v.", log)
        ' An in-range voltage is written in green.
        Assert.Equal(Color.Green, banco.ColorEnLog("Tensión sensores : 03.30v."))
    End Sub

    <Fact>
    Public Sub CrcModbus()
        ' "123456789" is the usual CRC check string. The two trailing dots (46) show whether
        ' anything is written after it; ultimo 8 is the index of '9'.
        Dim trama As Byte() = Text.Encoding.ASCII.GetBytes("123456789..")
        Assert.Equal(&H4B37US, CalcularCRC16(trama, 8, False))
        Assert.Equal(New Byte() {46, 46}, trama.Skip(9))
        CalcularCRC16(trama, 8, True)
        ' The CRC 0x4B37 is stored low byte first, so 0x37 goes in index 9 and 0x4B in index 10.
        Assert.Equal(New Byte() {&H37, &H4B}, trama.Skip(9))
    End Sub

    <Fact>
    Public Sub LaRespuestaSeBuscaTrasLaCabeceraYSeEsperaEntera()
        'Una trama sin cabecera: la baliza no contesta, y la respuesta llega tras texto y en dos partes
        Dim respuesta As Byte() = {64, 77, 70, 50, 13, 3, 2, 0, 0, 1, 1, 9, 9}
        ' A non-empty buffer lets the next wait see it being emptied, which
        ' EnviarTrama_EsperarRespuesta does just before it writes.
        banco.Ventana.mvarDatosRecibidosCOM = {0}
        ' BeginInvoke leaves the wait loop running on the window's thread while this thread feeds
        ' bytes in; Mi_Sleep keeps the window handling its messages meanwhile.
        Dim espera As IAsyncResult = banco.Ventana.BeginInvoke(New Func(Of Byte())(Function() EnviarTrama_EsperarRespuesta({1, 2, 3}, 3000)))
        Banco.Esperar(Function() banco.Ventana.mvarDatosRecibidosCOM.Length = 0)
        ' The header lands at index 8 after the text, but only 6 of its 13 bytes are there, so the
        ' length check fails and the loop keeps waiting.
        banco.BytesDeBaliza(Text.Encoding.ASCII.GetBytes("GPS ON" & vbCrLf).Concat(respuesta.Take(6)).ToArray)
        Threading.Thread.Sleep(300)
        ' The reply is cut at exactly 13 bytes from the header, so both the text before it and
        ' this extra 0 are left out.
        banco.BytesDeBaliza(respuesta.Skip(6).Concat({CByte(0)}).ToArray)
        Assert.Equal(respuesta, CType(banco.Ventana.EndInvoke(espera), Byte()))
    End Sub

    <Fact>
    Public Sub ConPuertoCerradoLaExcepcionLlegaAlLlamante()
        ' With the port closed, comPC.Write throws InvalidOperationException. The call runs on the
        ' window's thread so that the exception comes out of the call itself.
        banco.Conectar(False)
        Try
            banco.Ui(Sub() Assert.Throws(Of InvalidOperationException)(Function() Test_Memoria_Verificar()))
        Finally
            ' The fixture is shared, so the port is reopened for the tests that follow.
            banco.Conectar(True)
        End Try
    End Sub

    <Fact>
    Public Sub ConectarUnPuertoInexistenteDevuelveFalse()
        ' Open fails, so ConectarCom's Catch returns False before any reader thread is started.
        Assert.False(ConectarCom(New IO.Ports.SerialPort(), "/dev/ttyUSB_NoExiste", 38400))
    End Sub

End Class
