Imports ValraNix.UI
Imports BaseClasses
Imports System

Namespace Global.ValraNix
Public Class [Global]
	Inherits BaseClasses.Global

	''' <summary>
	''' Holds the component container that InitializeComponent creates when the constructor runs.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	Public Sub New()
		InitializeComponent()
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub
End Class
End Namespace
