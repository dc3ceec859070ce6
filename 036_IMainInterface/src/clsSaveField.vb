' Describes fields to be saved, each with a name, length, data type, initial value and current
' text, and keeps them in a collection keyed by field name. Create builds a field from its parts
' and adds it, while Add and Remove use the field's FieldName as the key, so renaming a field
' after adding it leaves it stored under the old name. Errors from the dictionary, such as a
' duplicate or Nothing key, are shown through GarreFenDlg.ShowError instead of propagating.
Imports SoltaVel.Main
Imports Draderex.Utils

Public Class clsSaveField
    Private mFieldName As String
    Private mFieldLength As Integer
    ''' <summary>
    ''' Create never sets Text, so it stays Nothing until a caller assigns it.
    ''' </summary>
    Private mText As String
    Private mDataType As draderexDataTypes
    Private mInitialValue As String

    Public Property FieldName() As String
        Get
            Return mFieldName
        End Get
        Set(ByVal value As String)
            mFieldName = value
        End Set
    End Property

    Public Property FieldLength() As Integer
        Get
            Return mFieldLength
        End Get
        Set(ByVal value As Integer)
            mFieldLength = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
        End Set
    End Property

    Public Property DataType() As draderexDataTypes
        Get
            Return mDataType
        End Get
        Set(ByVal value As draderexDataTypes)
            mDataType = value
        End Set
    End Property

    Public Property InitialValue() As String
        Get
            Return mInitialValue
        End Get
        Set(ByVal value As String)
            mInitialValue = value
        End Set
    End Property
End Class

Public Class SaveFields
    Inherits System.Collections.DictionaryBase

    ''' <summary>
    ''' Get on a missing key returns Nothing; Set stores under the given key whatever the field's
    ''' FieldName is, and has no error handling.
    ''' </summary>
    Default Public Property Item(ByVal key As String) As clsSaveField
        Get
            Return CType(Dictionary.Item(key), clsSaveField)
        End Get
        Set(ByVal Value As clsSaveField)
            Dictionary.Item(key) = Value
        End Set
    End Property

    ''' <summary>
    ''' Add handles its own errors, so a duplicate name still returns the new object, which is then
    ''' not the one held in the collection.
    ''' </summary>
    Public Function Create(ByVal fldName As String, ByVal fldLength As Integer, ByVal dataType As draderexDataTypes, ByVal initValue As String) As clsSaveField
        Try
            Dim saveField As New clsSaveField
            With saveField
                .FieldName = fldName
                .FieldLength = fldLength
                .DataType = dataType
                .InitialValue = initValue
            End With
            Add(saveField)
            Return saveField
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in iMainInterface.SaveFields.Create", ex)
        End Try
        Return Nothing
    End Function

    Public Sub Add(ByVal saveField As clsSaveField)
        Try
            Dictionary.Add(saveField.FieldName, saveField)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in iMainInterface.SaveFields.Add", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removal is by the field's current FieldName; a name not in the collection leaves it
    ''' unchanged.
    ''' </summary>
    Public Sub Remove(ByVal savefield As clsSaveField)
        Try
            Dictionary.Remove(savefield.FieldName)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in iMainInterface.SaveFields.Remove", ex)
        End Try
    End Sub

End Class
