Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' VB takes 8 as the upper index, so this holds nine readings, indices 0 to 8.
    ''' </summary>
    Public mvarTensionesDAQ(8) As Double 'Valores de las medidas de tensión.
    Public mvarTextoConfBasica As String = ""
    Public mvarTextoConfPro As String = ""
    Public mvarTextoRitmos As String = ""
    Public mvarTeclasIRpulsadas As Int32 = 0
    Public mvarAnteriorHora As String = ""
    Public mvarDatosRecibidosCOM As Byte() = New Byte() {} 'Bytes recibidos del puerto (nunca Nothing: se bloquea con SyncLock)
    Public mvarDatosRecibidosCOMstr As String = "" 'Texto recibido aún sin procesar

    Public FA_Bateria As New clsFuenteAlimentacion
    Public FA_PanelSolar As New clsFuenteAlimentacion

    Private mvarBalizaSerializada As Boolean = False
    Private InicioTest As DateTime

    Private MAX_REINTENTOS_FUENTE As Integer = 5

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base Dispose run even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose, not from the finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents lnkActualizarPuertos As LinkLabel

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmbPuertoB360 = New ComboBox()
        Me.btnConectarCom360 = New Button()
        Me.pboxEstadoComBalizas = New PictureBox()
        Me.lnkActualizarPuertos = New LinkLabel()
        Me.cmbPuertosFA_Bateria = New ComboBox()
        Me.cmbPuertosFA_PanelSolar = New ComboBox()
        Me.tgbModoTest = New Syncfusion.Windows.Forms.Tools.ToggleButton()
        Me.btnTestOn = New Button()
        Me.btnTestOFF = New Button()
        Me.chkVerTodo = New CheckBox()
        Me.chkProcesarRespuestas = New CheckBox()
        Me.chkConfBasica = New CheckBox()
        Me.chkConfPro = New CheckBox()
        Me.chkConfRitmos = New CheckBox()
        Me.btnLeerBaliza = New Button()
        Me.btnGrabarBaliza = New Button()
        Me.nudVersionHardware = New NumericUpDown()
        Me.nudSubversionHW = New NumericUpDown()
        Me.pnlEscribirConfiguracion = New Panel()
        Me.lblNumSerie = New Label()
        Me.nudNumSerie = New NumericUpDown()
        Me.lblSemanaFabricacion = New Label()
        Me.nudSemanaFabricacion = New NumericUpDown()
        Me.lblAnoFabricacion = New Label()
        Me.nudAnoFabricacion = New NumericUpDown()
        Me.txtTramasConfiguracion = New TextBox()
        Me.rtbTestEnCurso = New RichTextBox()
        Me.comPC = New System.IO.Ports.SerialPort(Me.components)
        Me.SuspendLayout()

        'Puertos
        Me.cmbPuertoB360.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbPuertoB360.SetBounds(12, 12, 150, 21)
        Me.btnConectarCom360.SetBounds(170, 11, 100, 23)
        Me.btnConectarCom360.Text = "Conectar"
        Me.pboxEstadoComBalizas.SetBounds(276, 11, 23, 23)
        Me.pboxEstadoComBalizas.BackgroundImageLayout = ImageLayout.Stretch
        Me.lnkActualizarPuertos.SetBounds(306, 15, 110, 17)
        Me.lnkActualizarPuertos.Text = "Actualizar puertos"
        Me.cmbPuertosFA_Bateria.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbPuertosFA_Bateria.SetBounds(430, 12, 150, 21)
        Me.cmbPuertosFA_PanelSolar.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbPuertosFA_PanelSolar.SetBounds(590, 12, 150, 21)

        'Test
        Me.tgbModoTest.SetBounds(12, 45, 100, 23)
        Me.tgbModoTest.Text = "Modo test"
        Me.tgbModoTest.Enabled = False
        Me.btnTestOn.SetBounds(120, 45, 100, 23)
        Me.btnTestOn.Text = "Test ON"
        Me.btnTestOn.Enabled = False
        Me.btnTestOFF.SetBounds(228, 45, 100, 23)
        Me.btnTestOFF.Text = "Test OFF"
        Me.btnTestOFF.Enabled = False
        Me.chkVerTodo.SetBounds(340, 47, 90, 20)
        Me.chkVerTodo.Text = "Ver todo"
        Me.chkProcesarRespuestas.SetBounds(430, 47, 150, 20)
        Me.chkProcesarRespuestas.Text = "Procesar respuestas"

        'Configuración
        Me.chkConfBasica.SetBounds(12, 78, 100, 20)
        Me.chkConfBasica.Text = "Básica"
        Me.chkConfPro.SetBounds(120, 78, 100, 20)
        Me.chkConfPro.Text = "Pro"
        Me.chkConfRitmos.SetBounds(228, 78, 100, 20)
        Me.chkConfRitmos.Text = "Ritmos"
        Me.btnLeerBaliza.SetBounds(340, 76, 100, 23)
        Me.btnGrabarBaliza.SetBounds(448, 76, 100, 23)
        Me.nudVersionHardware.SetBounds(556, 77, 60, 20)
        Me.nudSubversionHW.SetBounds(624, 77, 60, 20)

        'Datos de fabricación
        Me.pnlEscribirConfiguracion.SetBounds(700, 45, 180, 90)
        Me.lblNumSerie.SetBounds(3, 5, 80, 20)
        Me.lblNumSerie.Text = "Nº serie"
        Me.nudNumSerie.SetBounds(90, 3, 85, 20)
        Me.lblSemanaFabricacion.SetBounds(3, 33, 80, 20)
        Me.lblSemanaFabricacion.Text = "Semana"
        Me.nudSemanaFabricacion.SetBounds(90, 31, 85, 20)
        Me.lblAnoFabricacion.SetBounds(3, 61, 80, 20)
        Me.lblAnoFabricacion.Text = "Año"
        Me.nudAnoFabricacion.SetBounds(90, 59, 85, 20)
        Me.pnlEscribirConfiguracion.Controls.AddRange(New Control() {Me.lblNumSerie, Me.nudNumSerie, Me.lblSemanaFabricacion, Me.nudSemanaFabricacion, Me.lblAnoFabricacion, Me.nudAnoFabricacion})

        'Tramas y test en curso
        Me.txtTramasConfiguracion.Multiline = True
        Me.txtTramasConfiguracion.ScrollBars = ScrollBars.Both
        Me.txtTramasConfiguracion.SetBounds(12, 145, 420, 410)
        Me.rtbTestEnCurso.BackColor = Color.Black
        Me.rtbTestEnCurso.ForeColor = Color.White
        Me.rtbTestEnCurso.SetBounds(440, 145, 440, 410)

        Me.ClientSize = New Size(892, 567)
        Me.Controls.AddRange(New Control() {Me.cmbPuertoB360, Me.btnConectarCom360, Me.pboxEstadoComBalizas, Me.lnkActualizarPuertos, Me.cmbPuertosFA_Bateria, Me.cmbPuertosFA_PanelSolar, Me.tgbModoTest, Me.btnTestOn, Me.btnTestOFF, Me.chkVerTodo, Me.chkProcesarRespuestas, Me.chkConfBasica, Me.chkConfPro, Me.chkConfRitmos, Me.btnLeerBaliza, Me.btnGrabarBaliza, Me.nudVersionHardware, Me.nudSubversionHW, Me.pnlEscribirConfiguracion, Me.txtTramasConfiguracion, Me.rtbTestEnCurso})
        Me.Name = "frmMain"
        Me.Text = "Test MF20"
        Me.ResumeLayout(False)
    End Sub

End Class
