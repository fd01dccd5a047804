Namespace My.Resources

    ''' <summary>
    ''' The program's resources: the tray icon, embedded from Resources\CyneDor.ico.
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property CyneDor() As System.Drawing.Icon
            Get
                Return New System.Drawing.Icon(GetType(Resources).Assembly.GetManifestResourceStream("CyneDor.ico"))
            End Get
        End Property
    End Module
End Namespace
