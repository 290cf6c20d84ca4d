Namespace HelpersAutoprov
    ''' <summary>The editor's application state: base URL, licence, database connections.</summary>
    Public Class Application
        Private Shared ReadOnly Property App As HttpApplicationState
            Get
                ' HttpContext.Current is set only while a request is being served, so every member
                ' here works only inside a request.
                Return HttpContext.Current.Application
            End Get
        End Property

        Public Shared Function GetApplicationGlobalVariable(name As String) As Object
            Return App(name)
        End Function

        ''' <summary>Fills the named application variable when it is empty, or always when forced.</summary>
        Public Shared Sub SetApplicationGlobalVariable(name As String, force As Boolean)
            If App(name) IsNot Nothing AndAlso Not force Then Return
            Dim value As Object = Nothing
            ' An unknown name leaves value Nothing, which is still written, so the variable stays
            ' empty and the next call tries again.
            Select Case name
                Case "Application_BaseURL"
                    Dim request As HttpRequest = HttpContext.Current.Request
                    value = request.Url.GetLeftPart(UriPartial.Authority) & request.ApplicationPath.TrimEnd("/"c) & "/"
                Case "Application_NinjaToolsHelper"
                    value = New HelpersNinjaTools()
                Case "AppVarName_License"
                    value = New AutoprovLibs.ServerLicense.Lic(True, True, "")
                Case "AppAllowCloseDbConnection"
                    value = True
                Case "Application_Context"
                    ' Stores the context of the request that made the call; later requests read
                    ' that same object.
                    value = HttpContext.Current
            End Select
            App.Lock()
            App(name) = value
            App.UnLock()
        End Sub

        ''' <summary>
        ''' Reads the database connection from App_Data\config.ini into SQL2 and lists it in
        ''' Application("AppDbConnections"); once, unless forced.
        ''' </summary>
        Public Shared Sub SetDbConnectionsII(force As Boolean)
            If App("AppDbConnections") IsNot Nothing AndAlso Not force Then Return
            ' Case-insensitive keys, so "Server" and "server" are one entry; a later line with the
            ' same key overwrites an earlier one.
            Dim ini As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            Dim path As String = HttpContext.Current.Server.MapPath("~/App_Data/config.ini")
            If IO.File.Exists(path) Then
                For Each line As String In IO.File.ReadAllLines(path)
                    Dim pos As Integer = line.IndexOf("="c)
                    ' Lines with no "=" (such as [section] headers), lines starting with "=" and
                    ' lines starting with ";" are skipped; only the first "=" splits, so
                    ' "password=a=b" gives "a=b".
                    If pos > 0 AndAlso Not line.TrimStart.StartsWith(";") Then ini(line.Substring(0, pos).Trim) = line.Substring(pos + 1).Trim
                Next
            End If
            Dim list As New List(Of HelpersObnorelPublic.SQL2.DB_Connection)
            If ini.ContainsKey("server") Then
                ' Port defaults to 3306; database, user and password are read without checks, so a
                ' file with server but without one of them throws KeyNotFoundException.
                Dim cs As String = String.Format("Server={0};Port={1};Database={2};User ID={3};Password={4};TreatTinyAsBoolean=false;", ini("server"), If(ini.ContainsKey("port"), ini("port"), "3306"), ini("database"), ini("user"), ini("password"))
                list.Add(New HelpersObnorelPublic.SQL2.DB_Connection With {.Name = ini("database"), .ConnectionString = cs})
                HelpersObnorelPublic.SQL2.ConnectionString = cs
            End If
            ' Set even when the list is empty (no file or no server key), so later unforced calls
            ' return early and SQL2's connection string stays as it was.
            App.Lock()
            App("AppDbConnections") = list
            App.UnLock()
        End Sub
    End Class
End Namespace
