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

End Class
