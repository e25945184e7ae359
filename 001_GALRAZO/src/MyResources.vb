Namespace My.Resources

    ''' <summary>
    ''' The images the message boxes and reports show with an error message. The project carries no
    ''' image files, so each is the system's error icon.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property Error_48 As System.Drawing.Bitmap
            Get
                Return System.Drawing.SystemIcons.Error.ToBitmap()
            End Get
        End Property
        Friend ReadOnly Property error_reg1 As System.Drawing.Bitmap
            Get
                Return System.Drawing.SystemIcons.Error.ToBitmap()
            End Get
        End Property
        Friend ReadOnly Property WithError As System.Drawing.Bitmap
            Get
                Return System.Drawing.SystemIcons.Error.ToBitmap()
            End Get
        End Property
    End Module
End Namespace
