Namespace Aspose.Obfuscator
''' <summary>
''' Attribute carrying a single string; the constructor and property a share one field.
''' </summary>
Public Class Watermark 
	Inherits Attribute
	Private appName As String
	Public Sub New(ByVal a As String)
		appName = a
	End Sub
	''' <summary>
	''' Overridable, so subclasses may change how that string is read or stored.
	''' </summary>
	Public Overridable Property a() As String
		Get
			Return appName
		End Get
		Set(ByVal value As String)
			appName = value
		End Set
	End Property
End Class
End Namespace
