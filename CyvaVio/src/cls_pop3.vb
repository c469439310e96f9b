Option Explicit On
Option Strict On

Imports System.Net.Sockets
Imports System.Text
Imports System.IO

Imports ZalviVo.cls_log

Public Class cls_pop3

    ' Variables
    Dim Server As TcpClient
    Dim NetStrm As NetworkStream
    Dim RdStrm As StreamReader


    Public Function Connect(ByVal e_pop As String, ByVal e_login As String, ByVal e_password As String, ByVal e_port As Integer) As Integer

        'Vérification des données d'entrée
        If e_pop.Trim = "" Then Exit Function

        Dim data As String
        Dim byteString As Byte()


        Try
            ' Création de la socket pour POP
            Server = New TcpClient(e_pop.Trim, e_port)

            ' netstream
            NetStrm = Server.GetStream()

            ' streamreader
            RdStrm = New StreamReader(Server.GetStream())

            ' le serveur salue en premier
            RdStrm.ReadLine()

        Catch e As Exception

            log(enum_log_criticity.error, "Impossible de se connecter au serveur POP: " & e.Message)
            Return -1

        End Try


        ' démarrer la transaction
        data = "USER " & e_login.Trim & ControlChars.CrLf
        byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
        NetStrm.Write(byteString, 0, byteString.Length)


        ' lire la réponse
        data = RdStrm.ReadLine()

        If data.Length > 3 Then
            If data.Substring(0, 4) = "-ERR" Then
                log(enum_log_criticity.error, "Utilisateur mail incorrect")
                Return -1
            End If
        End If

        ' Envoyer le mot de passe
        data = "PASS " & e_password & ControlChars.CrLf
        byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
        NetStrm.Write(byteString, 0, byteString.Length)

        ' lire la réponse
        data = RdStrm.ReadLine()

        If data.Length > 3 Then
            If data.Substring(0, 4) = "-ERR" Then
                log(enum_log_criticity.error, "Mot de passe mail incorrect")
                Return -1
            End If
        End If


        ' On récupère le nombre de messages
        Dim statResults() As String
        Dim msgCount As Integer

        Try
            ' ON VA CHERCHER LES STAT
            data = "STAT" & ControlChars.CrLf
            byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
            NetStrm.Write(byteString, 0, byteString.Length)

            ' lire la réponse
            data = RdStrm.ReadLine()

            If data.Length > 3 Then
                If data.Substring(0, 4) = "-ERR" Then
                    log(enum_log_criticity.error, "Impossible d'obtenir les STAT du serveur POP")
                    Return -1
                End If
            End If


            ' ON RECHERCHE LE NOMBRE DE MESSAGES
            data = "STAT" & ControlChars.CrLf
            byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
            NetStrm.Write(byteString, 0, byteString.Length)

            ' lire la réponse
            data = RdStrm.ReadLine()

            If data.Length > 3 Then
                If data.Substring(0, 4) = "-ERR" Then
                    log(enum_log_criticity.error, "Impossible d'obtenir les STAT du serveur POP")
                    Return -1
                End If
            End If

            ' Parser la réponse
            statResults = data.Split(" "c)

            If statResults.Length > 1 Then
                msgCount = CInt(statResults(1))
            End If


        Catch e As Exception
            log(enum_log_criticity.error, "Impossible de récupérer le nombre de messages")
        End Try

        Return msgCount

    End Function


    Public Function DeleteMessage(ByVal msgIndex As Integer) As Boolean

        Dim data As String = "DELE " & msgIndex.ToString & ControlChars.CrLf

        Dim byteString As Byte()
        byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
        NetStrm.Write(byteString, 0, byteString.Length)

        ' lire la réponse
        data = RdStrm.ReadLine()

        If data.Substring(0, 4) = "-ERR" Then
            MsgBox("Could not delete message")
            DeleteMessage = False
        Else
            DeleteMessage = True
        End If


    End Function

    Public Sub Quit()

        ' CHECK FOR DISCONNECTION
        If IsNothing(NetStrm) = False Then

            ' end the POP3 transactions
            Dim data As String = "QUIT " & ControlChars.CrLf

            Dim byteString As Byte()
            byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
            NetStrm.Write(byteString, 0, byteString.Length)

            ' read response
            data = RdStrm.ReadLine()


        End If
    End Sub

    Public Function GetMessage(ByVal msgindex As Integer) As String

        Dim data As String
        Dim message As String
        Dim byteString As Byte()
        Dim line As String

        Try

            ' Demande de récupération du message
            data = "RETR " & msgindex.ToString & ControlChars.CrLf

            byteString = Encoding.ASCII.GetBytes(data.ToCharArray())
            NetStrm.Write(byteString, 0, byteString.Length)

            line = RdStrm.ReadLine()

            If line.Substring(0, 4) <> "-ERR" Then
                ' the "+OK" status line is not part of the message
                line = RdStrm.ReadLine()
                ' Read each line until we get to the '.' terminator or the server closes, then quit
                While line IsNot Nothing AndAlso line <> "."
                    ' the server doubles a line's leading "." (dot-stuffing): the added one is dropped
                    If Left(line, 1) = "." Then line = Mid(line, 2)
                    message += line & ControlChars.CrLf

                    ' our terminator is the "." on a line by itself.
                    line = RdStrm.ReadLine()

                End While

            End If

        Catch e As InvalidOperationException
            MsgBox("Message retrieval failed: " & ControlChars.CrLf & Err.ToString)
        End Try

        Return message

    End Function


End Class
