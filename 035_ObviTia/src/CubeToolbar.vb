' Wraps the inherited AppendToToolbar so that assigning a host toolbar also copies its button
' size, and names toolbar button indexes in CubeToolbarButtonIndex.
Imports System.ComponentModel
Imports VelveRel

Partial Public Class CubeToolbar

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Public Overloads Property AppendToToolbar() As System.Windows.Forms.ToolBar
		Get
			Return MyBase.AppendToToolbar
		End Get
		Set(ByVal NewValue As System.Windows.Forms.ToolBar)
			mtbAppendTo = NewValue
			' A Nothing toolbar is still stored, but ButtonSize keeps its current value.
			If Not NewValue Is Nothing Then
				Me.ButtonSize = NewValue.ButtonSize
			End If
		End Set
	End Property

	Public Enum CubeToolbarButtonIndex
		OpenCubeView = 0
		SendToExcel = 2
		SendToBelreLin = 3
	End Enum
End Class
