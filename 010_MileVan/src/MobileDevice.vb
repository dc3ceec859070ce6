Imports System.Management
Imports System.ServiceProcess

Imports Draderex.Utils

Imports OpenNETCF.Desktop.Communication

''' <summary>
''' Holds a RAPI connection to a mobile device and decides whether that device is usable.
''' IsDeviceAvailable runs three checks in order: the RAPI manager must be running, a device must be
''' present, and after connecting, the device registry must contain a given key. Only when all three
''' pass does it return True, with the connection left open in mRapi. Errors are shown through
''' GarreFenDlg.ShowError rather than thrown. Callers use the connection through Rapi, disconnect
''' when finished and dispose the instance, which disconnects and releases any remaining RAPI
''' object.
''' </summary>
Public Class MobileDevice : Implements IDisposable

    Private mRapi As RAPI
    Public Shared Token As Char = "&"c

    ''' <summary>
    ''' Returns Nothing when no RAPI object exists; otherwise the field is read again while holding
    ''' a lock on that object.
    ''' </summary>
    Public ReadOnly Property Rapi() As RAPI
        Get
            Dim r As RAPI = mRapi
            If r Is Nothing Then Return Nothing
            SyncLock r 'conduit has this
                Return mRapi
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Connect runs only after IsDevicePresent has created a fresh RAPI object. If the registry
    ''' check fails, the link is disconnected before False is returned, and an exception is shown
    ''' and then ends in the default False.
    ''' </summary>
    Public Function IsDeviceAvailable() As Boolean
        Try
            If IsRapiMgrRunning() Then
                If IsDevicePresent() Then
                    mRapi.Connect()
                    If CheckPortableRegistryEntry(mRapi) Then
                        Return True
                    Else
                        mRapi.Disconnect()
                    End If
                End If
            End If
            Return False

            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in IsDeviceAvailable.", ex)
            Finally
            End Try
    End Function

    Public Function Disconnect()
        Try
            mRapi.Disconnect()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Disconnect.", ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' First looks for a process whose Caption is RAPIMGR.EXE in the WMI Win32_process list. If
    ''' none is found or the query fails, the check falls through to the services.
    ''' </summary>
    Private Function IsRapiMgrRunning() As Boolean

        Dim blnReturn As Boolean = False
        Const strRapiMgr As String = "RAPIMGR.EXE"

        Try
            Dim search As ManagementObjectSearcher, objMO As ManagementObject, strCaption As String, objMOC As ManagementObjectCollection
            search = New ManagementObjectSearcher("SELECT * FROM Win32_process")

            If search Is Nothing Then Throw New Exception("IsRapiMgrRunning - search is nothing!")

            objMOC = search.Get
            Using objMOEnum As ManagementObjectCollection.ManagementObjectEnumerator = objMOC.GetEnumerator
                While objMOEnum.MoveNext
                    objMO = CType(objMOEnum.Current, ManagementObject)
                    strCaption = objMO.GetPropertyValue("Caption").ToUpper
                    If strCaption = strRapiMgr Then
                        Return True
                    End If
                End While
            End Using
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsRAPIRunning.", ex)
        Finally
        End Try

        Try
            'Check services
            Dim arrServiceControllers() As System.ServiceProcess.ServiceController
            arrServiceControllers = ServiceController.GetServices
            For Each sc As System.ServiceProcess.ServiceController In arrServiceControllers
                Const strRapiSvc As String = "RAPIMGR"
                Dim strServiceName As String = sc.ServiceName.ToUpper
                If strServiceName = strRapiSvc Then

                    If sc.Status = ServiceControllerStatus.Running Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsRAPIRunning.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Each call replaces mRapi with a new RAPI object. A DLL load failure sets it to Nothing and
    ''' returns False without showing anything; other constructor errors are wrapped, shown by the
    ''' outer handler and also give False.
    ''' </summary>
    Private Function IsDevicePresent() As Boolean
        Try
            Try
                mRapi = New RAPI()
            Catch ex As Exception
                mRapi = Nothing
                If ex.Message.StartsWith("Unable to load DLL") Then
                    Exit Function
                Else
                    Throw New Exception("An exception occurred in CheckForPortableFilesToUpload on New RAPI.", ex)
                End If
            End Try
            If mRapi.DevicePresent Then
                Return True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in IsDevicePresent.", ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Only the presence of this key under the device's current-user registry decides the result;
    ''' an absent key or an error returns False.
    ''' </summary>
    Private Function CheckPortableRegistryEntry(ByVal mrapi As RAPI) As Boolean
        Try
            Dim cerg As New CERegistry
            Dim cerk As CERegistryKey = CERegistry.CurrentUser.OpenSubKey("Software\ZalvaLin")
            If cerk IsNot Nothing Then
                Return True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CheckPortableRegistry.", ex)
        Finally
        End Try
    End Function


#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' An open connection is disconnected before the RAPI object is disposed. The flag is
            ' set even when disposing is False, so later calls do nothing.
            If disposing Then
                If mRapi IsNot Nothing Then
                    If mRapi.Connected Then
                        mRapi.Disconnect()
                    End If
                    mRapi.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
