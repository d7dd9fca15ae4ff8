''' <summary>
''' Serial link with the beacon: opening and closing the port, and the test frames, framed with
''' the "@MF2" header, the frame's length and a CRC-16/MODBUS.
''' </summary>
Module modComunicaciones

    Public ReadOnly COLOR_ROJO As Color = Color.Red
    Public ReadOnly COLOR_VERDE As Color = Color.Green

    ''' <summary>
    ''' Fills the combo with the serial ports of the machine.
    ''' </summary>
    Public Sub RellenarComboComs(ByVal combo As ComboBox)
        combo.Items.Clear()
        combo.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
    End Sub

    ''' <summary>
    ''' Opens the port nombre at baudios. Returns False when it can't be opened.
    ''' </summary>
    Public Function ConectarCom(ByVal puerto As IO.Ports.SerialPort, ByVal nombre As String, ByVal baudios As Integer) As Boolean
        Try
            puerto.PortName = nombre
            puerto.BaudRate = baudios
            puerto.Open()
        Catch ex As Exception
            Return False
        End Try

        'Mono nunca lanza DataReceived: un hilo llama a su OnDataReceived interno mientras haya datos
        Dim lanzar As Reflection.MethodInfo = GetType(IO.Ports.SerialPort).GetMethod("OnDataReceived", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(IO.Ports.SerialDataReceivedEventArgs)}, Nothing)
        If lanzar IsNot Nothing Then
            Dim flujo As IO.Stream = puerto.BaseStream
            Dim hilo As New Threading.Thread(
                Sub()
                    Try
                        Do While puerto.IsOpen AndAlso puerto.BaseStream Is flujo
                            If puerto.BytesToRead > 0 Then lanzar.Invoke(puerto, {Nothing})
                            Threading.Thread.Sleep(10)
                        Loop
                    Catch ex As Exception
                        'Puerto cerrado mientras se leía
                    End Try
                End Sub)
            hilo.IsBackground = True
            hilo.Start()
        End If

        Return puerto.IsOpen
    End Function

    Public Sub DesconectarCom(ByVal puerto As IO.Ports.SerialPort)
        If puerto.IsOpen Then puerto.Close()
    End Sub

    ''' <summary>
    ''' Waits ms milliseconds while the window keeps handling its messages.
    ''' </summary>
    Public Sub Mi_Sleep(ByVal ms As Integer)
        Dim fin As Date = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < fin
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
    End Sub

    Public Function FloatToBytes(ByVal valor As Single) As Byte()
        Return BitConverter.GetBytes(valor)
    End Function

    Public Function Uint32ToBytes(ByVal valor As UInteger) As Byte()
        Return BitConverter.GetBytes(valor)
    End Function

    ''' <summary>
    ''' CRC-16/MODBUS of trama(0) to trama(ultimo). With escribir it is also written after them,
    ''' low byte first, in trama(ultimo + 1) and trama(ultimo + 2).
    ''' </summary>
    Public Function CalcularCRC16(ByVal trama As Byte(), ByVal ultimo As Integer, ByVal escribir As Boolean) As UShort
        Dim crc As Integer = &HFFFF
        For i As Integer = 0 To ultimo
            crc = crc Xor trama(i)
            For bit As Integer = 0 To 7
                If (crc And 1) <> 0 Then crc = (crc >> 1) Xor &HA001 Else crc >>= 1
            Next
        Next

        If escribir Then
            trama(ultimo + 1) = crc And &HFF
            trama(ultimo + 2) = crc >> 8
        End If
        Return crc
    End Function

    ''' <summary>
    ''' Sends trama to the beacon and waits for its reply: the bytes from the "@MF2" header, as
    ''' many as the reply's byte 4 gives. Returns Nothing when none comes within timeout ms.
    ''' </summary>
    Public Function EnviarTrama_EsperarRespuesta(ByVal trama As Byte(), ByVal timeout As Integer) As Byte()
        Dim fin As Date = Date.Now.AddMilliseconds(timeout)

        frmMain.mvarDatosRecibidosCOM = New Byte() {}
        frmMain.comPC.Write(trama, 0, trama.Length)

        Do
            Dim datos As Byte() = frmMain.mvarDatosRecibidosCOM
            For i As Integer = 0 To datos.Length - 5
                If datos(i) = 64 AndAlso datos(i + 1) = 77 AndAlso datos(i + 2) = 70 AndAlso datos(i + 3) = 50 AndAlso datos.Length - i >= datos(i + 4) Then
                    Return datos.Skip(i).Take(datos(i + 4)).ToArray
                End If
            Next

            If Date.Now >= fin Then Return Nothing
            Mi_Sleep(10)
        Loop
    End Function

    ''' <summary>
    ''' Sends a test command (COMANDO_TEST) of group grupo and subcode subcodigo, with parametros as
    ''' its payload (none for Nothing), and returns the beacon's reply or Nothing.
    ''' </summary>
    Public Function Enviar_Telemando(ByVal grupo As Integer, ByVal subcodigo As Integer, ByVal parametros As Byte()) As Byte()
        If parametros Is Nothing Then parametros = New Byte() {}

        'Cabecera, longitud, comando, grupo, subcódigo (3 bytes), longitud de parámetros, parámetros y CRC
        Dim trama(12 + parametros.Length) As Byte
        Dim temporal As Byte() = Uint32ToBytes(subcodigo)

        trama(0) = 64
        trama(1) = 77
        trama(2) = 70
        trama(3) = 50
        trama(4) = trama.Length
        trama(5) = modTest.COMANDO_TEST
        trama(6) = grupo
        trama(7) = temporal(2)
        trama(8) = temporal(1)
        trama(9) = temporal(0)
        trama(10) = parametros.Length
        parametros.CopyTo(trama, 11)

        CalcularCRC16(trama, trama.Length - 3, True)

        Return EnviarTrama_EsperarRespuesta(trama, 3500)
    End Function

End Module
