' A Windows Forms window that drives a beacon over a serial port at 38400 bps and logs the
' exchange in a rich text box. On load it fills the port lists, restores the saved port names and
' default hardware values, and joins the three configuration texts chosen by the check boxes. The
' connect button opens or closes comPC, and the test buttons can only be used while it is open.
' Bytes received on the serial port's thread are added to a shared buffer and can be shown raw, or
' built up into CRLF-ended replies. Every log write goes through AppendTextoenColor, which moves
' the call onto the window's thread.
Imports System.IO
Imports System.Text
Imports System.Threading.Thread
Imports Syncfusion.Pdf
Imports Syncfusion.Pdf.Graphics
Imports Syncfusion.Drawing
Imports System.IO.Ports
Imports Syncfusion.Tools.Windows.Documents
Imports System.Linq

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbPuertoB360 As System.Windows.Forms.ComboBox
    Friend WithEvents btnConectarCom360 As System.Windows.Forms.Button
    ''' <summary>
    ''' SerialPort raises DataReceived on a worker thread, not the window's thread, so its handler
    ''' must not touch controls directly.
    ''' </summary>
    Friend WithEvents comPC As System.IO.Ports.SerialPort
    Friend WithEvents btnTestOn As System.Windows.Forms.Button
    Friend WithEvents btnTestOFF As System.Windows.Forms.Button
    Friend WithEvents rtbTestEnCurso As System.Windows.Forms.RichTextBox
    Friend WithEvents nudNumSerie As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnGrabarBaliza As System.Windows.Forms.Button
    Friend WithEvents lblSemanaFabricacion As System.Windows.Forms.Label
    Friend WithEvents lblAnoFabricacion As System.Windows.Forms.Label
    Friend WithEvents nudSemanaFabricacion As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAnoFabricacion As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtTramasConfiguracion As System.Windows.Forms.TextBox
    Friend WithEvents chkVerTodo As System.Windows.Forms.CheckBox
    Friend WithEvents chkProcesarRespuestas As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfRitmos As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfPro As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfBasica As System.Windows.Forms.CheckBox
    Friend WithEvents lblNumSerie As Label
    Friend WithEvents nudSubversionHW As NumericUpDown
    Friend WithEvents btnLeerBaliza As Button
    Friend WithEvents nudVersionHardware As NumericUpDown
    Friend WithEvents pnlEscribirConfiguracion As Panel
    Friend WithEvents cmbPuertosFA_PanelSolar As ComboBox
    Friend WithEvents cmbPuertosFA_Bateria As ComboBox
    Friend WithEvents pboxEstadoComBalizas As PictureBox
    Friend WithEvents tgbModoTest As Syncfusion.Windows.Forms.Tools.ToggleButton

    ''' <summary>
    ''' The port lists are filled first, because a saved port name is only selected if it is in its
    ''' list; otherwise the list stays at SelectedIndex -1, and connecting is then refused.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'Rellenar los combos de los puertos COM disponibles
            Call Actualizar_Puertos_Com(Nothing, Nothing)

            'Cargar configuración por defecto
            If cmbPuertosFA_Bateria.Items.Contains(My.Settings.SettingPuertoBateria) Then cmbPuertosFA_Bateria.SelectedItem = My.Settings.SettingPuertoBateria
            If cmbPuertosFA_PanelSolar.Items.Contains(My.Settings.SettingPuertoPanelSolar) Then cmbPuertosFA_PanelSolar.SelectedItem = My.Settings.SettingPuertoPanelSolar
            If cmbPuertoB360.Items.Contains(My.Settings.SettingPuertoB360) Then cmbPuertoB360.SelectedItem = My.Settings.SettingPuertoB360


            'Escribir configuración de la baliza
            lblNumSerie.Visible = False
            nudNumSerie.Visible = False
            lblSemanaFabricacion.Visible = False
            nudSemanaFabricacion.Visible = False
            lblAnoFabricacion.Visible = False
            nudAnoFabricacion.Visible = False
            pnlEscribirConfiguracion.Visible = False

            'Leer/escribir
            btnLeerBaliza.Text = "Leer HW"
            btnGrabarBaliza.Text = "Escribir HW"

            'Escribir directamente los valores por defecto
            nudSemanaFabricacion.Value = DateAndTime.DatePart(DateInterval.WeekOfYear, Date.Now)
            nudAnoFabricacion.Value = Date.Now.Year - 2000
            nudNumSerie.Value = My.Settings.NumSerie
            nudVersionHardware.Value = My.Settings.VersionHw
            nudSubversionHW.Value = My.Settings.SubversionHw


            'Cargar el texto de las 3 configuraciones
            Me.txtTramasConfiguracion.Text = ""
            ' Paths use the process's current directory, which need not be the executable's
            ' folder. A missing file leaves its text as it was, with no error.
            Dim pathBasica As String = My.Computer.FileSystem.CurrentDirectory & "\Test B360 basica.txt"
            Dim pathPro As String = My.Computer.FileSystem.CurrentDirectory & "\Test B360 pro.txt"
            Dim pathRitmos As String = My.Computer.FileSystem.CurrentDirectory & "\Test B360 ritmos.txt"

            If File.Exists(pathBasica) Then mvarTextoConfBasica = IO.File.ReadAllText(pathBasica, System.Text.Encoding.UTF8)
            If File.Exists(pathPro) Then mvarTextoConfPro = IO.File.ReadAllText(pathPro, System.Text.Encoding.UTF8)
            If File.Exists(pathRitmos) Then mvarTextoRitmos = IO.File.ReadAllText(pathRitmos, System.Text.Encoding.UTF8)

            ' Same fixed order as ChkConfBasica_CheckedChanged (basic, pro, rhythms), each text
            ' followed by a new line.
            If Me.chkConfBasica.Checked Then Me.txtTramasConfiguracion.Text &= mvarTextoConfBasica & vbNewLine
            If Me.chkConfPro.Checked Then Me.txtTramasConfiguracion.Text &= mvarTextoConfPro & vbNewLine
            If Me.chkConfRitmos.Checked Then Me.txtTramasConfiguracion.Text &= mvarTextoRitmos & vbNewLine

        Catch ex As Exception
            MsgBox("Error de inicialización: " & ex.Message, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three check boxes. It rebuilds the box from scratch, so the order
    ''' stays the same whatever was toggled, and any hand edits in the box are lost. Errors are
    ''' ignored.
    ''' </summary>
    Private Sub ChkConfBasica_CheckedChanged(sender As Object, e As EventArgs) Handles chkConfBasica.CheckedChanged, chkConfPro.CheckedChanged, chkConfRitmos.CheckedChanged
        Try
            Me.txtTramasConfiguracion.Text = ""
            If Me.chkConfBasica.Checked Then Me.txtTramasConfiguracion.Text &= mvarTextoConfBasica & vbNewLine
            If Me.chkConfPro.Checked Then Me.txtTramasConfiguracion.Text &= mvarTextoConfPro & vbNewLine
            If Me.chkConfRitmos.Checked Then Me.txtTramasConfiguracion.Text &= mvarTextoRitmos & vbNewLine
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Also called from frmMain_Load with Nothing for both arguments, so the sender and event data
    ''' must not be used here.
    ''' </summary>
    Private Sub Actualizar_Puertos_Com(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkActualizarPuertos.LinkClicked
        Try
            'Mostrar los puertos disponibles
            Call RellenarComboComs(cmbPuertoB360)

            Call RellenarComboComs(cmbPuertosFA_Bateria)
            Call RellenarComboComs(cmbPuertosFA_PanelSolar)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnConectarCom360_Click(sender As Object, e As EventArgs) Handles btnConectarCom360.Click
        Try

            ' The button's caption holds the connection state. It is compared in upper case, so
            ' the "Conectar" written on disconnect matches, and any other caption takes the
            ' disconnect branch.
            If btnConectarCom360.Text.ToUpper = "CONECTAR" Then
                If cmbPuertoB360.SelectedIndex = -1 Then
                    pboxEstadoComBalizas.BackgroundImage = My.Resources.check_rojo
                    MsgBox("Seleccione dos puertos COM válidos", vbInformation, "Error")
                    Return
                End If


                ' ConectarCom reports failure by returning False. The caption then stays as it
                ' was, so the next click tries to connect again.
                If Not ConectarCom(comPC, cmbPuertoB360.SelectedItem, 38400) Then
                    pboxEstadoComBalizas.BackgroundImage = My.Resources.check_rojo
                    MsgBox("No se ha podido conectar con el puerto de PC", vbInformation, "Error")
                    Return
                End If

                Call AppendTextoenColor(rtbTestEnCurso, vbCrLf & ">> PUERTO PC (" & comPC.PortName & ") ABIERTO 38400bps", Color.Green)

                pboxEstadoComBalizas.BackgroundImage = My.Resources.check_verde
                btnConectarCom360.Text = "Desconectar"

                ' The test controls are enabled only here and disabled again on disconnect, so
                ' test commands are only sent through an open port.
                tgbModoTest.Enabled = True
                btnTestOn.Enabled = True
                btnTestOFF.Enabled = True
            Else
                Call DesconectarCom(comPC)
                btnConectarCom360.Text = "Conectar"

                ' PortName keeps its value after the port is closed, so the log names the port
                ' just released.
                Call AppendTextoenColor(rtbTestEnCurso, vbCrLf & ">> PUERTO PC (" & comPC.PortName & ") CERRADO!", Color.Red)

                tgbModoTest.Enabled = False
                btnTestOFF.Enabled = False
                btnTestOn.Enabled = False

                pboxEstadoComBalizas.BackgroundImage = My.Resources.check_rojo

            End If


        Catch ex As Exception
            'Ignorar excepciones por el momento
        End Try
    End Sub

    ''' <summary>
    ''' Only the Boolean from Test_Activar_Test decides the log line; no error details are shown.
    ''' </summary>
    Private Sub btnTestOn_Click(sender As Object, e As EventArgs) Handles btnTestOn.Click
        If Test_Activar_Test() Then
            Call AppendTextoenColor(rtbTestEnCurso, vbCrLf & ">> MODO TEST ACTIVADO", COLOR_VERDE)
        Else
            Call AppendTextoenColor(rtbTestEnCurso, vbCrLf & ">> ERROR AL ACTIVAR EL MODO TEST", COLOR_ROJO)
        End If
    End Sub

    Private Sub btnTestOFF_Click(sender As Object, e As EventArgs) Handles btnTestOFF.Click
        If Test_DESActivar_Test() Then
            Call AppendTextoenColor(rtbTestEnCurso, vbCrLf & ">> MODO TEST DESACTIVADO", COLOR_VERDE)
        Else
            Call AppendTextoenColor(rtbTestEnCurso, vbCrLf & ">> ERROR AL DESACTIVAR EL MODO TEST", COLOR_ROJO)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the serial port's thread. If BytesToRead is 0, Dim (-1) makes an empty array and
    ''' Read is asked for 0 bytes.
    ''' </summary>
    Private Sub comPC_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles comPC.DataReceived
        Try
            'Leer lo que haya en el buffer
            Dim CantBuffer As Integer = comPC.BytesToRead
            Dim TramaRecibidaBytes(CantBuffer - 1) As Byte
            Dim TramaRecibidaStr As String

            comPC.Read(TramaRecibidaBytes, 0, CantBuffer)

            ' The whole raw byte stream keeps growing in mvarDatosRecibidosCOM. Concat builds a
            ' new array each time, and a Nothing buffer starts as an empty array.
            SyncLock mvarDatosRecibidosCOM
                Try
                    If mvarDatosRecibidosCOM Is Nothing Then
                        mvarDatosRecibidosCOM = New Byte() {}
                    End If

                    mvarDatosRecibidosCOM = mvarDatosRecibidosCOM.Concat(TramaRecibidaBytes).ToArray
                Catch ex As Exception
                    If mvarDatosRecibidosCOM Is Nothing Then
                        mvarDatosRecibidosCOM = New Byte() {}
                    End If

                    mvarDatosRecibidosCOM = mvarDatosRecibidosCOM.Concat(TramaRecibidaBytes).ToArray
                End Try

                ' Each chunk is decoded on its own as UTF-8, and NUL characters are removed before
                ' the text is shown or parsed.
                TramaRecibidaStr = System.Text.Encoding.UTF8.GetString(TramaRecibidaBytes).Replace(vbNullChar, "")
            End SyncLock

            ' The check boxes are read from the serial thread. The raw chunk is drawn in yellow,
            ' apart from the processed replies.
            If chkVerTodo.Checked Then
                'Mostrar todo
                AppendTextoenColor(rtbTestEnCurso, TramaRecibidaStr, Color.Yellow)
            End If

            ' Text builds up across events in mvarDatosRecibidosCOMstr, because a reply can arrive
            ' split over several DataReceived calls.
            If chkProcesarRespuestas.Checked Then
                'Procesar línea a línea los jodidos caracteres recibidos
                mvarDatosRecibidosCOMstr &= TramaRecibidaStr
                Debug.Print(TramaRecibidaStr)

                If mvarDatosRecibidosCOMstr.Contains(vbCrLf) Then
                    ' Splitting on CR only leaves the LF at the start of every piece after the
                    ' first. The last piece is whatever follows the final CR, and it is not
                    ' analysed here: it is either empty or an unfinished reply. For example,
                    ' "OK\r\nER" gives "OK" and "\nER".
                    Dim respuestas() As String = mvarDatosRecibidosCOMstr.Split(vbCr)

                    ' Every piece except the last is passed on. The bytes passed in are those of
                    ' the current chunk only, not those of that reply.
                    For i As Integer = 0 To respuestas.Length - 2
                        AnalizarTestEnCurso(TramaRecibidaBytes, respuestas(i))
                    Next

                    ' Mid is 1-based, so starting at Length-1 takes the last two characters. For
                    ' "OK\r\n" (length 4), Mid(s, 3) is CRLF, so the buffer is cleared. For
                    ' "OK\r\nER", "\nER" is kept; the next chunk "R\r\n" then gives "\nERR\r\n",
                    ' which yields "\nERR".
                    If Mid(mvarDatosRecibidosCOMstr, mvarDatosRecibidosCOMstr.Length - 1) <> vbCrLf Then
                        'La respuesta se ha quedado a medias
                        mvarDatosRecibidosCOMstr = respuestas(respuestas.Length - 1)
                    Else
                        mvarDatosRecibidosCOMstr = ""
                    End If

                End If
            End If

        Catch ex As Exception
            ' This message box is shown from the serial thread, and the reading of that chunk
            ' stops.
            MsgBox("Error:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends texto at the end of rtb in color and scrolls to it. It may be called from the serial
    ''' port's thread: the call is then made on the window's thread.
    ''' </summary>
    Public Sub AppendTextoenColor(rtb As RichTextBox, texto As String, color As Color)
        ' Invoke is synchronous: the calling thread waits until the window's thread has appended
        ' the text.
        If rtb.InvokeRequired Then
            rtb.Invoke(New Action(Of RichTextBox, String, Color)(AddressOf AppendTextoenColor), rtb, texto, color)
            Return
        End If

        ' An empty selection at the end makes SelectionColor apply to the text appended next.
        ' Putting ForeColor back afterwards keeps later text from taking this colour.
        rtb.SelectionStart = rtb.TextLength
        rtb.SelectionLength = 0
        rtb.SelectionColor = color
        rtb.AppendText(texto)
        rtb.SelectionColor = rtb.ForeColor
        rtb.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Shows a reply line of the beacon in the test log, on a line of its own, without the LF that
    ''' the split on CR leaves at its start. An empty piece shows nothing.
    ''' </summary>
    Private Sub AnalizarTestEnCurso(bytes As Byte(), respuesta As String)
        If respuesta.StartsWith(vbLf) Then respuesta = respuesta.Substring(1)
        ' Processed replies use the box's normal colour, so they stand apart from the yellow raw
        ' chunks when both check boxes are on.
        If respuesta <> "" Then AppendTextoenColor(rtbTestEnCurso, vbCrLf & respuesta, rtbTestEnCurso.ForeColor)
    End Sub

End Class
