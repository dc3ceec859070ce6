''' <summary>
''' The notice Module1 shows while the Fujitsu COBOL runtime installer from Updates\ runs; Module1
''' closes it when the installer ends.
''' </summary>
Public Class CobolUpdateMsg

End Class
