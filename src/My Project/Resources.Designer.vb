Namespace My.Resources
    ''' <summary>
    ''' The program's resources (My Project\Resources.resx).
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JK_ImportVAT_BP_XL.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property KONFIGURACJA_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KONFIGURACJA_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
