' Turns a push button into a toggle: pressing flips Pushed, and releasing either completes the
' press as a click or flips Pushed back. Every assignment to Pushed raises OnPushStateChanged,
' even when the value does not change.
Option Strict On

Imports System.ComponentModel

Namespace News.Windows.Forms
	Public Class nToggleButton

		'-- Pushed
		Public Event OnPushStateChanged As EventHandler

		'-- Methods

		Public Sub New(ByVal container As IContainer)
			container.Add(Me)
			InitializeComponent()
		End Sub

		Public Sub New()
			InitializeComponent()
		End Sub

		'-----------------------
		' Mouse Events - Begin
		Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
			' The base mouse-down is not called, so this flip is the only press behavior.
			Focus()
			Pushed = Not (Pushed)
		End Sub

		Protected Overrides Sub Picture_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			Focus()
			Pushed = Not (Pushed)
		End Sub

		Protected Overrides Sub Picture_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			' When CheckXY rejects the release point, the earlier flip is undone, so the toggle
			' state ends up as it was before the press.
			If (CheckXY(CType(sender, Control), e.X, e.Y) = True) Then
				OnButtonClick(New EventArgs())
			Else
				Pushed = Not (Pushed)
			End If
		End Sub

		Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
			If (CheckXY(Me, e.X, e.Y) = True) Then
				OnButtonClick(New EventArgs())
			Else
				Pushed = Not (Pushed)
			End If
		End Sub

		Public Overrides Property Pushed() As Boolean
			Get
				Return MyBase.Pushed
			End Get

			Set(ByVal Value As Boolean)
				MyBase.Pushed = Value
				RaiseEvent OnPushStateChanged(Me, EventArgs.Empty)
			End Set
		End Property

		'For compatibility
		Public ReadOnly Property isPushed() As Boolean
			Get
				Return Pushed
			End Get
		End Property

		Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
			MyBase.OnGotFocus(e)
			Invalidate()
		End Sub

		Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
			Invalidate()
		End Sub
	End Class
End Namespace
