Namespace My.Resources

    ''' <summary>
    ''' The project's resources, embedded from the Resources folder under their file names.
    ''' </summary>
    <HideModuleName()> _
    Friend Module Resources

        ''' <summary>
        ''' The name must match the manifest name exactly; an unknown name yields Nothing, and both
        ''' readers below then fail.
        ''' </summary>
        Private Function GetStream(ByVal vName As String) As IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream(vName)
        End Function

        Friend ReadOnly Property Error_English As String
            Get
                ' Each read opens a new stream, and disposing the reader closes it.
                Using reader As New IO.StreamReader(GetStream("Error_English.xml"))
                    Return reader.ReadToEnd()
                End Using
            End Get
        End Property

        Friend ReadOnly Property errorreporting As Bitmap
            Get
                ' Each call returns a new Bitmap that the caller owns.
                Return New Bitmap(GetStream("errorreporting.png"))
            End Get
        End Property

    End Module

End Namespace
