' Stand-in helper: reads the stand-in host's settings file (stubs/host-settings.xml, or the file named by the
' environment variable GARLAREN_HOST_SETTINGS). It holds the signed-in user, the rights per area, the data sources
' and the host properties; the file is read again when it has changed since it was read (a document set by the
' caller is kept). "{PGPORT}" in a connection string is replaced by the port of the private PostgreSQL
' (environment variable GARLAREN_PGPORT, default 55432).
Imports System.IO
Imports System.Xml

Namespace TORTERIO
    Public NotInheritable Class HostSettings

        Private Shared s_Doc As XmlDocument
        Private Shared s_Path As String
        Private Shared s_Read As Date

        Public Shared ReadOnly Property PgPort As String
            Get
                Dim port As String = Environment.GetEnvironmentVariable("GARLAREN_PGPORT")
                If String.IsNullOrEmpty(port) Then port = "55432"
                Return port
            End Get
        End Property

        Public Shared Property Document As XmlDocument
            Get
                If s_Doc Is Nothing OrElse (s_Path IsNot Nothing AndAlso File.GetLastWriteTimeUtc(s_Path) <> s_Read) Then
                    s_Doc = New XmlDocument()
                    s_Path = Environment.GetEnvironmentVariable("GARLAREN_HOST_SETTINGS")
                    If String.IsNullOrEmpty(s_Path) Then s_Path = FindDefaultFile()
                    If s_Path IsNot Nothing AndAlso File.Exists(s_Path) Then
                        s_Read = File.GetLastWriteTimeUtc(s_Path)
                        s_Doc.Load(s_Path)
                    Else
                        s_Path = Nothing
                        s_Doc.LoadXml("<settings/>")
                    End If
                End If
                Return s_Doc
            End Get
            Set(value As XmlDocument)
                s_Doc = value
                s_Path = Nothing
            End Set
        End Property

        Private Shared Function FindDefaultFile() As String
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            While Not String.IsNullOrEmpty(dir)
                Dim candidate As String = Path.Combine(dir, "stubs", "host-settings.xml")
                If File.Exists(candidate) Then Return candidate
                candidate = Path.Combine(dir, "host-settings.xml")
                If File.Exists(candidate) Then Return candidate
                Dim parent As String = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
                If String.IsNullOrEmpty(parent) OrElse parent = dir Then Exit While
                dir = parent
            End While
            Return Nothing
        End Function

        Public Shared Function Nodes(xpath As String) As XmlNodeList
            Return Document.SelectNodes(xpath)
        End Function

    End Class
End Namespace
