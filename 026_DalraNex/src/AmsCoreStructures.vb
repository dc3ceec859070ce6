' Typed collections and holders for one form's field controls and for the modules that own those
' forms. The field indexes look a control up by its number, screen position, tab order or
' upper-cased name, and each takes its key from the control passed to Add, so Remove finds an
' entry only while the control still has the key it was added with. AmsFormPropertyExtention
' builds one instance of each index in its constructor and empties and drops them in Dispose.
' AmsFormFileDllInfo owns an AmsFormInformations keyed by form name, and AmsMods keys those module
' holders by module name.
Imports System.Windows.Forms
Imports Draderex.Utils
Imports Draderex.Utils.FlexStructs
Imports System.Collections.Generic
Imports SoltaVel
Imports SoltaVel.Main
Imports IMainInterface

''' <summary>
''' Index of controls by draderexNumber. A second control with the same number is rejected with an
''' exception naming its number, name and keyable screens.
''' </summary>
<CLSCompliant(True)>
Public Class AmsFieldsByNumber
    Inherits DictionaryBase

    Public Sub Add(ByVal pField As iDraderexControl)
        Dim lprompt As String

        ' Contains is tested first so a duplicate gets this descriptive message instead of the
        ' generic ArgumentException the underlying Hashtable would raise.
        If Not Dictionary.Contains(pField.draderexNumber) Then
            'If key (number) is not present, add this field and its contained grids and fields
            Dictionary.Add(pField.draderexNumber, pField)
        Else    'key has already been added
            ' The message reads draderexKeyableScreens through iDraderexBufferControl, so the
            ' control passed in is expected to implement that interface as well.
            lprompt = "A field with the amsNumber of " & pField.draderexNumber & " and name of " & pField.draderexName & _
                        " and keyable screen(s) of " & CType(pField, iDraderexBufferControl).draderexKeyableScreens & _
                        " has already been added to the collection."
            Throw New Exception(lprompt)
        End If
    End Sub

    Public Sub Remove(ByVal pfield As iDraderexControl)
        ' Removal uses the control's current number; if the number changed after Add, the old
        ' entry stays. A number that is not present is ignored.
        Dictionary.Remove(pfield.draderexNumber)
    End Sub

    Default Public Property Item(ByVal pFieldNumber As Integer) As iDraderexControl
        Get
            ' An unknown number returns Nothing, because the Hashtable indexer yields Nothing for
            ' absent keys.
            Return CType(Dictionary(pFieldNumber), iDraderexControl)
        End Get
        Set(ByVal Value As iDraderexControl)
            ' The setter adds or replaces with no duplicate check, so it bypasses the exception
            ' that Add raises.
            Dictionary(pFieldNumber) = Value
        End Set
    End Property

End Class

''' <summary>
''' Also keyed by draderexNumber, but a duplicate Add is silently skipped, so the first control
''' added under a number is kept.
''' </summary>
<CLSCompliant(True)>
Public Class FormAmsFieldsDictionary
    Inherits DictionaryBase

    Public Sub Add(ByVal pField As iDraderexBufferControl)

        If Not Dictionary.Contains(pField.draderexNumber) Then
            'If key (number) is not present, add this field and its contained grids and fields
            Dictionary.Add(pField.draderexNumber, pField)
        End If
    End Sub

    Public Sub Remove(ByVal pfield As iDraderexBufferControl)
        Dictionary.Remove(pfield.draderexNumber)
    End Sub

    Default Public Property Item(ByVal pFieldNumber As Integer) As iDraderexBufferControl
        Get
            Return CType(Dictionary(pFieldNumber), iDraderexBufferControl)
        End Get
        Set(ByVal value As iDraderexBufferControl)
            Dictionary(pFieldNumber) = value
        End Set
    End Property

End Class

''' <summary>
''' Index of controls by draderexFieldPosition. Two controls that share a position cause Add to
''' throw.
''' </summary>
<CLSCompliant(True)>
Public Class AmsFieldsByPosition
    Inherits DictionaryBase

    Public Sub Add(ByVal pField As iDraderexBufferControl)
        Dim lErrMsg As String

        If Not Dictionary.Contains(pField.draderexFieldPosition) Then
            'If key (position) is not present, add this field and its contained grids and fields
            Dictionary.Add(pField.draderexFieldPosition, pField)
        Else   'key has already been added
            lErrMsg = "A field with the amsFieldPosition of " & pField.draderexFieldPosition & " has already been added to the collection."
            Throw New Exception(lErrMsg)
        End If
    End Sub

    Public Sub Remove(ByVal pField As iDraderexBufferControl)
        Dictionary.Remove(pField.draderexFieldPosition)
    End Sub

    Default Public Property Item(ByVal pFieldPos As Integer) As iDraderexBufferControl
        Get
            Return CType(Dictionary(pFieldPos), iDraderexBufferControl)
        End Get
        Set(ByVal Value As iDraderexBufferControl)
            Dictionary(pFieldPos) = Value
        End Set
    End Property

End Class

''' <summary>
''' Plain ArrayList with no key. Its order is simply the order in which callers insert controls.
''' </summary>
<CLSCompliant(True)>
Public Class AmsFieldsByTabIndex
    Inherits ArrayList

    Public Sub New()
    End Sub

End Class

''' <summary>
''' Keyed by upper-cased draderexName, so add, remove and lookup are case-insensitive; for example
''' "custName" and "CUSTNAME" count as the same key and the second Add throws.
''' </summary>
<CLSCompliant(True)>
Public Class AmsBufferControlsByAmsName
    Inherits DictionaryBase

    Public Sub Add(ByVal pField As iDraderexBufferControl)
        Dim lErrMsg As String

        ' The Nothing test comes first in the OrElse so ToUpper is never called on Nothing. A
        ' missing name enters this branch only to be rejected just below.
        If CType(pField, iDraderexControl).draderexName Is Nothing OrElse Not Dictionary.Contains(CType(pField, iDraderexControl).draderexName.ToUpper) Then
            'If key (name) is not present, add this field
            If CType(pField, iDraderexControl).draderexName Is Nothing Then
                ' DirectCast to Control means every field added here must be a Windows Forms
                ' control; its own Name identifies it in the message.
                lErrMsg = "The control '" & DirectCast(pField, Control).Name & "' is missing its amsName property. Assign a name to the amsName property!"
                Throw New Exception(lErrMsg)
            End If

            Dictionary.Add(CType(pField, iDraderexControl).draderexName.ToUpper, pField)
        Else    'key has already been added
            lErrMsg = "The control '" & DirectCast(pField, Control).Name & "' with amsName '" & _
                CType(pField, iDraderexControl).draderexName & "' has already been added to the collection."
            Throw New Exception(lErrMsg)
        End If
    End Sub

    Public Sub Remove(ByVal pfield As iDraderexBufferControl)
        ' The name must not be Nothing here, because ToUpper is called on it directly.
        Dictionary.Remove(pfield.draderexName.ToUpper)
    End Sub

    Default Public Property Item(ByVal pFieldName As String) As iDraderexBufferControl
        Get
            ' The lookup key is upper-cased, so Item("abc") finds the entry added as "ABC". A
            ' Nothing key throws.
            Return CType(Dictionary(pFieldName.ToUpper), iDraderexBufferControl)
        End Get
        Set(ByVal Value As iDraderexBufferControl)
            Dictionary(pFieldName.ToUpper) = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one module's name, its clsModBase form file and the dictionary of its forms' property
''' extensions.
''' </summary>
<CLSCompliant(True)>
Public Class AmsFormFileDllInfo
    Implements IDisposable

    Private mModName As String
    Private mFormFile As clsModBase
    Private mAmsFormInformation As AmsFormInformations

    Public Property ModName() As String
        Get
            Return mModName
        End Get
        Set(ByVal Value As String)
            mModName = Value
        End Set
    End Property

    Public Property FormFile() As clsModBase
        Get
            Return mFormFile
        End Get
        Set(ByVal Value As clsModBase)
            mFormFile = Value
        End Set
    End Property

    Public Property AmsFormInformation() As AmsFormInformations
        Get
            Return mAmsFormInformation
        End Get
        Set(ByVal Value As AmsFormInformations)
            mAmsFormInformation = Value
        End Set
    End Property

    Public Sub New(ByVal ModName As String, ByVal FormFile As clsModBase)
        Me.mModName = ModName

        Me.mFormFile = FormFile
        ' Starts with an empty AmsFormInformations, so callers can Add to it straight after
        ' construction.
        mAmsFormInformation = New AmsFormInformations
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        'This routine has been implemented to release the resources contained by the dictionary.
        Static disposedValue As Boolean = False        ' To detect redundant calls

        Try
            ' disposedValue is a Static local in an instance method, so VB keeps one copy per
            ' object; a second Dispose on the same object does nothing.
            If Not disposedValue Then
                ' Clear only drops the references to the AmsFormPropertyExtention entries; their
                ' own Dispose is not called from here.
                If Not mAmsFormInformation Is Nothing Then mAmsFormInformation.Clear()

                If Not mFormFile Is Nothing Then
                    mFormFile.Dispose()
                    mFormFile = Nothing
                End If

                GC.SuppressFinalize(Me)
                ' Set only after both steps succeed, so if one throws, a later Dispose call tries
                ' the whole cleanup again.
                disposedValue = True
            End If
        Catch e As Exception
            ' Cleanup errors are shown to the user with message and stack trace and are not
            ' rethrown, so Dispose does not pass exceptions to its caller.
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in AmsMod:Dispose. Please save a copy of this error message and notify AMS." & vbCrLf & _
                                              e.Message & vbCrLf & e.StackTrace, "GarreFen!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class

''' <summary>
''' Module holders keyed by module name, with case-sensitive keys. Add and Create both throw if the
''' name is already present.
''' </summary>
<CLSCompliant(True)>
Public Class AmsMods
    Inherits DictionaryBase

    Public Sub Add(ByVal Key As String, ByVal value As AmsFormFileDllInfo)
        Dictionary.Add(Key, value)
    End Sub

    ''' <summary>
    ''' Builds the holder and registers it in one step, keyed by the same string stored in its
    ''' ModName.
    ''' </summary>
    Public Function Create(ByVal modName As String, ByVal FormFile As clsModBase) As AmsFormFileDllInfo
        Dim lnewValue As New AmsFormFileDllInfo(modName, FormFile)

        Dictionary.Add(modName, lnewValue)
        Return lnewValue
    End Function

    Default Public Overloads Property Item(ByVal key As String) As AmsFormFileDllInfo
        Get
            Return CType(Dictionary(key), AmsFormFileDllInfo)
        End Get
        Set(ByVal Value As AmsFormFileDllInfo)
            Dictionary(key) = Value
        End Set
    End Property

    Public Overloads Sub Remove(ByVal Key As String)
        Dictionary.Remove(Key)
    End Sub

End Class

''' <summary>
''' Per-form state: the form itself, all its field indexes, its non-keyable literals, field rules,
''' grids and screen bookkeeping. Everything it owns is created in New and released in Dispose.
''' </summary>
<CLSCompliant(True)>
Public Class AmsFormPropertyExtention
    Implements IDisposable

    Public tokens() As String, numTokens As Integer
    Public bChangeForeAndBackColors As Boolean = True
    Public mFieldRules As New FieldRules


    Public Property BuffCtlsLefts As iDraderexBufferControl()
    Public Property BuffCtlsTops As iDraderexBufferControl()
    Public Property Grids As Hashtable
    
    Private mForm As draderexFormBase
    Public Property Form() As draderexFormBase
        Get
            Return mForm
        End Get
        Set(ByVal value As draderexFormBase)
            ' The form is registered with the focused-control tracker only when
            ' cUtils.mShowFocusedControls is on and the tracker was created in New.
            mForm = value

            If mForm IsNot Nothing AndAlso cUtils.mShowFocusedControls Then
                If Not mFocusedControls Is Nothing Then
                    mFocusedControls.AddControl(mForm)
                End If
            End If
        End Set
    End Property

    Public Sub New()
        Dim lprompt As String

        ' ScreenName starts as an empty string rather than Nothing.
        Me.ScreenName = ""

        ' Constructor errors are reported through GarreFenDlg.ShowError and not rethrown, so the
        ' object can come back with some indexes still Nothing; Dispose checks each index before
        ' clearing it.
        Try
            NonKeyableFields = New AmsLiterals
            FieldsAndGridsByAmsFieldNumber = New AmsFieldsByNumber
            FieldAndGridsByPosition = New AmsFieldsByPosition
            FieldsAndGridsByTabIndex = New AmsFieldsByTabIndex
            FieldsAndGridColsByAmsName = New AmsBufferControlsByAmsName
            FieldsAndGridColsDictionary = New FormAmsFieldsDictionary
            Grids = New Hashtable
            ' The tracker exists only if the flag was on at construction time. The Form setter,
            ' Dispose and the FocusedControls property all have to cope with it being Nothing.
            If cUtils.mShowFocusedControls Then mFocusedControls = New FocusedControls
        Catch e As Exception
            lprompt = "An error occurred in AmsScrnProj.AmsForm.New"
            GarreFenDlg.ShowError(lprompt, e)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        'This routine has been implemented to release the resources contained by the dictionary.
        Dim lAmsLiteral As AmsLiteral
        ' One copy per object, as in AmsFormFileDllInfo, so repeat calls on the same form
        ' extension are skipped.
        Static disposedValue As Boolean = False        ' To detect redundant calls
        Dim FieldsEnumerator As IDictionaryEnumerator
        Dim Item As DictionaryEntry
        Try
            If Not disposedValue Then

                ' Each index is emptied and then released. The order among them does not matter,
                ' because none of them refers to another.
                If Not FieldAndGridsByPosition Is Nothing Then
                    FieldAndGridsByPosition.Clear()
                    FieldAndGridsByPosition = Nothing
                End If

                If Not FieldsAndGridsByAmsFieldNumber Is Nothing Then
                    FieldsAndGridsByAmsFieldNumber.Clear()
                    FieldsAndGridsByAmsFieldNumber = Nothing
                End If

                If Not FieldsAndGridsByTabIndex Is Nothing Then
                    FieldsAndGridsByTabIndex.Clear()
                    FieldsAndGridsByTabIndex = Nothing
                End If

                If Not FieldsAndGridColsByAmsName Is Nothing Then
                    FieldsAndGridColsByAmsName.Clear()
                    FieldsAndGridColsByAmsName = Nothing
                End If

                If Not FieldsAndGridColsDictionary Is Nothing Then
                    FieldsAndGridColsDictionary.Clear()
                    FieldsAndGridColsDictionary = Nothing
                End If

                'FOR THE NON-KEY FIELDS

                FieldsEnumerator = NonKeyableFields.GetEnumerator
                ' Each literal's label is disposed before the collection is cleared, since Clear
                ' alone would only drop the references and leave the labels undisposed.
                While FieldsEnumerator.MoveNext()
                    Item = CType(FieldsEnumerator.Current, DictionaryEntry)
                    lAmsLiteral = CType(Item.Value, AmsLiteral)
                    lAmsLiteral.NonKeyableField.Dispose()
                    lAmsLiteral = Nothing
                End While

                ' End of FOR THE NON-KEY FIELDS

                If Not NonKeyableFields Is Nothing Then
                    NonKeyableFields.Clear()
                    NonKeyableFields = Nothing
                End If

                If Not tokens Is Nothing Then
                    Array.Clear(tokens, 0, tokens.Length - 1)
                    tokens = Nothing
                End If

                If Not mFieldRules Is Nothing Then
                    mFieldRules.Clear()
                    mFieldRules = Nothing
                End If

                If Not Grids Is Nothing Then
                    Grids.Clear()
                    Grids = Nothing
                End If

                If Not mFocusedControls Is Nothing Then
                    ' The tracker is emptied but kept, unlike the other members, so
                    ' FocusedControls still returns the same object after Dispose.
                    mFocusedControls.Clear()
                End If

                ' Set last: if any step above throws, the next Dispose starts again, and members
                ' already set to Nothing are skipped by their checks.
                disposedValue = True
            End If
        Catch e As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in AmsForm:Dispose. Please save a copy of this error message and notify AMS." & vbCrLf & _
                                              e.Message & vbCrLf & e.StackTrace, "GarreFen!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Property LastFieldIdx As Integer
    Public Property NonKeyableFields As AmsLiterals
    Public Property ScreenName As String
    Public Property ParentScreen As String
    Public Property FirstAttributeIdx As Integer
    Public Property LastAttributeIdx As Integer
    Public Property FirstKeyableField As Integer
    Public Property LastKeyableField As Integer
    Public Property FirstErrorField As iDraderexBufferControl
    Public Property FieldsAndGridsByAmsFieldNumber As AmsFieldsByNumber
    Public Property FieldAndGridsByPosition As AmsFieldsByPosition
    Public Property FieldsAndGridsByTabIndex As AmsFieldsByTabIndex
    Public Property FieldsAndGridColsByAmsName As AmsBufferControlsByAmsName
    Public Property FieldsAndGridColsDictionary As FormAmsFieldsDictionary
    Public Property ScreenProcessed As Boolean
    Public Property ScreenIsLocked As Boolean
    Public Property FormFileName As String
    Private mFocusedControls As FocusedControls
    ''' <summary>
    ''' Returns Nothing when focused-control tracking was off at construction.
    ''' </summary>
    <CLSCompliant(False)>
    Public ReadOnly Property FocusedControls As FocusedControls
        Get
            Return mFocusedControls
        End Get
    End Property

End Class


''' <summary>
''' Field rules keyed by FieldNum. Create throws on a duplicate number, and the read-only indexer
''' returns Nothing for an unknown number.
''' </summary>
<CLSCompliant(True)>
Public Class FieldRules
    Inherits DictionaryBase

    <CLSCompliant(True)>
    Public Class FieldRule
        Public Property TokenIndex As Short
        Public Property FieldNum As Integer
        Public Property FieldType As draderexFieldTypes
        Public Property DataType As draderexDataTypes
    End Class

    ''' <summary>
    ''' Builds the rule and stores it in one step, so every rule that Create returns is already in
    ''' the collection under its FieldNum.
    ''' </summary>
    Public Function Create(ByVal FieldNum As Integer, ByVal TokenIndex As Short, _
                            ByVal FieldType As draderexFieldTypes, ByVal DataType As draderexDataTypes) As FieldRule
        Dim lItem As New FieldRule

        With lItem
            .FieldNum = FieldNum
            .TokenIndex = TokenIndex
            .FieldType = FieldType
            .DataType = DataType
        End With

        Dictionary.Add(lItem.FieldNum, lItem)
        Return lItem
    End Function


    Default Public ReadOnly Property Item(ByVal FieldNumber As Integer) As FieldRule
        Get
            Return CType(Dictionary.Item(FieldNumber), FieldRule)
        End Get
    End Property

End Class


''' <summary>
''' Form extensions keyed by upper-cased Form.Name in Add and Remove, but the indexer uses the key
''' as given. Item("MAINFORM") finds a form named "MainForm", while Item("MainForm") returns
''' Nothing.
''' </summary>
<CLSCompliant(True)>
Public Class AmsFormInformations
    Inherits DictionaryBase

    Public Sub Add(ByVal theFormPropertyExtention As AmsFormPropertyExtention)
        ' Form must be set before Add, because its Name supplies the key.
        Dictionary.Add(theFormPropertyExtention.Form.Name.ToUpper, theFormPropertyExtention)
    End Sub


    Public Sub Remove(ByVal theFormPropertyExtention As AmsFormPropertyExtention)
        Dictionary.Remove(theFormPropertyExtention.Form.Name.ToUpper)
    End Sub

    Default Public Property Item(ByVal key As String) As AmsFormPropertyExtention
        Get
            Return CType(Dictionary.Item(key), AmsFormPropertyExtention)
        End Get
        Set(ByVal Value As AmsFormPropertyExtention)
            Dictionary(key) = Value
        End Set
    End Property

End Class


''' <summary>
''' A label for a non-keyable field, with a blink flag and an index.
''' AmsFormPropertyExtention.Dispose disposes NonKeyableField for each entry in its
''' NonKeyableFields.
''' </summary>
<CLSCompliant(True)>
Public Class AmsLiteral

    Public Property NonKeyableField As draderexLabel
    Public Property Blink As Boolean
    Public Property Index As Integer

End Class
