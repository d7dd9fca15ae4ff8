' Stand-in for Syncfusion's ToggleButton (Syncfusion.Windows.Forms.Tools), which needs a paid
' licence and is served by no registry here: a CheckBox drawn as a button. Only Enabled is used.
Namespace Global.Syncfusion.Windows.Forms.Tools

    Public Class ToggleButton
        Inherits System.Windows.Forms.CheckBox

        Public Sub New()
            Appearance = System.Windows.Forms.Appearance.Button
        End Sub

    End Class

End Namespace
