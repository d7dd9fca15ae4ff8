' Stand-in for the MF20/B360 beacon, a device: it opens its end of a serial pair (socat) and
' answers each "@MF2" frame with bytes 0-9 of it, the reply's length in byte 4, RESPUESTA_OK in
' byte 10 when the frame's CRC-16/MODBUS checks (RESPUESTA_ERROR when not) and its own CRC. Each
' frame received is written in hex on the standard output; each line typed on the standard input
' goes to the port followed by CR LF, as the beacon's verbose output would.
' Uso: mono Baliza.exe PUERTO
Module modBaliza

    Private ReadOnly CABECERA As Byte() = {64, 77, 70, 50} '"@MF2"

    Sub Main(ByVal args As String())
        Dim puerto As New IO.Ports.SerialPort(args(0), 38400)
        puerto.Open()

        Dim lector As New Threading.Thread(
            Sub()
                Dim linea As String = Console.ReadLine()
                Do While linea IsNot Nothing
                    puerto.Write(linea & vbCrLf)
                    linea = Console.ReadLine()
                Loop
            End Sub)
        lector.IsBackground = True
        lector.Start()

        Dim bufer As New List(Of Byte)
        Do
            bufer.Add(CByte(puerto.ReadByte()))

            'Descartar lo que no empiece por la cabecera
            Dim i As Integer = 0
            Do While i < Math.Min(4, bufer.Count)
                If bufer(i) <> CABECERA(i) Then
                    bufer.RemoveAt(0)
                    i = 0
                Else
                    i += 1
                End If
            Loop

            If bufer.Count >= 5 AndAlso bufer.Count >= bufer(4) Then
                Dim trama As Byte() = bufer.Take(Math.Max(5, bufer(4))).ToArray()
                bufer.RemoveRange(0, trama.Length)
                Console.WriteLine(BitConverter.ToString(trama))
                Responder(puerto, trama)
            End If
        Loop
    End Sub

    Private Sub Responder(ByVal puerto As IO.Ports.SerialPort, ByVal trama As Byte())
        Dim respuesta(12) As Byte
        Array.Copy(trama, respuesta, Math.Min(10, trama.Length))
        respuesta(4) = respuesta.Length

        Dim n As Integer = trama.Length
        respuesta(10) = If(Crc(trama, n - 2) = trama(n - 2) + 256 * trama(n - 1), 1, 0)

        Dim crcRespuesta As Integer = Crc(respuesta, 11)
        respuesta(11) = crcRespuesta Mod 256
        respuesta(12) = crcRespuesta \ 256
        puerto.Write(respuesta, 0, respuesta.Length)
    End Sub

    'CRC-16/MODBUS de los primeros bytes de datos
    Private Function Crc(ByVal datos As Byte(), ByVal cantidad As Integer) As Integer
        Dim valor As Integer = &HFFFF
        For Each b As Byte In datos.Take(cantidad)
            valor = valor Xor b
            For bit As Integer = 1 To 8
                valor = If(valor Mod 2 = 1, (valor \ 2) Xor &HA001, valor \ 2)
            Next
        Next
        Return valor
    End Function

End Module
