''' <summary>
''' Measures the pixel size of a string as TextRenderer would draw it, either in the font of an
''' attached control or in a font the caller passes. The Control property must first hold a live
''' control. Both Measure overloads check it and, when it is Nothing or disposed, fall through and
''' return an empty Size. Dispose only drops the reference, so every later call returns an empty
''' Size.
''' </summary>
Public Class DRADEREXStringMeasurement
    Implements IDisposable
    Private mControl As System.Windows.Forms.Control

    Public Property Control() As Windows.Forms.Control
        Get
            Return mControl
        End Get
        Set(ByVal Value As Windows.Forms.Control)
            mControl = Value
        End Set
    End Property

    Public Function Measure(ByVal strTextToMeasure As String) As Size
        Dim GraphicArea As Graphics

        Try
            'Only measure when mControl exists and is not disposed
            If Not mControl Is Nothing AndAlso Not mControl.IsDisposed Then
                ' A Graphics created from the control's window handle; the Finally block disposes
                ' it even when measuring throws.
                GraphicArea = Graphics.FromHwnd(mControl.Handle())
                Return TextRenderer.MeasureText(GraphicArea _
                                            , strTextToMeasure _
                                            , mControl.Font _
                                            , New Size(999999, 999999) _
                                            , TextFormatFlags.NoPadding _
                                            )
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not GraphicArea Is Nothing Then GraphicArea.Dispose()
        End Try
    End Function

    Public Function Measure(ByVal strTextToMeasure As String _
                          , ByVal Fnt As System.Drawing.Font _
                           ) As System.Drawing.Size
        Try
            'Only measure when mControl exists and is not disposed
            If Not mControl Is Nothing AndAlso Not mControl.IsDisposed Then
                ' Measures with the passed font and no device context, so the control only serves
                ' as the guard above.
                Return TextRenderer.MeasureText(strTextToMeasure, Fnt, New Size(999999, 999999), TextFormatFlags.NoPadding)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>Lets go of the measured control; Measure then returns an empty Size.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mControl = Nothing
    End Sub
End Class
