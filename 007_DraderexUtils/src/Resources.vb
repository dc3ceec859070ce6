' Loads every manifest resource of an assembly file as an icon. Each one is added to a WinForms
' ImageList and recorded in an IconCollection under its position and a short name cut from the
' resource name. The collection's two default properties find an icon by that index or name.
' Dispose releases each recorded Icon and drops the collection, and the mDisposed flag ensures
' this happens once.
Option Strict Off
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class Resources
    Implements IDisposable

    ''' <summary>
    ''' Links an icon to the index and short name used for lookups in IconCollection.
    ''' </summary>
    Public Class IconInfo

        Public Sub New(ByVal iconIndex As Integer, ByVal iconName As String, ByVal iconImage As Icon)
            Me.mIconIndex = iconIndex
            Me.mIconName = iconName
            Me.mIconImage = iconImage
        End Sub

        Private mIconIndex As Integer
        Public Property IconIndex() As Integer
            Get
                Return mIconIndex
            End Get
            Set(ByVal Value As Integer)
                mIconIndex = Value
            End Set
        End Property

        Private mIconName As String
        Public Property IconName() As String
            Get
                Return mIconName
            End Get
            Set(ByVal Value As String)
                mIconName = Value
            End Set
        End Property

        Private mIconImage As Icon
        Public Property IconImage() As Icon
            Get
                Return mIconImage
            End Get
            Set(ByVal Value As Icon)
                mIconImage = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Both lookups scan the list in order, so with duplicate keys the first match wins, and no
    ''' match returns Nothing.
    ''' </summary>
    Public Class IconCollection
        Inherits CollectionBase

        Public Sub Add(ByVal value As IconInfo)
            Me.InnerList.Add(value)
        End Sub

        ''' <summary>
        ''' Matches the stored IconIndex value, not the position in the inner list.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iconIndex As Integer) As IconInfo
            Get
                For Each iInfo As IconInfo In Me.InnerList
                    If iInfo.IconIndex = iconIndex Then
                        Return iInfo
                    End If
                Next
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iconName As String) As IconInfo
            Get
                For Each iInfo As IconInfo In Me.InnerList
                    If iInfo.IconName = iconName Then
                        Return iInfo
                    End If
                Next
            End Get
        End Property
    End Class

    Private mIcons As IconCollection
    Public ReadOnly Property Icons() As IconCollection
        Get
            Return Me.mIcons
        End Get
    End Property

    Public Sub New()
        Me.mIcons = New IconCollection()
    End Sub

    ''' <summary>
    ''' Every manifest resource must be an icon. A resource that New Icon cannot read throws, ends
    ''' the loop and is reported, while the icons already added remain. IconIndex is the resource's
    ''' position in the name array, so it equals the ImageList index only when imgList starts empty.
    ''' </summary>
    Public Sub LoadImageListIcons(ByVal imgList As ImageList, ByVal assemblyFileName As String)
        Dim dllIcon As Icon
        Try
            'setup
            Dim iAssembly As Assembly = Assembly.LoadFile(assemblyFileName)
            Dim manifestResources As String() = iAssembly.GetManifestResourceNames()

            'get each icon resource
            For iCount As Integer = 0 To manifestResources.Length - 1
                Dim iconStream As Stream = iAssembly.GetManifestResourceStream(manifestResources(iCount))
                dllIcon = New Icon(iconStream)
                imgList.Images.Add(dllIcon)
                mIcons.Add(New IconInfo(iCount, CleanIconName(manifestResources(iCount)), dllIcon))
            Next
        Catch oErr As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Resources.LoadimageListIcons", oErr)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the text between the first and second dots. For example, "Icons.Open.ico" becomes
    ''' "Open" and "Ns.Folder.Open.ico" becomes "Folder". A name with fewer than two dots gives
    ''' IndexOf = -1, and Substring then throws.
    ''' </summary>
    Private Function CleanIconName(ByVal iconName As String) As String
        Dim dotIndex As Integer = iconName.IndexOf(".")
        Dim tempName As String = iconName.Substring(dotIndex + 1)
        dotIndex = tempName.IndexOf(".")
        tempName = tempName.Substring(0, dotIndex)
        Return tempName
    End Function

    ''' <summary>
    ''' Set after the first cleanup, so later Dispose calls do nothing.
    ''' </summary>
    Private mDisposed As Boolean
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            If Not mDisposed Then
                If Me.Icons IsNot Nothing Then
                    'dispose of icon images
                    For Each iInfo As IconInfo In mIcons
                        If iInfo.IconImage IsNot Nothing Then
                            iInfo.IconImage.Dispose()
                            iInfo.IconImage = Nothing
                        End If
                    Next
                    ' The images are disposed and cleared first, so no IconInfo keeps a disposed
                    ' Icon reachable through the collection.
                    mIcons.Clear()
                    mIcons = Nothing
                End If
                mDisposed = True

                System.GC.SuppressFinalize(Me)
            End If
        Catch oEx As Exception
            ' Cleanup errors are shown to the user rather than thrown to the caller.
            XtraMessageBox.Show("An error occurred in Resources:Dispose. Please save a copy of this error message and notify DRADEREX." + vbCrLf + oEx.Message + vbCrLf + oEx.StackTrace, _
                        "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

End Class
