''' <summary>
''' Defines the codes of a test telecommand protocol and the functions that send them to a device
''' through modComunicaciones.Enviar_Telemando. Each call passes a test group (a TEST_* value), a
''' subcommand from that group and, when needed, parameter bytes. The function then reads the byte
''' at POS_RESULTADO in the reply, and only RESPUESTA_OK counts as success. Test_Comprobar_Tensiones
''' links several of these functions with readings from frmMain.mvarTensionesDAQ and logs each step
''' to frmMain.rtbTestEnCurso. Test_RotarPantalla builds its own frame and sends it with
''' EnviarTrama_EsperarRespuesta. Most functions catch exceptions, show a MsgBox and return False,
''' but four of them let exceptions reach the caller.
''' </summary>
Module modTest

    'Tipo de respuesta recibida
    Public Const POS_RESULTADO As Integer = 10   'Posicion de parámetro resultado 
    ''' <summary>
    ''' These are the values the reply byte at index POS_RESULTADO (10) can hold. Every function in
    ''' this module returns True only for RESPUESTA_OK. A busy reply (2) and an error reply (0) both
    ''' return False, so a caller cannot tell the two apart from the Boolean alone.
    ''' </summary>
    Public Const RESPUESTA_ERROR As Integer = 0
    Public Const RESPUESTA_OK As Integer = 1
    Public Const RESPUESTA_OCUPADA As Integer = 2

    '*-------------------*
    ' CONSTANTES COMANDOS
    '*-------------------*
    Public Const COMANDO_LECTURA As Integer = 0
    Public Const COMANDO_ESCRITURA As Integer = 1
    Public Const COMANDO_TELEMANDO As Integer = 2
    Public Const COMANDO_TEST As Integer = 3

    '*-------------*
    ' CONSTANTES TEST
    '*-------------*
    Public Const TEST_GENERAL As Integer = 1
    ''' <summary>
    ''' A TEST_* group goes as the first argument of Enviar_Telemando and a subcommand as the
    ''' second. Subcommand numbers start again from 0 in each group, so a value only has meaning
    ''' together with its group. For example, 0 switches the test off here, switches power off under
    ''' TEST_GPS and reads the date and time under TEST_RTC.
    ''' </summary>
    Public Const GENERAL_TEST_OFF As Integer = 0
    Public Const GENERAL_TEST_ON As Integer = 1
    Public Const GENERAL_APAGAR_SALIDAS As Integer = 2
    Public Const GENERAL_ECHO As Integer = 3
    ''' <summary>
    ''' Test_General_Analogicas uses this ON/OFF pair. Test_Comprobar_Tensiones switches analog on
    ''' before it reads the sensor rail and switches it off after a good reading.
    ''' </summary>
    Public Const GENERAL_ANALOGICAS_OFF As Integer = 4
    Public Const GENERAL_ANALOGICAS_ON As Integer = 5

    Public Const TEST_GPS As Integer = 2
    Public Const GPS_ALIMENTACION_OFF As Integer = 0
    Public Const GPS_ALIMENTACION_ON As Integer = 1
    Public Const GPS_TEST_COMUNICACION As Integer = 2
    ''' <summary>
    ''' Test_GPS_ON chooses between these two codes: verbose is 3 and plain is 4. The verbose code
    ''' is the lower number, so a Boolean cannot be mapped to them by adding an offset.
    ''' </summary>
    Public Const GPS_TEST_ON_VERBOSO As Integer = 3
    Public Const GPS_TEST_ON As Integer = 4

    Public Const TEST_BLUETOOTH As Integer = 3
    Public Const BLUE_ALIMENTACION_OFF As Integer = 0
    Public Const BLUE_ALIMENTACION_ON As Integer = 1
    Public Const BLUE_TEST As Integer = 2
    Public Const BLUE_MODO_VERBOSO_OFF As Integer = 3
    Public Const BLUE_MODO_VERBOSO_ON As Integer = 4
    Public Const BLUE_MODO_SLEEP As Integer = 5

    Public Const TEST_DISPLAY As Integer = 4
    Public Const DISPLAY_ALIMENTACION_OFF As Integer = 0
    Public Const DISPLAY_ALIMENTACION_ON As Integer = 1
    ''' <summary>
    ''' Of the display subcommands, only DISPLAY_TEST_OLED is sent from this module, by
    ''' Test_Pantalla. Screen rotation does not use a subcommand at all and goes through the raw
    ''' frame built in Test_RotarPantalla.
    ''' </summary>
    Public Const DISPLAY_PANTALLA_ON As Integer = 2
    Public Const DISPLAY_TEST_OLED As Integer = 3
    Public Const DISPLAY_PRINT_TEXTO As Integer = 4

    Public Const TEST_MINIDIP As Integer = 5
    Public Const MINIDIP_MODO_VERBOSO_OFF As Integer = 0
    Public Const MINIDIP_MODO_VERBOSO_ON As Integer = 1

    Public Const TEST_RTC As Integer = 6
    Public Const RTC_GETDATETIME As Integer = 0
    Public Const RTC_SETDATETIME As Integer = 1

    Public Const TEST_PUERTOTEL As Integer = 7
    ''' <summary>
    ''' In this group ON is 0 and OFF is 1, the opposite of the power pairs in the GPS, Bluetooth
    ''' and display groups. Test_Puerto_Telecontrol therefore maps True to PUERTOTEL_ON by name, not
    ''' by converting the Boolean to 1.
    ''' </summary>
    Public Const PUERTOTEL_ON As Integer = 0
    Public Const PUERTOTEL_OFF As Integer = 1

    Public Const TEST_FOTOCELULA As Integer = 8
    Public Const FOTOCELULA_TEMPERATURA_OFF As Integer = 0
    Public Const FOTOCELULA_TEMPERATURA_ON As Integer = 1
    ''' <summary>
    ''' Verbose ON is 3 and OFF is 2, listed here out of numeric order. The values are what reach
    ''' the device, so swapping them to match the order in other groups would invert the command
    ''' Test_Fotocelula_Activado sends.
    ''' </summary>
    Public Const FOTOCELULA_MODO_VERBOSO_ON As Integer = 3
    Public Const FOTOCELULA_MODO_VERBOSO_OFF As Integer = 2

    Public Const TEST_IRDA As Integer = 9
    Public Const IRDA_MODO_VERBOSO_OFF As Integer = 0
    Public Const IRDA_MODO_VERBOSO_ON As Integer = 1

    Public Const TEST_MEMORIA As Integer = 10
    Public Const MEMORIA_TEST As Integer = 0

    Public Const TEST_BATERIA As Integer = 11
    Public Const BATERIA_MODO_VERBOSO_OFF As Integer = 0
    Public Const BATERIA_MODO_VERBOSO_ON As Integer = 1
    Public Const BATERIA_AJUSTE_TENSION As Integer = 2

    Public Const TEST_LEDS As Integer = 12
    ''' <summary>
    ''' The LED group defines no subcommands 0 or 1; its codes start at 2. Test_Led_PWMx,
    ''' Test_CorrienteLed_Ajuste and Test_Corriente_LEDS_ModoVerboso use these values.
    ''' </summary>
    Public Const LEDS_PWMx As Integer = 2
    Public Const LEDS_MODO_VERBOSO_OFF As Integer = 3
    Public Const LEDS_MODO_VERBOSO_ON As Integer = 4
    Public Const LEDS_AJUSTE_CORRIENTE As Integer = 5

    Public Const TEST_MPPT As Integer = 13
    Public Const MPPT_MODO_VERBOSO_OFF As Integer = 0
    Public Const MPPT_MODO_VERBOSO_ON As Integer = 1
    Public Const MPPT_AJUSTE_CORRIENTE As Integer = 2

    Public Const TEST_GSM As Integer = 14
    Public Const GSM_VERBOSO_OFF As Integer = 0
    Public Const GSM_VERBOSO_ON As Integer = 1

    Public Const TEST_IRIDIUM As Integer = 15
    Public Const IRIDIUM_VERBOSO_OFF As Integer = 0
    Public Const IRIDIUM_VERBOSO_ON As Integer = 1

    Public Const TEST_4G As Integer = 16
    ''' <summary>
    ''' The leading underscore is needed because a Visual Basic identifier cannot begin with a
    ''' digit.
    ''' </summary>
    Public Const _4G_VERBOSO_OFF As Integer = 0
    Public Const _4G_VERBOSO_ON As Integer = 1

    Public Const TEST_4G_LP As Integer = 17
    Public Const _4G_LP_VERBOSO_OFF As Integer = 0
    Public Const _4G_LP_VERBOSO_ON As Integer = 1
    ''' <summary>
    ''' This subcommand carries a payload that starts with a length byte, which Test_4G_LP_EnviarSMS
    ''' builds from a phone number string.
    ''' </summary>
    Public Const _4G_LP_ENVIAR_SMS As Integer = 2

    Public Const TEST_RADIO As Integer = 18
    Public Const RADIO_VERBOSO_OFF As Integer = 0
    Public Const RADIO_VERBOSO_ON As Integer = 1
    Public Const RADIO_POTENCIA As Integer = 2

    Public Const TEST_AIS As Integer = 19
    Public Const AIS_VERBOSO_OFF As Integer = 0
    Public Const AIS_VERBOSO_ON As Integer = 1

    'Constantes ordenes escritura
    Public Const ESCRITURA_PARAMETROS As Integer = 0
    Public Const ESCRITURA_PRO As Integer = 1
    Public Const ESCRITURA_RITMOSPERSONALES As Integer = 2
    Public Const ESCRITURA_RITMOS As Integer = 3


    'Lectura analogicas
    Public Const DAQ_CORRIENTE_PANEL_LED As Integer = 0
    ''' <summary>
    ''' These are indices into frmMain.mvarTensionesDAQ. Indices 1 and 3 have no name here.
    ''' Test_Comprobar_Tensiones reads only 4, 5, 6 and 7 (micro, GPS, Bluetooth, sensors).
    ''' </summary>
    Public Const DAQ_TENSION_BATERIA As Integer = 2
    Public Const DAQ_TENSION_MICRO As Integer = 4
    Public Const DAQ_TENSION_GPS As Integer = 5
    Public Const DAQ_TENSION_BLUETOOTH As Integer = 6
    Public Const DAQ_TENSION_SENSORES As Integer = 7

    'Lectura digitales
    Public Const DAQ_DO_CARGA1_PANEL As Integer = 0
    ''' <summary>
    ''' The digital inputs have their own list starting at 0, so do not use these indices with the
    ''' analog constants above; 0 here is not the same reading as DAQ_CORRIENTE_PANEL_LED.
    ''' </summary>
    Public Const DAQ_DO_CARGA2_PANEL As Integer = 1
    Public Const DAQ_DO_IRDA As Integer = 2
    Public Const DAQ_DO_IRDA2 As Integer = 3


    ' ******************************** FUNCIONES DE TEST *********************************
    Public Function Test_Comprobar_Tensiones() As Boolean

        ' Checks four supply rails in a fixed order: micro, GPS, sensors and Bluetooth. It stops
        ' at the first failure, showing a MsgBox and writing a red line to rtbTestEnCurso. Each
        ' rail must be between 3.1 and 3.5 inclusive: 3.30 passes, while 3.08 fails and is shown
        ' as "03.08v." through the "00.00" format. Only when all four pass does it print the green
        ' summary and return True.
        Dim tensionMicro As Double = 0
        Dim tensionGPS As Double = 0
        Dim tensionSensores As Double = 0
        Dim tensionBluetooth As Double = 0

        Try
            ' The micro rail is read at once with no telecommand first, so it is the one rail
            ' checked without switching anything on. Its failure uses the Critical icon, while the
            ' later rails use Information.
            tensionMicro = frmMain.mvarTensionesDAQ(modTest.DAQ_TENSION_MICRO)
            If tensionMicro < 3.1 Or tensionMicro > 3.5 Then
                MsgBox("Error en la alimentación del micro (3.1v - 3.5v) : " & Format(tensionMicro, "00.00") & "v.", MsgBoxStyle.Critical, "Error MICRO")
                frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR TENSIÓN MICRO: " & Format(tensionMicro, "00.00") & "v.", modComunicaciones.COLOR_ROJO)
                Return False
            End If

            ' The GPS rail is read only after its power telecommand returns OK and after the
            ' Mi_Sleep call. The reading is taken after switch-on, not at the same moment. If the
            ' telecommand fails, the voltage is never read and the method reports a power fault
            ' instead.
            If Test_GPS_Alimentacion_ON() Then
                Mi_Sleep(500)

                tensionGPS = frmMain.mvarTensionesDAQ(modTest.DAQ_TENSION_GPS)
                If tensionGPS < 3.1 Or tensionGPS > 3.5 Then
                    MsgBox("Error en la alimentación del GPS (3.1v - 3.5v): " & Format(tensionGPS, "00.00") & "v.", MsgBoxStyle.Information, "Error GPS")
                    frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR TENSIÓN GPS: " & Format(tensionGPS, "00.00") & "v.", modComunicaciones.COLOR_ROJO)
                    ' The GPS is switched off before leaving on an out-of-range reading. The
                    ' result of that call is ignored, so False still reports the voltage fault
                    ' even if the switch-off also failed.
                    Test_GPS_Alimentacion_OFF()
                    Return False
                End If

            Else
                MsgBox("Error al activar la alimentación del GPS", MsgBoxStyle.Information, "Error GPS")
                frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR ALIMENTACIÓN GPS ", modComunicaciones.COLOR_ROJO)
                Return False
            End If

            ' The sensor rail follows the same order as the GPS: enable analog by telecommand,
            ' pause, then read DAQ_TENSION_SENSORES.
            If Test_General_Analogicas(True) Then
                Mi_Sleep(500)

                tensionSensores = frmMain.mvarTensionesDAQ(modTest.DAQ_TENSION_SENSORES)
                If tensionSensores < 3.1 Or tensionSensores > 3.5 Then
                    MsgBox("Error en la alimentación de los sensores (3.1v - 3.5v): " & Format(tensionSensores, "00.00") & "v.", MsgBoxStyle.Information, "Error")
                    frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR TENSIÓN SENSORES: " & Format(tensionSensores, "00.00") & "v.", modComunicaciones.COLOR_ROJO)
                    Return False
                End If

                ' Analog is switched back off only after a reading that passed, and the result of
                ' that call is ignored.
                Test_General_Analogicas(False)

            Else
                MsgBox("Error al activar la alimentación de los sensores", MsgBoxStyle.Information, "Error Sensores")
                frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR ALIMENTACIÓN SENSORES ", modComunicaciones.COLOR_ROJO)
                Return False
            End If

            'Si la tensión es inferior a 3v, es que no se está alimentando el módulo bluetooth
            If frmMain.mvarTensionesDAQ(modTest.DAQ_TENSION_BLUETOOTH) < 3 Then
                If Test_Bluetooth_Power(True) = False Then
                    MsgBox("Error al activar la alimentación del bluetooth", MsgBoxStyle.Information, "Error bluetooth")
                    frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR ALIMENTACIÓN BLUETOOTH ", modComunicaciones.COLOR_ROJO)
                    Return False
                End If

                Mi_Sleep(1000)
            End If

            tensionBluetooth = frmMain.mvarTensionesDAQ(modTest.DAQ_TENSION_BLUETOOTH)
            If tensionBluetooth < 3.1 Or tensionBluetooth > 3.5 Then
                MsgBox("Error en la alimentación del bluetooth (3.1v - 3.5v): " & Format(tensionBluetooth, "00.00") & "v.", MsgBoxStyle.Information, "Error")
                frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ERROR TENSIÓN BLUETOOTH: " & Format(tensionBluetooth, "00.00") & "v.", modComunicaciones.COLOR_ROJO)
                Return False
            End If

            ' Bluetooth power is switched off after a passing check whether or not this method
            ' switched it on, and the reply is ignored.
            Test_Bluetooth_Power(False)

            ' The green summary is written only here, after every check has passed, so each
            ' printed value is one that was just validated.
            frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbNewLine & "  ** ALIMENTACIÓN DE DISPOSITIVOS: " & vbNewLine, modComunicaciones.COLOR_VERDE)
            frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbTab & "  Tensión micro    : " & Format(tensionMicro, "00.00") & "v." & vbNewLine, modComunicaciones.COLOR_VERDE)
            frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbTab & "  Tensión gps      : " & Format(tensionGPS, "00.00") & "v." & vbNewLine, modComunicaciones.COLOR_VERDE)
            frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbTab & "  Tensión sensores : " & Format(tensionSensores, "00.00") & "v." & vbNewLine, modComunicaciones.COLOR_VERDE)
            frmMain.AppendTextoenColor(frmMain.rtbTestEnCurso, vbTab & "  Tensión bluetooth: " & Format(tensionBluetooth, "00.00") & "v." & vbNewLine, modComunicaciones.COLOR_VERDE)

            Return True
        Catch ex As Exception
            MsgBox("Error en la verificación de tensiones: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ' *********************
    ' FUNCIONES TEST GENERAL
    ' *********************
    Public Function Test_Activar_Test() As Boolean

        ' Sends group TEST_GENERAL with subcommand GENERAL_TEST_ON (1) and no parameter bytes,
        ' then applies the reply check used throughout this module.
        Dim respuesta As Byte()

        Try
            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GENERAL, modTest.GENERAL_TEST_ON, Nothing)
            ' A Nothing reply returns False before the array is touched, so the indexing below
            ' never sees a null.
            If respuesta Is Nothing Then Return False

            ' Length > 10 means at least 11 bytes, so index 10 exists. A shorter reply falls
            ' through to False instead of raising an index exception.
            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error al activar el modo TEST ON: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    Public Function Test_DESActivar_Test() As Boolean

        ' Same steps as Test_Activar_Test, but with subcommand GENERAL_TEST_OFF (0).
        Dim respuesta As Byte()

        Try
            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GENERAL, modTest.GENERAL_TEST_OFF, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error al activar el modo TEST OFF: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    Public Function Test_Echo() As Boolean

        ' Sends GENERAL_ECHO (3) with no payload. True means only that index 10 held RESPUESTA_OK;
        ' no other byte of the reply is compared.
        Dim respuesta As Byte()

        Try
            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GENERAL, modTest.GENERAL_ECHO, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error al activar el modo TEST OFF: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function


    Public Function Test_General_Analogicas(ByVal activado As Boolean) As Boolean

        ' activado chooses the subcommand: True sends GENERAL_ANALOGICAS_ON (5) and False sends
        ' GENERAL_ANALOGICAS_OFF (4). Test_Comprobar_Tensiones calls both sides around its sensor
        ' reading.
        Dim respuesta As Byte()

        Try
            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GENERAL, modTest.GENERAL_ANALOGICAS_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GENERAL, modTest.GENERAL_ANALOGICAS_OFF, Nothing)
            End If

            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error activar analógicas: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function
    '*-----------------*
    ' FUNCIONES TEST GPS
    '*-----------------*
    Public Function Test_GPS_Alimentacion_ON() As Boolean

        ' Sends group TEST_GPS (2), subcommand 1. Test_Comprobar_Tensiones needs this to return
        ' True before it reads DAQ_TENSION_GPS.
        Dim respuesta As Byte()

        Try

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GPS, modTest.GPS_ALIMENTACION_ON, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error telemando Alimentación GPS ON: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function Test_GPS_Alimentacion_OFF() As Boolean

        ' Sends group TEST_GPS, subcommand 0. Test_Comprobar_Tensiones calls it only on the GPS
        ' voltage failure path.
        Dim respuesta As Byte()

        Try

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GPS, modTest.GPS_ALIMENTACION_OFF, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error telemando alimentación GPS OFF:" & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function Test_GPS_ON(ByVal ModoVerboso As Boolean) As Boolean

        ' ModoVerboso True sends GPS_TEST_ON_VERBOSO (3) and False sends GPS_TEST_ON (4). The
        ' reply is judged the same way in both cases.
        Dim respuesta As Byte()

        Try

            If ModoVerboso Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GPS, modTest.GPS_TEST_ON_VERBOSO, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GPS, modTest.GPS_TEST_ON, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error al activar el modo TEST OFF: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function


    '*-----------------*
    ' FUNCIONES TEST LEDS
    '*-----------------*
    Public Function Test_Led_PWMx(ByVal valor As Byte) As Boolean

        ' The single valor byte is wrapped in a one-element array as the parameter of LEDS_PWMx
        ' (2). The method does no range check, so any Byte from 0 to 255 is sent as given.
        Dim respuesta As Byte()

        Try

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_LEDS, modTest.LEDS_PWMx, New Byte() {valor})
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error TEST PWM: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function


    '****** FOTOCÉLULA *********
    Public Function Test_Temperatura(ByVal activado As Boolean) As Boolean

        ' Sends group TEST_FOTOCELULA (8): True sends subcommand 1 and False sends 0. No
        ' temperature value is read back, only the status at index 10.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_FOTOCELULA, modTest.FOTOCELULA_TEMPERATURA_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_FOTOCELULA, modTest.FOTOCELULA_TEMPERATURA_OFF, Nothing)
            End If

            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test temperatura: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function Test_Fotocelula_Activado(ByVal activado As Boolean) As Boolean

        ' The parameter switches the verbose subcommands of the photocell group: True sends 3 and
        ' False sends 2.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_FOTOCELULA, modTest.FOTOCELULA_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_FOTOCELULA, modTest.FOTOCELULA_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test fotocélula activado: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function


    '****** BLUETOOTH *********
    Public Function Test_Bluetooth_General() As Boolean

        ' Sends group TEST_BLUETOOTH (3), subcommand BLUE_TEST (2), with no payload.
        Dim respuesta As Byte()

        Try

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BLUETOOTH, modTest.BLUE_TEST, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error TEST BLUE: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    Public Function Test_Bluetooth_Sleep() As Boolean

        ' Sends BLUE_MODO_SLEEP (5) to the Bluetooth group with no payload.
        Dim respuesta As Byte()

        Try

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BLUETOOTH, modTest.BLUE_MODO_SLEEP, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error sleep BLUE: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    Public Function Test_Bluetooth_Power(ByVal activado As Boolean) As Boolean

        ' True sends subcommand 1 and False sends 0 to the Bluetooth group.
        ' Test_Comprobar_Tensiones calls both sides, switching on only when the rail is below 3
        ' and always switching off after a pass.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BLUETOOTH, modTest.BLUE_ALIMENTACION_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BLUETOOTH, modTest.BLUE_ALIMENTACION_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error power bluetooth: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    Public Function Test_Bluetooth_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' True sends BLUE_MODO_VERBOSO_ON (4) and False sends BLUE_MODO_VERBOSO_OFF (3).
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BLUETOOTH, modTest.BLUE_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BLUETOOTH, modTest.BLUE_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error power bluetooth: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '****** PANTALLA *********
    Public Function Test_Pantalla() As Boolean

        ' Sends group TEST_DISPLAY (4), subcommand DISPLAY_TEST_OLED (3), and returns the status
        ' check of the reply.
        Dim respuesta As Byte()

        Try

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_DISPLAY, modTest.DISPLAY_TEST_OLED, Nothing)
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error TEST BLUE: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function


    Public Function Test_RotarPantalla(ByVal Rotacion As Byte) As Boolean

        ' Unlike the other functions, this one does not use Enviar_Telemando. It fills a
        ' 14-element array (upper bound 13) itself, sends it with EnviarTrama_EsperarRespuesta
        ' with 3500 as the wait argument, and then applies the same index-10 check to the reply.
        Dim Respuesta As Byte()

        Dim trama(13) As Byte
        Dim temporal As Byte()

        Try
            ' Bytes 0 to 6 are fixed values written as they are; the rotation value only ever goes
            ' into byte 11.
            trama(0) = 64
            trama(1) = 77
            trama(2) = 70
            trama(3) = 50
            trama(4) = 14
            trama(5) = 1
            trama(6) = 1

            ' Bytes 7 to 9 take elements 2, 1 and 0 of the array Uint32ToBytes returns for 44, in
            ' that reversed order; element 3 is not copied.
            temporal = Uint32ToBytes(44)
            trama(7) = temporal(2)
            trama(8) = temporal(1)
            trama(9) = temporal(0)

            ' Byte 10 is set to 1 and byte 11 carries Rotacion unchanged. Bytes 12 and 13 are not
            ' written before the CRC call, which receives the array and trama.Length - 3, that is
            ' 14 - 3 = 11.
            trama(10) = 1
            trama(11) = Rotacion

            'Calculo CRC
            CalcularCRC16(trama, trama.Length - 3, True)

            ' A Nothing reply or one shorter than 11 bytes gives False, exactly as for the
            ' telecommand functions.
            Respuesta = modComunicaciones.EnviarTrama_EsperarRespuesta(trama, 3500)
            If Respuesta Is Nothing Then Return False

            If Respuesta.Length > modTest.POS_RESULTADO Then
                If Respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then Return True
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error en :" & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    '*-------------------*
    ' FUNCIONES TEST BATERIA
    '*-------------------*
    Public Function Test_Bateria_Ajuste(ByVal tension As Single) As Boolean

        ' Converts tension with FloatToBytes and sends the resulting bytes as the payload of
        ' TEST_BATERIA, subcommand BATERIA_AJUSTE_TENSION (2). There is no Try here, so an
        ' exception from the conversion or the send reaches the caller instead of a MsgBox.
        Dim respuesta As Byte()
        Dim bvalor() As Byte

        bvalor = FloatToBytes(tension)

        respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BATERIA, modTest.BATERIA_AJUSTE_TENSION, bvalor)
        ' A Nothing reply and a reply shorter than 11 bytes both end at the final Return False
        ' through this ElseIf chain.
        If respuesta Is Nothing Then
            Return False
        ElseIf respuesta.Length > modTest.POS_RESULTADO Then
            If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                Return True
            End If
        End If

        Return False
    End Function

    Public Function Test_Bateria_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' True sends BATERIA_MODO_VERBOSO_ON (1) and False sends BATERIA_MODO_VERBOSO_OFF (0) to
        ' group 11.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BATERIA, modTest.BATERIA_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_BATERIA, modTest.BATERIA_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error power bluetooth: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '*-------------------*
    ' FUNCIONES TEST MEMORIA
    '*-------------------*
    Public Function Test_Memoria_Verificar() As Boolean
        ' Sends group TEST_MEMORIA (10), subcommand 0. Like the adjustment functions it has no
        ' Try, so exceptions from Enviar_Telemando reach the caller.
        Dim respuesta As Byte()

        respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_MEMORIA, modTest.MEMORIA_TEST, Nothing)
        If respuesta Is Nothing Then
            Return False
        ElseIf respuesta.Length > modTest.POS_RESULTADO Then
            If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                Return True
            End If
        End If

        Return False
    End Function

    '*------------------------*
    ' FUNCIONES CORRIENTE_LED
    '*------------------------*
    Public Function Test_CorrienteLed_Ajuste(ByVal corriente As Single) As Boolean

        ' Follows the same steps as Test_Bateria_Ajuste, but with FloatToBytes(corriente) as the
        ' payload of TEST_LEDS, subcommand LEDS_AJUSTE_CORRIENTE (5). There is no exception
        ' handling here either.
        Dim respuesta As Byte()
        Dim bvalor() As Byte

        bvalor = FloatToBytes(corriente)

        respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_LEDS, modTest.LEDS_AJUSTE_CORRIENTE, bvalor)
        If respuesta Is Nothing Then
            Return False
        ElseIf respuesta.Length > modTest.POS_RESULTADO Then
            If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                Return True
            End If
        End If

        Return False
    End Function
    Public Function Test_Corriente_LEDS_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' True sends LEDS_MODO_VERBOSO_ON (4) and False sends LEDS_MODO_VERBOSO_OFF (3) to group
        ' 12.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_LEDS, modTest.LEDS_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_LEDS, modTest.LEDS_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test corriente verboso: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '*--------------------------*
    ' FUNCIONES CORRIENTE PANEL
    '*--------------------------*
    Public Function Test_Corriente_Panel_Ajuste(ByVal corriente As Single) As Boolean

        ' The panel current setting goes to the TEST_MPPT group (13) as subcommand 2, with
        ' FloatToBytes(corriente) as the payload and no exception handling.
        Dim respuesta As Byte()
        Dim bvalor() As Byte

        bvalor = FloatToBytes(corriente)

        respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_MPPT, modTest.MPPT_AJUSTE_CORRIENTE, bvalor)
        If respuesta Is Nothing Then
            Return False
        ElseIf respuesta.Length > modTest.POS_RESULTADO Then
            If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                Return True
            End If
        End If

        Return False
    End Function
    Public Function Test_Corriente_PANEL_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' Also uses TEST_MPPT: True sends subcommand 1 and False sends 0.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_MPPT, modTest.MPPT_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_MPPT, modTest.MPPT_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test panel verboso: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    '*---------------------*
    ' FUNCIONES TEST DIPS
    '*---------------------*
    Public Function Test_DIPS_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' Sends to group TEST_MINIDIP (5): True sends subcommand 1 and False sends 0.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_MINIDIP, modTest.MINIDIP_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_MINIDIP, modTest.MINIDIP_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test dips verboso: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function Test_IR_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' Sends to group TEST_IRDA (9): True sends subcommand 1 and False sends 0.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_IRDA, modTest.IRDA_MODO_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_IRDA, modTest.IRDA_MODO_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test irda verboso: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function


    '*-------------------*
    ' FUNCIONES TEST RTC
    '*-------------------*
    Public Function Test_RTC_GetDatetime() As Boolean

        ' Sends RTC_GETDATETIME (0) to group 6. True means only that the status byte was OK; the
        ' method neither reads nor returns any date or time bytes of the reply.
        Dim respuesta As Byte()

        Try
            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_RTC, modTest.RTC_GETDATETIME, Nothing)

            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test dips verboso: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '*-------------------*
    ' FUNCIONES TEST GSM/4G
    '*-------------------*
    Public Function Test_gsm_4G_ModoVerboso(ByVal activado As Boolean, ByVal CuatroG As Boolean, Optional ByVal Pin As Int16 = 1111) As Boolean

        ' CuatroG chooses group TEST_4G (16) or TEST_GSM (14). The PIN is sent only when
        ' activating; deactivating sends no payload.
        Dim respuesta As Byte()
        Dim parPin(1) As Byte

        Try

            If activado Then

                ' The PIN is split into two bytes, high byte first: the default 1111 gives 1111 \
                ' 256 = 4 and 1111 Mod 256 = 87, so the payload is {4, 87}. Any negative Pin makes
                ' CByte throw, which is caught below and gives a MsgBox and False.
                parPin(0) = CByte(Pin \ 256)
                parPin(1) = CByte(Pin Mod 256)

                If CuatroG Then
                    respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_4G, modTest._4G_VERBOSO_ON, parPin)
                Else
                    respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GSM, modTest.GSM_VERBOSO_ON, parPin)
                End If

            Else
                If CuatroG Then
                    respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_4G, modTest._4G_VERBOSO_OFF, Nothing)
                Else
                    respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_GSM, modTest.GSM_VERBOSO_OFF, Nothing)
                End If
            End If

            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test GSM/4G: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '*-------------------*
    ' FUNCIONES TEST 4G_LP
    '*-------------------*
    Public Function Test_4G_LP_ModoVerboso(ByVal activado As Boolean, Optional ByVal Pin As Int16 = 1111) As Boolean

        ' Uses the same two-byte PIN split as Test_gsm_4G_ModoVerboso, sent only when activating,
        ' but always to the single group TEST_4G_LP (17).
        Dim respuesta As Byte()
        Dim parPin(1) As Byte

        Try

            If activado Then

                parPin(0) = CByte(Pin \ 256)
                parPin(1) = CByte(Pin Mod 256)

                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_4G_LP, modTest._4G_LP_VERBOSO_ON, parPin)

            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_4G_LP, modTest._4G_LP_VERBOSO_OFF, Nothing)
            End If

            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test GSM/4G: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Public Function Test_4G_LP_EnviarSMS(ByVal numero As String) As Boolean

        Dim respuesta As Byte()
        Dim parNumero() As Byte
        Dim cont As Byte

        Try
            ' ReDim takes an upper bound, so parNumero gets numero.Length + 1 bytes: one length byte
            ' followed by one byte per character. An empty number gives the single byte {0}, and
            ' the loop does not run.
            ReDim parNumero(numero.Length)

            ' The first byte is the character count. CByte throws for a count above 255, and the
            ' Catch below turns that into a MsgBox and False.
            parNumero(0) = CByte(numero.Length)
            For cont = 1 To CByte(numero.Length)
                ' Each character becomes its numeric value through Val, not its character code, so
                ' "612" gives the payload {3, 6, 1, 2}. A character that is not a digit gives 0.
                parNumero(cont) = CByte(Val(numero(cont - 1)))
            Next

            respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_4G_LP, modTest._4G_LP_ENVIAR_SMS, parNumero)

            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            ' Unlike the other handlers, this message leaves out ex.Message, so the cause of the
            ' failure is not shown.
            MsgBox("Error test 4g enviar sms", MsgBoxStyle.Critical, "Error")
            Return False
        End Try
    End Function

    '*-------------------*
    ' FUNCIONES TEST_IRIDIUM
    '*-------------------*
    Public Function Test_iridium_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' Sends to group TEST_IRIDIUM (15): True sends subcommand 1 and False sends 0.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_IRIDIUM, modTest.IRIDIUM_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_IRIDIUM, modTest.IRIDIUM_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test Iridium: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '*-------------------*
    ' FUNCIONES TEST_PUERTOTEL
    '*-------------------*
    Public Function Test_Puerto_Telecontrol(ByVal activado As Boolean) As Boolean

        ' True sends PUERTOTEL_ON, whose value is 0, and False sends PUERTOTEL_OFF, whose value is
        ' 1.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_PUERTOTEL, modTest.PUERTOTEL_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_PUERTOTEL, modTest.PUERTOTEL_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test puerto telecontrol: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '*-------------------*
    ' FUNCIONES TEST_AIS
    '*-------------------*
    Public Function Test_AIS_ModoVerboso(ByVal activado As Boolean) As Boolean

        ' Sends to group TEST_AIS (19): True sends subcommand 1 and False sends 0, with the same
        ' index-10 reply check.
        Dim respuesta As Byte()

        Try

            If activado Then
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_AIS, modTest.AIS_VERBOSO_ON, Nothing)
            Else
                respuesta = modComunicaciones.Enviar_Telemando(modTest.TEST_AIS, modTest.AIS_VERBOSO_OFF, Nothing)
            End If
            If respuesta Is Nothing Then Return False

            If respuesta.Length > modTest.POS_RESULTADO Then
                If respuesta(modTest.POS_RESULTADO) = modTest.RESPUESTA_OK Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MsgBox("Error test AIS: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
End Module
