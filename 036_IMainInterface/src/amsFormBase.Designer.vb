Imports System.ComponentModel
Imports SoltaVel
Imports TelvaRen
Imports DevExpress.XtraEditors

Partial Class draderexFormBase
    Inherits TelvaRenMDIChildForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If mDisposed Then
                Exit Sub
            End If
            If System.ComponentModel.LicenseManager.UsageMode = LicenseUsageMode.Runtime Then
                If disposing Then
                    If Not Me.mPanelCtl Is Nothing Then
                        Me.mPanelCtl.Dispose()
                        Me.mPanelCtl = Nothing
                    End If
                    If Not components Is Nothing Then
                        components.Dispose()
                    End If
                    If Not Me.ArrLabels Is Nothing Then
                        Me.ArrLabels.Clear()
                    End If
                    If Not Me.mLines Is Nothing Then
                        Me.mLines.Clear()
                    End If
                    If Not Me.mFormToolTip Is Nothing Then
                        Me.mFormToolTip.Dispose()
                        Me.mFormToolTip = Nothing
                    End If
                    If Not Me.mCrntActiveControl Is Nothing Then
                        ' Get rid of the pointer to the current active control.
                        RemoveHandler Me.mCrntActiveControl.ProcessControl, New iDraderexBufferControl.ProcessControlEventHandler(AddressOf ProcessBufferControl)
                        Me.mCrntActiveControl = Nothing
                    End If
                    ' Flag that the object has been disposed.
                    mDisposed = True
                End If
            End If
            ' Dispose base class.
            MyBase.Dispose(disposing)
        Catch ex As Exception
            XtraMessageBox.Show("An error occurred in AmsFormBase:Dispose. Please save a copy of this error message and notify AMS." _
            & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "GarreFen!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(draderexFormBase))
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 16)
        Me.ClientSize = New System.Drawing.Size(688, 496)
        Me.Font = New System.Drawing.Font("AMS01", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "amsFormBase"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "amsFormBase"
    End Sub
End Class
