' Converts a text file into the radio database XML, reading lines in groups of three: name, URL,
' then an ignored line.
Imports System.IO
Public Class cls_tvfp_import
	Public Shared Sub import()
    	Dim t_path As String = "c:\Radios2.txt"
		Using sr As New StreamReader(t_path)
		Dim line As String
		Dim ds As New xsd_tvfreeplayer
		Dim t_row As xsd_tvfreeplayer.tbl_radioRow
		line = sr.ReadLine
		Dim ind As Integer = 1
		Do While IsNothing(line) = False
			Select Case ind Mod 3
				Case 1
					t_row = ds.tbl_radio.Newtbl_radioRow
					t_row.rad_name = line
				Case 2
					t_row.rad_url = line
					ds.tbl_radio.Rows.Add(t_row)
			End Select
			line = sr.ReadLine
			ind = ind + 1
		Loop

    	ds.WriteXml("c:\radio_db.xml")

    	sr.Close()
		End Using
	End Sub

End Class
