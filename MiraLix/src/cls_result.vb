' Plain data holder for one video: title, page and thumbnail URLs, loaded image, rating, date text
' and duration text, all as public fields.
Imports DomotixTools.cls_tools
Imports DomotixTools.cls_plugin

Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection.Assembly
Imports System.Drawing.Image

Public Class cls_result


        'déclaration des variables 
        Public image As Image
        Public image_url As String
        Public title As String
        Public rank As Decimal
        Public url As String
        Public [date] As String
        Public duration As String


    End Class
