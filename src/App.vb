''' <summary>The running program's name, folder and build date.</summary>
Public Module App
    ''' <summary>
    ''' The name of the executing assembly's file without its extension, so it follows whatever the
    ''' built file is called.
    ''' </summary>
    Public ReadOnly Property EXEName As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetExecutingAssembly().Location)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            ' The folder of the executing assembly's file; InitGlobals puts the log and error
            ' files here.
            Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        End Get
    End Property

    Public ReadOnly Property UpdateDate As String
        Get
            ' Uses the file's last write time; "/" in the format becomes the current culture's
            ' date separator.
            Return IO.File.GetLastWriteTime(Reflection.Assembly.GetExecutingAssembly().Location).ToString("yyyy/MM/dd HH:mm")
        End Get
    End Property
End Module
