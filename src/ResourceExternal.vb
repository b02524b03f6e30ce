' Localized strings are read for the current thread's UI culture through one shared
' ResourceManager, which the shared constructor builds once from this class's namespace plus a
' resource suffix.
Imports System.Resources
Imports System.Globalization
Imports System.Reflection
Imports System.Threading

Public Class ResourceExternal
	Shared _oRm As ResourceManager

	Shared Sub New()
		_oRm = New ResourceManager(GetType(ResourceExternal).Namespace + My.Resources.ResourceExternal_res_1002, GetType(ResourceExternal).Assembly)
	End Sub

	Friend Shared Function LoadResString(ByVal name As String) As String
		Return LoadResString(name, "")
	End Function

	Friend Shared Function LoadResString(ByVal name As String, ByVal defaultText As String) As String

		If name = "" Then
			Return defaultText
		End If
		Dim cultureInfo As CultureInfo
		Dim str As String
		cultureInfo = Thread.CurrentThread.CurrentUICulture

		str = _oRm.GetString(name, cultureInfo)


		' In Visual Basic, = treats Nothing as equal to "", so a key that GetString cannot find
		' also falls back to defaultText.
		If str = "" Then
			str = defaultText
		End If

		Return str
	End Function


	Friend Shared Function IsEn() As Boolean
		Dim sResult As String = LoadResString(My.Resources.ResourceExternal_res_1011)
		' Returns True unless the looked-up text, lowercased, starts with the second resource
		' string.
		Return Not sResult.ToLower.StartsWith(My.Resources.ResourceExternal_res_1007)
	End Function

	Friend Enum CESEnum_ResImage
		CHECKEDLOCK
		UNCHECKEDLOCK
	End Enum
End Class
