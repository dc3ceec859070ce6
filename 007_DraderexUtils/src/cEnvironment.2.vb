' Holds a list of cEnvironment objects that callers look up by scheme name, along with a default
' scheme name that the list only stores. It also defines the exception raised when the environment
' settings XML file cannot be loaded.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class Environments
    Inherits CollectionBase

    Private mDefaultSchemeName As String

    Property DefaultSchemeName() As String
        Get
            DefaultSchemeName = mDefaultSchemeName
        End Get
        Set(ByVal Value As String)
            mDefaultSchemeName = Value
        End Set
    End Property

    Public Sub Create(ByVal Env As cEnvironment)
        Me.InnerList.Add(Env)
    End Sub

    ''' <summary>
    ''' The InnerList uses Equals to find the first matching entry and removes it. If Env is not in
    ''' the list, nothing happens.
    ''' </summary>
    Public Sub Remove(ByVal Env As cEnvironment)
        Me.InnerList.Remove(Env)
    End Sub

    ''' <summary>
    ''' The lookup scans the list in insertion order and returns the first entry whose SchemeName
    ''' matches. It returns Nothing when no entry matches, so callers must check for Nothing. Create
    ''' does not stop duplicate names, so a later duplicate can never be found here.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal SchemeName As String) As cEnvironment
        Get
            Dim l As cEnvironment

            For Each l In MyBase.InnerList
                If l.SchemeName = SchemeName Then Return l
            Next

            Return Nothing

        End Get
    End Property


End Class

Public Class EnvironmentExceptions

    Public Class LoadXMLFileFailed
        Inherits ApplicationException

        Public Overrides ReadOnly Property Message() As String
            Get
                Return "Unable to Load the XML File containing the Environment Settings!"
            End Get
        End Property


    End Class

End Class
