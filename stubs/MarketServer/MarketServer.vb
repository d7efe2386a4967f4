' Stand-in for the market server, the maker's web service through which a store with [wcf] GetServerFromInternet=Y
' finds head office (008 AccWcfData.GetMarkServer). Only the members 008 calls, over System.Net.HttpListener:
'   GET  .../getipserver.aspx?Command=Get_Servers_CE&...  the servers that resolve markets, here this one:
'        "<name>;<the url of its own RemoteAccess.asmx>;"
'   POST .../RemoteAccess.asmx with SOAPAction "http://tempuri.org/GetAccessDset" (SOAP 1.1, document/literal, as
'        008's RAccess.RemoteAccess sends it): runs each SQL of sSql on the data file and answers the DataSet, its
'        tables named from sTableNames, as xs:schema and diffgram; any other action gets a SOAP fault.
' The data file is SQLite (System.Data.SQLite) with table market1(marketid, Servermc, Ip, port, Chgdate), all text;
' Ip is held enciphered with 009's DSClass.CdkeyV2 and the key that the store's [wcf] en names.
'     mono MarketServer.exe <port> <datafile>         listens on 127.0.0.1:<port>
'     mono MarketServer.exe --add <datafile> <marketid> <servermc> <ip> <port> <key>   adds a market's row and exits
Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module MarketServer
    Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Const Tempuri As String = "http://tempuri.org/"

    Function Main(args As String()) As Integer
        If args.Length = 7 AndAlso args(0) = "--add" Then
            Using con = Open(args(1)), cmd As New SQLiteCommand("insert into market1 (marketid, Servermc, Ip, port, Chgdate) values (@m, @s, @i, @p, @c)", con)
                cmd.Parameters.AddWithValue("@m", args(2))
                cmd.Parameters.AddWithValue("@s", args(3))
                cmd.Parameters.AddWithValue("@i", ZipDbClass.DSClass.CdkeyV2(args(4), args(6)))
                cmd.Parameters.AddWithValue("@p", args(5))
                cmd.Parameters.AddWithValue("@c", Now.ToString("yyyy-MM-dd HH:mm:ss"))
                cmd.ExecuteNonQuery()
            End Using
            Return 0
        End If
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: MarketServer.exe <port> <datafile> | --add <datafile> <marketid> <servermc> <ip> <port> <key>")
            Return 2
        End If
        Open(args(1)).Dispose()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("market server stand-in on http://127.0.0.1:" & args(0) & "/, data in " & args(1))
        Do
            Dim ctx = listener.GetContext()
            Try
                Serve(ctx, args(1))
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
            ctx.Response.Close()
        Loop
    End Function

    ' the data file, with its table market1 made on first use
    Function Open(file As String) As SQLiteConnection
        Dim con As New SQLiteConnection("Data Source=" & file)
        con.Open()
        Using cmd As New SQLiteCommand("create table if not exists market1 (marketid text, Servermc text, Ip text, port text, Chgdate text)", con)
            cmd.ExecuteNonQuery()
        End Using
        Return con
    End Function

    Sub Serve(ctx As HttpListenerContext, file As String)
        Dim req = ctx.Request
        Select Case Path.GetFileName(req.Url.AbsolutePath).ToLowerInvariant()
            Case "getipserver.aspx"
                If req.QueryString("Command") <> "Get_Servers_CE" Then ctx.Response.StatusCode = 400 : Return
                Dim b = Encoding.UTF8.GetBytes("MarketServer;" & New Uri(req.Url, "RemoteAccess.asmx").ToString() & ";")
                ctx.Response.ContentType = "text/plain; charset=utf-8"
                ctx.Response.OutputStream.Write(b, 0, b.Length)
            Case "remoteaccess.asmx"
                Dim action = If(req.Headers("SOAPAction"), "").Trim(""""c)
                Dim doc As New XmlDocument
                doc.Load(req.InputStream)
                Dim ns As New XmlNamespaceManager(doc.NameTable)
                ns.AddNamespace("t", Tempuri)
                Dim op = doc.SelectSingleNode("//t:GetAccessDset", ns)
                If action <> Tempuri & "GetAccessDset" OrElse op Is Nothing Then
                    Fault(ctx, "soap:Client", "Server did not recognize the value of HTTP Header SOAPAction: " & action & ".")
                    Return
                End If
                Dim ds As New DataSet
                Try
                    Using con = Open(file)
                        Dim names = op.SelectNodes("t:sTableNames/t:string", ns)
                        Dim i = 0
                        For Each sql As XmlNode In op.SelectNodes("t:sSql/t:string", ns)
                            Using da As New SQLiteDataAdapter(sql.InnerText, con)
                                da.Fill(ds, names(i).InnerText)
                            End Using
                            i += 1
                        Next
                    End Using
                Catch ex As Exception
                    Fault(ctx, "soap:Server", ex.Message)
                    Return
                End Try
                Envelope(ctx, 200, Sub(w)
                                       w.WriteStartElement("GetAccessDsetResponse", Tempuri)
                                       w.WriteStartElement("GetAccessDsetResult", Tempuri)
                                       ds.WriteXmlSchema(w)
                                       ds.WriteXml(w, XmlWriteMode.DiffGram)
                                       w.WriteEndElement()
                                       w.WriteEndElement()
                                   End Sub)
            Case Else
                ctx.Response.StatusCode = 404
        End Select
    End Sub

    Sub Fault(ctx As HttpListenerContext, code As String, text As String)
        Envelope(ctx, 500, Sub(w)
                               w.WriteStartElement("soap", "Fault", SoapNs)
                               w.WriteElementString("faultcode", code)
                               w.WriteElementString("faultstring", text)
                               w.WriteEndElement()
                           End Sub)
    End Sub

    Sub Envelope(ctx As HttpListenerContext, status As Integer, body As Action(Of XmlWriter))
        Dim ms As New MemoryStream
        Using w = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", SoapNs)
            w.WriteStartElement("soap", "Body", SoapNs)
            body(w)
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.OutputStream.Write(ms.ToArray(), 0, CInt(ms.Length))
    End Sub
End Module
