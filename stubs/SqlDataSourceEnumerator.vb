' Stand-in for System.Data.Sql.SqlDataSourceEnumerator, whose GetDataSources Mono leaves
' unimplemented. Compiled into the program only where the build is not on Windows, so Form1's
' unqualified name binds here. It sends the SQL Server Browser's enumeration request (0x02) over UDP
' to port 1434 at the address in the setting SQL_BROWSER_ADDRESS (default 127.0.0.1), gathers the
' answers for a short while and returns one row an instance.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public NotInheritable Class SqlDataSourceEnumerator
    Public Shared ReadOnly Property Instance As New SqlDataSourceEnumerator()

    Private Sub New()
    End Sub

    Public Function GetDataSources() As DataTable
        Dim table As New DataTable("SqlDataSources")
        For Each column In {"ServerName", "InstanceName", "IsClustered", "Version"}
            table.Columns.Add(column, GetType(String))
        Next
        Dim address = IPAddress.Parse(If(Environment.GetEnvironmentVariable("SQL_BROWSER_ADDRESS"), "127.0.0.1"))
        Using udp As New UdpClient(address.AddressFamily)
            udp.Send(New Byte() {2}, 1, New IPEndPoint(address, 1434))
            Dim until = DateTime.UtcNow.AddSeconds(1)
            Do While DateTime.UtcNow < until
                If udp.Available = 0 Then
                    Threading.Thread.Sleep(20)
                    Continue Do
                End If
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim answer = udp.Receive(from)
                If answer.Length < 3 OrElse answer(0) <> 5 Then Continue Do
                ' Each instance is "ServerName;s;InstanceName;i;IsClustered;c;Version;v;...;;".
                For Each record In Encoding.ASCII.GetString(answer, 3, answer.Length - 3).Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
                    Dim fields = record.Split(";"c)
                    Dim value = Function(key As String) As String
                                    Dim at = Array.IndexOf(fields, key)
                                    Return If(at >= 0 AndAlso at + 1 < fields.Length, fields(at + 1), "")
                                End Function
                    table.Rows.Add(value("ServerName"), value("InstanceName"), value("IsClustered"), value("Version"))
                Next
            Loop
        End Using
        Return table
    End Function
End Class
