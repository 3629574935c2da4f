Module modVersion

    ''' <summary>
    ''' The add-in's version, shown in error reports.
    ''' </summary>
    Friend ReadOnly Property VersionString As String
        Get
            Return GetType(modVersion).Assembly.GetName().Version.ToString()
        End Get
    End Property

End Module
