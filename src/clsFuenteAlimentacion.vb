''' <summary>
''' A power supply of the test bench (battery or solar panel); frmMain only creates them.
''' </summary>
Public Class clsFuenteAlimentacion

End Class
