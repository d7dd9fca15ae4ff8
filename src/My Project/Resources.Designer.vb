Namespace My.Resources

    ''' <summary>
    ''' Images embedded in the assembly from the Resources folder.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Friend ReadOnly Property check_rojo() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("check_rojo.png"))
            End Get
        End Property

        Friend ReadOnly Property check_verde() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("check_verde.png"))
            End Get
        End Property
    End Module

End Namespace
