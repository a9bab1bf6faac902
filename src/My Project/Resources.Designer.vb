Namespace My.Resources

    ''' <summary>
    ''' The button images kept in My Project\Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private ReadOnly resourceMan As New Global.System.Resources.ResourceManager("jalnoNex.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property wlidcli_0() As Global.System.Drawing.Bitmap
            Get
                Return CType(resourceMan.GetObject("wlidcli_0"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property comres_17() As Global.System.Drawing.Bitmap
            Get
                Return CType(resourceMan.GetObject("comres_17"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
