' Stand-in for System.Management, the WMI queries of Windows, which Mono's build of that library
' does not run (its ManagementObjectSearcher.Get throws NotImplementedException). Only the query
' the client makes is answered: "SELECT * FROM Win32_process" lists this machine's running
' processes, each with the properties Name and Caption, the program's file name as Windows gives
' it (the process name with ".exe"), and ProcessId. Other classes have no instances here. Mono
' takes this file in the programs' folder for every program there that names System.Management.

Namespace System.Management

    Public Class ManagementObjectSearcher

        Private ReadOnly m_Query As String

        Public Sub New(ByVal queryString As String)
            m_Query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New List(Of ManagementObject)
            If m_Query.Trim().ToUpperInvariant().EndsWith(" FROM WIN32_PROCESS") Then
                For Each running In Process.GetProcesses()
                    Try
                        Dim name = running.ProcessName & ".exe"
                        found.Add(New ManagementObject(New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                            {"Name", name}, {"Caption", name}, {"ProcessId", CUInt(running.Id)}}))
                    Catch ex As InvalidOperationException
                        ' The process ended while the list was read.
                    End Try
                Next
            End If
            Return New ManagementObjectCollection(found)
        End Function

    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly m_Objects As List(Of ManagementObject)

        Friend Sub New(ByVal objects As List(Of ManagementObject))
            m_Objects = objects
        End Sub

        Public Function GetEnumerator() As ManagementObjectEnumerator
            Return New ManagementObjectEnumerator(m_Objects)
        End Function

        Private Function GetEnumeratorOfObjects() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Class ManagementObjectEnumerator
            Implements IEnumerator, IDisposable

            Private ReadOnly m_Objects As List(Of ManagementObject)
            Private m_Index As Integer = -1

            Friend Sub New(ByVal objects As List(Of ManagementObject))
                m_Objects = objects
            End Sub

            Public ReadOnly Property Current As ManagementObject
                Get
                    Return m_Objects(m_Index)
                End Get
            End Property

            Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
                Get
                    Return Current
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                m_Index += 1
                Return m_Index < m_Objects.Count
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                m_Index = -1
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
            End Sub

        End Class

    End Class

    Public Enum TextFormat
        Mof = 0
    End Enum

    Public Class ManagementObject

        Private ReadOnly m_Properties As Dictionary(Of String, Object)

        Friend Sub New(ByVal properties As Dictionary(Of String, Object))
            m_Properties = properties
        End Sub

        ''' <summary>The object as MOF text: "instance of Win32_Process" and its properties.</summary>
        Public Function GetText(ByVal format As TextFormat) As String
            Return "instance of Win32_Process" & vbLf & "{" & vbLf &
                String.Concat(m_Properties.Select(Function(p) vbTab & p.Key & " = " & If(TypeOf p.Value Is String, """" & CStr(p.Value) & """", CStr(p.Value)) & ";" & vbLf)) & "};"
        End Function

        ''' <summary>The property's value, or Nothing for a property the object does not have.</summary>
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return GetPropertyValue(propertyName)
            End Get
        End Property

        ''' <summary>Runs a method of the object: Win32_Process's Terminate ends the process (0: done).</summary>
        Public Function InvokeMethod(ByVal methodName As String, ByVal args As Object()) As Object
            If methodName <> "Terminate" Then Throw New NotSupportedException("Win32_Process has no method " & methodName & " here.")
            Process.GetProcessById(CInt(GetPropertyValue("ProcessId"))).Kill()
            Return 0UI
        End Function

        Public Function GetPropertyValue(ByVal propertyName As String) As Object
            Dim value As Object = Nothing
            m_Properties.TryGetValue(propertyName, value)
            Return value
        End Function

    End Class

End Namespace
