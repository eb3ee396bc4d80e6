Namespace My.Resources

    'Risorse del progetto: il logo mostrato in basso a sinistra nella finestra.
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("FindCAD.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property logo_colori() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_colori"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
