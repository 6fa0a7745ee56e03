Imports GarlaTo.Win.Messages
Imports System.IO

Module GenerujDokumenty
    Public writeFileLOG as TextWriter
    Public _GarlaTo_WS_Optima as Object
    
    Sub _writeFileLOG(ByVal _par As String, form As Object)

        Dim web_IP_Addr as String = ""
        ' If reading the request fails, the address stays empty and the entry is still written.
        Try
            Dim returnIP As String = form.context.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

            If String.IsNullOrEmpty(returnIP) Then

                web_IP_Addr = form.context.Request.ServerVariables("REMOTE_ADDR")
            Else

                ' Each forwarded address gets " # " appended, so "a, b" gives "a #  b # ".
                For Each ipi As String In returnIP.Split(New Char() {","c})
                    Dim ipAddress As String = ipi
                    
                    web_IP_Addr &= ipAddress & " # "
                Next
            End If
            
        Catch ex As Exception
        
            Dim myip as Object = 0        
        End Try
            
        ' One append-mode file per local day; LOG_Path is joined with no separator, so it must end
        ' with one.
        writeFileLOG = New StreamWriter((My.Settings.LOG_Path & Format(Now, "yyyy_MM_dd") & ".log").ToString, True)
        writeFileLOG.WriteLine("")
        writeFileLOG.WriteLine(web_IP_Addr & " ; " & Format(Now, "yyyy-MM-dd HH:mm:ss:fff") & " ; " & _par )
        writeFileLOG.Flush()
        writeFileLOG.Close()

    End Sub

    Sub Tabele_SQL()


    End Sub
    Sub Funkcje_SQL()


    End Sub

End Module
