#Region " AMS Exceptions "

#Region " Operating Exceptions "

''' <summary>
''' Represents when a CRLF is not found within the maximum record size.
''' </summary>
''' <remarks>Some file types are used via binary or text operations.
''' There must be a CRLF in the file.</remarks>
Friend Class CRLFException

    Inherits AgentCoreException

    ''' <summary>
    ''' strSource names the place that raised the error and is passed on to the base as is.
    ''' </summary>
    Public Sub New(ByVal strSource As String)

        MyBase.New("Failed to find a CRLF character sequence within the maximum record size for the specified file.", strSource)

    End Sub 'New

End Class 'CRLFException

''' <summary>
''' Represents when a Zip operation discovers a CRLF file option.
''' </summary>
''' <remarks>The only zip file type is Stream.</remarks>
Friend Class ZipCRLFException

    Inherits AgentCoreException

    Public Sub New(ByVal strSource As String)

        ' Zipping accepts only the Stream file type, so any CRLF option is refused with this
        ' error.
        MyBase.New("A CRLF file type option cannot be specified when zipping a file.  Use the Stream file type option.", strSource)

    End Sub 'New

End Class 'ZipCRLFException

''' <summary>
''' General exception related to zipping a file.
''' </summary>
Friend Class ZipException

    Inherits AgentCoreException

    ''' <summary>
    ''' The text is fixed; only strSource tells one zip failure from another.
    ''' </summary>
    Public Sub New(ByVal strSource As String)

        MyBase.New("Failed to zip file.", strSource)

    End Sub 'New

End Class 'ZipException

''' <summary>
''' General exception related to unzipping a file.
''' </summary>
Friend Class UnzipException

    Inherits AgentCoreException

    Public Sub New(ByVal strSource As String)

        MyBase.New("Failed to unzip file.", strSource)

    End Sub 'New

End Class 'UnzipException

''' <summary>
''' General exception related to printing a file.
''' </summary>
Friend Class PrinterException

    Inherits AgentCoreException

    ''' <summary>
    ''' Unlike the other errors here, the caller supplies the message text, so it can describe
    ''' the particular print failure.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal strSource As String)

        MyBase.New(strMessage, strSource)

    End Sub 'New

End Class 'PrinterException

#End Region 'Operating Exceptions

#End Region 'AMS Exceptions
