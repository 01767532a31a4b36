' Images de l'application (boutons et lecture RFID), lues dans Resources.resx.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PelvaDor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ScanEchange() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ScanEchange"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ScanEchangeb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ScanEchangeb"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ajouter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ajouter"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ajouterb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ajouterb"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property annuler() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("annuler"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property annulerb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("annulerb"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rependreloc() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rependreloc"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rependrelocb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rependrelocb"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("save"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("saveb"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
