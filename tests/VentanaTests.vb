''' <summary>
''' The window's jobs: start, load, the configuration boxes, the connection and the bytes that
''' come from the beacon.
''' </summary>
<Collection("Banco")>
Public Class VentanaTests

    Private ReadOnly banco As Banco
    ''' <summary>
    ''' The window is created once, in Banco's constructor, so caching it here gives every test the
    ''' same form.
    ''' </summary>
    Private ReadOnly ventana As frmMain

    Public Sub New(banco As Banco)
        Me.banco = banco
        ventana = banco.Ventana
    End Sub

    <Fact>
    Public Sub ElProgramaMuestraSuVentana()
        Assert.True(banco.Ui(Function() ventana.Visible AndAlso Application.OpenForms.Cast(Of Form).Contains(ventana)))
    End Sub

    <Fact>
    Public Sub LaCargaRellenaPuertosAjustesYTramas()
        banco.Ui(Sub()
                     ' Banco creates the socat link before the program starts, so every port list
                     ' made at load time includes it.
                     For Each combo In {ventana.cmbPuertoB360, ventana.cmbPuertosFA_Bateria, ventana.cmbPuertosFA_PanelSolar}
                         Assert.Contains(Banco.PUERTO, combo.Items.Cast(Of String))
                     Next
                     ' The selected port and the values checked below come from the settings Banco
                     ' wrote (port, 5, 2, 3) before starting the program.
                     Assert.Equal(Banco.PUERTO, ventana.cmbPuertoB360.SelectedItem)
                     ' The manufacturing week and the two-digit year come from today's date.
                     Assert.Equal(DatePart(DateInterval.WeekOfYear, Date.Now), CInt(ventana.nudSemanaFabricacion.Value))
                     Assert.Equal(Date.Now.Year - 2000, ventana.nudAnoFabricacion.Value)
                     Assert.Equal(5D, ventana.nudNumSerie.Value)
                     Assert.Equal(2D, ventana.nudVersionHardware.Value)
                     Assert.Equal(3D, ventana.nudSubversionHW.Value)
                     Assert.False(ventana.nudNumSerie.Visible Or ventana.lblNumSerie.Visible Or ventana.pnlEscribirConfiguracion.Visible)
                     Assert.True(ventana.txtTramasConfiguracion.Visible And ventana.rtbTestEnCurso.Visible And ventana.btnConectarCom360.Visible)
                 End Sub)
        ' Each text is the upper-case name that Banco wrote in its file in Carpeta.
        Assert.Equal({"BASICA", "PRO", "RITMOS"}, {ventana.mvarTextoConfBasica, ventana.mvarTextoConfPro, ventana.mvarTextoRitmos})

        'Con casillas marcadas, la carga une sus textos
        banco.Ui(Sub()
                     ventana.chkConfBasica.Checked = True
                     ventana.chkConfPro.Checked = False
                     ventana.chkConfRitmos.Checked = True
                     ' The box is emptied so that the text the load writes can be compared on its
                     ' own.
                     ventana.txtTramasConfiguracion.Text = ""
                     ' Calling Form's OnLoad through reflection raises Load again, as if the
                     ' window were loading.
                     GetType(Form).GetMethod("OnLoad", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ventana, {EventArgs.Empty})
                     ' Each checked text is followed by a newline, in the order basica, pro,
                     ' ritmos.
                     Assert.Equal("BASICA" & vbNewLine & "RITMOS" & vbNewLine, ventana.txtTramasConfiguracion.Text)
                 End Sub)

        'El enlace vuelve a rellenar las listas
        banco.Ui(Sub()
                     ventana.cmbPuertosFA_Bateria.Items.Clear()
                     Dim enlace As LinkLabel = ventana.lnkActualizarPuertos
                     ' OnLinkClicked raises LinkClicked as a click on the label's first link
                     ' would.
                     GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(enlace, {New LinkLabelLinkClickedEventArgs(enlace.Links(0))})
                     Assert.Contains(Banco.PUERTO, ventana.cmbPuertosFA_Bateria.Items.Cast(Of String))
                 End Sub)
    End Sub

    <Fact>
    Public Sub LasCasillasRehacenElTexto()
        banco.Ui(Sub()
                     ventana.chkConfBasica.Checked = False
                     ventana.chkConfPro.Checked = True
                     ventana.chkConfRitmos.Checked = True
                     Assert.Equal("PRO" & vbNewLine & "RITMOS" & vbNewLine, ventana.txtTramasConfiguracion.Text)
                     ventana.chkConfRitmos.Checked = False
                     ventana.chkConfBasica.Checked = True
                     ' The text is rebuilt in the fixed order basica, pro, ritmos, whatever order
                     ' the boxes were checked in.
                     Assert.Equal("BASICA" & vbNewLine & "PRO" & vbNewLine, ventana.txtTramasConfiguracion.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ConectarYDesconectar()
        ' Closing first makes the connect below always go through the button, even when an earlier
        ' test left the port open.
        banco.Conectar(False)
        banco.Conectar(True)
        banco.Ui(Sub()
                     Assert.True(ventana.comPC.IsOpen)
                     Assert.Equal(38400, ventana.comPC.BaudRate)
                     Assert.Equal("Desconectar", ventana.btnConectarCom360.Text)
                     Assert.True(ventana.tgbModoTest.Enabled And ventana.btnTestOn.Enabled And ventana.btnTestOFF.Enabled)
                     ' The status image's top-left pixel is green when connected.
                     Assert.Equal(Color.FromArgb(0, 170, 0).ToArgb, CType(ventana.pboxEstadoComBalizas.BackgroundImage, Bitmap).GetPixel(0, 0).ToArgb)
                 End Sub)
        Assert.Equal(Color.Green, banco.ColorEnLog(">> PUERTO PC (/dev/ttyUSB_B360) ABIERTO 38400bps"))

        banco.Conectar(False)
        banco.Ui(Sub()
                     Assert.False(ventana.comPC.IsOpen)
                     Assert.Equal("Conectar", ventana.btnConectarCom360.Text)
                     Assert.False(ventana.tgbModoTest.Enabled Or ventana.btnTestOn.Enabled Or ventana.btnTestOFF.Enabled)
                 End Sub)
        Assert.Equal(Color.Red, banco.ColorEnLog(">> PUERTO PC (/dev/ttyUSB_B360) CERRADO!"))
    End Sub

    <Fact>
    Public Sub LoRecibidoSeMuestraYSeProcesaPorLineas()
        banco.Conectar(True)
        banco.Ui(Sub()
                     ventana.chkVerTodo.Checked = True
                     ' With everything shown and no processing, a received line is written in
                     ' yellow as it arrives.
                     ventana.chkProcesarRespuestas.Checked = False
                 End Sub)
        banco.LineaDeBaliza("GPS FIX 3D")
        banco.EsperarLog("GPS FIX 3D")
        Assert.Equal(Color.Yellow, banco.ColorEnLog("GPS FIX 3D"))

        banco.Ui(Sub()
                     ventana.chkVerTodo.Checked = False
                     ventana.chkProcesarRespuestas.Checked = True
                     ' Emptying the received text keeps leftovers of earlier tests from being
                     ' joined to this line.
                     ventana.mvarDatosRecibidosCOMstr = ""
                 End Sub)
        banco.LineaDeBaliza("BATERIA 3.9V")
        Assert.EndsWith(vbLf & "BATERIA 3.9V", banco.EsperarLog("BATERIA 3.9V"))
        ' The window is shared, so the box is put back unchecked.
        banco.Ui(Sub() ventana.chkProcesarRespuestas.Checked = False)
    End Sub

    <Fact>
    Public Sub UnaRespuestaPartidaEntreDosLecturasSeAnalizaUnaVezEntera()
        banco.Conectar(True)
        banco.Ui(Sub()
                     ventana.chkProcesarRespuestas.Checked = True
                     ventana.mvarDatosRecibidosCOMstr = ""
                     ventana.rtbTestEnCurso.Clear()
                 End Sub)
        ' "ER" has no CR LF after it, so it stays pending until the rest arrives.
        banco.BytesDeBaliza(Text.Encoding.ASCII.GetBytes("OK" & vbCrLf & "ER"))
        banco.EsperarLog("OK")
        ' The pause makes the two writes reach the window as separate reads.
        Threading.Thread.Sleep(300)
        banco.BytesDeBaliza(Text.Encoding.ASCII.GetBytes("ROR" & vbCrLf))
        ' The exact match shows that "ER" was never shown on its own: "ERROR" is analysed once,
        ' whole, after "OK".
        Assert.Equal(vbCrLf & "OK" & vbCrLf & "ERROR", banco.EsperarLog("ERROR"))
        banco.Ui(Sub() ventana.chkProcesarRespuestas.Checked = False)
    End Sub

    <Fact>
    Public Sub DesconectarMuestraLaImagenRoja()
        banco.Conectar(True)
        banco.Conectar(False)
        ' After disconnecting, the status image's top-left pixel is red.
        Assert.Equal(Color.FromArgb(220, 0, 0).ToArgb, banco.Ui(Function() CType(ventana.pboxEstadoComBalizas.BackgroundImage, Bitmap).GetPixel(0, 0).ToArgb))
    End Sub

    <Fact>
    Public Sub TestOnActivaElModoTest()
        banco.Conectar(True)
        Dim trama As Byte() = banco.TramaTras(Sub() ventana.btnTestOn.PerformClick())
        Assert.Equal(Color.Green, banco.ColorEnLog(">> MODO TEST ACTIVADO"))
        ' Bytes 6 to 9 hold the group and the three-byte subcode, high byte first.
        Assert.Equal(New Byte() {TEST_GENERAL, 0, 0, GENERAL_TEST_ON}, trama.Skip(6).Take(4))
    End Sub

    <Fact>
    Public Sub TestOffDesactivaElModoTest()
        banco.Conectar(True)
        Dim trama As Byte() = banco.TramaTras(Sub() ventana.btnTestOFF.PerformClick())
        Assert.Equal(Color.Green, banco.ColorEnLog(">> MODO TEST DESACTIVADO"))
        Assert.Equal(New Byte() {TEST_GENERAL, 0, 0, GENERAL_TEST_OFF}, trama.Skip(6).Take(4))
    End Sub

End Class
