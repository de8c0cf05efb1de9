' Plain holder for a window's title, class name and two handles.
#Region "Imports"


#End Region

Public Class ApiWindow

#Region "Public Fields"

	Public MainWindowTitle As String = ""
	Public ClassName As String = ""
	Public hWnd As Int32
	Public childhWnd As Int32

#End Region

End Class
