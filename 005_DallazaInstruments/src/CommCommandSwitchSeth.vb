' Sends ESC followed by "#P" and records whether the instrument answers ON or OFF. CommandState is
' False until a reply is validated.
Imports Dallaza.Communication
Public Class CommCommandSwitchSeth
		Inherits CommCommand

		Dim mCommandState As Boolean

		Public Sub New(CommPort As CommPort)
				MyBase.New(CommPort, "Switch SETH command mode", Chr(27) + "#P")
				ResponsePattern = "(?<state>(ON|OFF))\r\n"
		End Sub


		Protected Overrides Sub OnValidate(e As CommCommandValidateEventArgs)
				' The pattern already admits only upper-case ON or OFF, so the ToUpper call
				' changes nothing here.
				If e.Match.Groups("state").Value.ToUpper = "ON" Then
						mCommandState = True
				Else
						mCommandState = False
				End If

		End Sub

		Public ReadOnly Property CommandState() As Boolean

				Get
						Return mCommandState
				End Get

		End Property


End Class
