Namespace My.Resources

    ''' <summary>
    ''' The images of My Project/Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JK_ImportVAT_AUTO1.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property KONFIGURACJA_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KONFIGURACJA_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZAPISZ_OK() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZAPISZ_OK"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZAMKNIJ() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZAMKNIJ"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
