' Keeps cEnvironment objects in an untyped inner list with lookup by scheme name; Create appends,
' Remove drops a matching entry, and DefaultSchemeName is only stored, never consulted by the
' lookup.
Option Strict On

Imports System.Collections.Generic

Public Class Environments : Inherits CollectionBase

    Private mDefaultSchemeName As String

    ' Accessors
    Public Property DefaultSchemeName() As String
        Get
            Return mDefaultSchemeName
        End Get
        Set(ByVal Value As String)
            mDefaultSchemeName = Value
        End Set
    End Property

    Public Sub Create(ByVal Env As cEnvironment)

        MyBase.InnerList.Add(Env)

    End Sub

    Public Sub Remove(ByVal Env As cEnvironment)

        MyBase.InnerList.Remove(Env)

    End Sub

    Default Public ReadOnly Property Item(ByVal SchemeName As String) As cEnvironment
        Get

            Dim Env As cEnvironment

            For Each Env In MyBase.InnerList
                ' Linear scan in insertion order; Create does not block duplicates, so the first
                ' added match wins, and an unknown name yields Nothing.
                If Env.SchemeName = SchemeName Then
                    Return Env
                End If
            Next

            Return Nothing

        End Get
    End Property


End Class
