' Stands in for the licence server: refuses every request.
Module LicenseServer

    Sub Run(sPrefix As String)
        Dim oListener As New Net.HttpListener()
        oListener.Prefixes.Add(sPrefix)
        oListener.Start()
        Do
            With oListener.GetContext()
                .Response.Close(Text.Encoding.UTF8.GetBytes("ERR;No licence for " & .Request.QueryString("product") & " " & .Request.QueryString("serial")), False)
            End With
        Loop
    End Sub

End Module
