Option Explicit On
Option Strict On

Namespace Logger
	Public Class Errors
		Friend Shared ErrorMessage As String = "Ошибка! "

		Friend Shared DataErrors As String = "Ошибка в данных! "

		<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
		Public Sub New()
			MyBase.New()
		End Sub

	End Class

	Public Class ErrorsEn
		Friend Shared Errors As String = "Error! "

		Friend Shared DataErrors As String = "Error in data! "

		<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
		Public Sub New()
			MyBase.New()
		End Sub

	End Class

	Public Class Strings
		Public btnCopy As String = "Скопировать"

		Public btnStackTrace As String = "Показать детали"

		Public ErrorDetails As String = "данные в момент ошибки"

		Public ErrorIn As String = "Ошибка в "

		Public Errors As String = "Ошибка! "

		Public lblHowtTo As String = "Что делать."

		Public lblInformation As String = "Возникла ошибка, которую программа не смогла обработать."

		Public TTbtnCopy As String = "Скопировать содержимое в буфер обмена."

		Public TTbtnStackTrace As String = "Показать детали, стек ошибок."

		Public TTlblHowtTo As String = "Возможные варианты решения проблемы."

		Public TTlblInformation As String = "Возникла ошибка, которую программа не смогла обработать."

	End Class

	Public Class StringsEn
		Public btnCopy As String = "Copy to clipboard"

		Public btnStackTrace As String = "Show details"

		Public ErrorDetails As String = "The data at the moment of a mistake"

		Public ErrorIn As String = "Error in "

		Public Errors As String = "Error! "

		Public lblHowtTo As String = "What to do."

		Public lblInformation As String = "There was a mistake which the program could not process."

		Public TTbtnCopy As String = "Copy contents in the Clipboard."

		Public TTbtnStackTrace As String = "Show details, the stack of errors."

		Public TTlblHowtTo As String = "Possible variants of the decision of a problem."

		Public TTlblInformation As String = "There was a mistake which the program could not process."

		Public Shared TTError As String = "case of an error"

	End Class
End Namespace
