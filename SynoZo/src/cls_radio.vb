' Data holder for one web radio: number, name, URL, category, logo and bitrate.
Imports DomotixTools

Public Class cls_radio
	Public name As String
	Public num As Integer
	Public url As String
	Public category As String
	Public image As Drawing.Image
	Public bitrate As String
	Public Enum enum_radio_type
		asx = 0
		shoutcast
		other
	End Enum
End Class
