Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports SQL_Server_Selector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The jobs, driven through Form1's default instance as a user drives it, against the SQL Server
' stand-in that .ci/run starts with the instances SQLEXPRESS and PROCAL and the login sa/SA_PASSWORD.
Friend Module Ui
    Public ReadOnly Password As String = Environment.GetEnvironmentVariable("SA_PASSWORD")

    ' A new default instance of Form1, shown, with the servers found and one of them selected.
    Public Function Pick(Optional server As String = "localhost\PROCAL") As Form1
        ' Assigning Nothing to a My.Forms default instance disposes it, so the next read builds a
        ' fresh Form1 and no state from an earlier test carries over.
        Global.SQL_Server_Selector.My.MyProject.Forms.Form1 = Nothing
        Dim form = Global.SQL_Server_Selector.My.MyProject.Forms.Form1
        form.Show()
        ' Find must come before choosing a server, because the combo box is filled from the
        ' browser's answers.
        form.btnFindServers.PerformClick()
        form.cmbSQlServers.Text = server
        form.btnSelectSQL.PerformClick()
        form.txtPassword.Text = Password
        Return form
    End Function

    ' Runs a statement with the values as @p0, @p1, ... and returns its row count.
    Public Function Run(database As String, sql As String, ParamArray values As Object()) As Integer
        ' Run bypasses the form and always connects to PROCAL as sa; only the database changes
        ' from call to call.
        Using con As New SqlConnection($"Data Source=localhost\PROCAL;Initial Catalog={database};User ID=sa;Password={Password}")
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function
End Module

Public Class StartTests
    ''' <summary>
    ''' Subclassing the application gives access to its protected OnCreateMainForm and MainForm, so
    ''' the startup form can be built without running the application.
    ''' </summary>
    Private Class StartProbe
        Inherits Global.SQL_Server_Selector.My.MyApplication

        Public Function CreateMainForm() As Form
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    <Fact>
    Public Sub StartMakesForm1WithTheVersionInItsTitle()
        Dim form = New StartProbe().CreateMainForm()
        form.Show()
        Assert.Same(Global.SQL_Server_Selector.My.MyProject.Forms.Form1, form)
        Assert.EndsWith("V1.0.1", form.Text)
    End Sub
End Class

Public Class ServerTests
    <Fact>
    Public Sub FindListsEachInstanceOfTheBrowser()
        Dim form = Pick()
        Assert.Equal(New String() {"localhost\SQLEXPRESS", "localhost\PROCAL"}, form.cmbSQlServers.Items.Cast(Of String)().ToArray())
        Assert.True(form.btnSelectSQL.Visible)
    End Sub

    <Theory>
    <InlineData("localhost\PROCAL", "PROCAL")>
    <InlineData("localhost", "")>
    Public Sub SelectFillsServerAndInstance(server As String, instance As String)
        Dim form = Pick(server)
        Assert.Equal("localhost", form.lblServerName.Text)
        Assert.Equal(instance, form.lblServerInstance.Text)
        Assert.True(form.pnlMain.Visible)
    End Sub
End Class

Public Class ConnectionTests
    <Fact>
    Public Sub TestConnectionShowsThePrograms()
        Dim form = Pick()
        form.btnTestCon.PerformClick()
        Assert.Equal("Connected Successfully", form.lblStatus.Text)
        Assert.True(form.chkProCal.Visible AndAlso form.chkPCT.Visible AndAlso form.chkProSales.Visible)
    End Sub

    <Fact>
    Public Sub CreateProCalMakesTheDatabase()
        ' Pooled connections from earlier tests keep PostgreSQL sessions open on ProCal, and
        ' PostgreSQL refuses to drop a database while other sessions use it.
        SqlConnection.ClearAllPools()
        Run("master", "DROP DATABASE IF EXISTS ProCal")
        Pick().btnCreateProCal.PerformClick()
        ' Record.Exception returns Nothing when opening ProCal and running the statement both
        ' succeed.
        Assert.Null(Record.Exception(Function() Run("ProCal", "SELECT 1")))
    End Sub

    <Fact>
    Public Sub ConnectionFilesOfTheCheckedPrograms()
        ' Off Windows, "C:/..." is not a rooted path, so each program folder becomes a subfolder
        ' of this temporary folder, and the current directory is set to that folder below.
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim programs = {"C:/ProCal/Connection Settings", "C:/ProCal/Certificates", "C:/ProCal/Programs", "C:/ProCal-Track", "C:/ProSales"}
        For Each program In programs
            Directory.CreateDirectory(Path.Combine(folder, program))
        Next
        Environment.CurrentDirectory = folder
        Dim form = Pick()
        form.btnTestCon.PerformClick()
        form.chkProCal.Checked = True
        form.chkPCT.Checked = True
        form.btnCreateConString.PerformClick()

        Assert.Equal("Connection files created successfully", form.lblStatus.Text)
        ' ProSales is skipped because its box is left unchecked.
        For Each program In programs.Take(4)
            ' RndCrypt, given a file's text and the same key, returns the plain value that was
            ' written.
            Dim read = Function(name As String, key As String) form.RndCrypt(File.ReadAllText(Path.Combine(folder, program, name)), key)
            Assert.Equal("localhost\PROCAL", read("SQLServer.dat", "SQLServerAddress"))
            Assert.Equal("sa", read("SQLUser.dat", "SQLUserName"))
            Assert.Equal(Password, read("SQLPass.dat", "SQLPass"))
            Assert.Equal("ProCal", read("SQLDB.dat", "SQLDBName"))
            Assert.True(File.Exists(Path.Combine(folder, program, "SQL2023.dat")))
            ' Only the ProCal-Track folder gets SQLMode.dat.
            Assert.Equal(program = "C:/ProCal-Track", File.Exists(Path.Combine(folder, program, "SQLMode.dat")))
        Next
        ' What the .NET runtime's Rnd and code page 1252 give, so the programs on Windows read it.
        Assert.Equal(ChrW(&HFC) & ChrW(&H160), File.ReadAllText(Path.Combine(folder, "C:/ProCal/Programs/SQLUser.dat")))
        Assert.Empty(Directory.GetFiles(Path.Combine(folder, "C:/ProSales")))
    End Sub
End Class

Public Class MainModuleTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with a fresh form and a
    ''' ProCal database that exists.
    ''' </summary>
    Private ReadOnly form As Form1

    Public Sub New()
        ' ConnectionFilesOfTheCheckedPrograms moves the current directory, and the error-log test
        ' looks for files in ".", so the directory is reset here.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        form = Pick()
        Try
            ' CREATE DATABASE fails once ProCal exists, and that SqlException is ignored.
            Run("master", "CREATE DATABASE ProCal")
        Catch ex As SqlException
            ' It is there already.
        End Try
    End Sub

    <Fact>
    Public Sub AutogenTableRunsItsCreationScript()
        Run("ProCal", "DROP TABLE IF EXISTS AdditionalData")
        Assert.True(autogenTable("Additional Data"))
        Run("ProCal", "DROP TABLE AdditionalData")
    End Sub

    <Fact>
    Public Sub CreateTableLogsARefusedStatement()
        For Each old In Directory.GetFiles(".", "errorLog_*.txt")
            File.Delete(old)
        Next
        ' Names taken before and after the call cover the case where the minute changes while the
        ' statement runs.
        Dim before = "errorLog_" & DateTime.Now.ToString("MM_dd_yyyy_HH_mm") & ".txt"
        Assert.False(createTable("CREATE TABLE Refused (ID nosuchtype)"))
        Dim after = "errorLog_" & DateTime.Now.ToString("MM_dd_yyyy_HH_mm") & ".txt"

        Dim log = Assert.Single(Directory.GetFiles(".", "errorLog_*.txt"))
        Assert.Contains(Path.GetFileName(log), {before, after})
        Assert.StartsWith("CREATE TABLE Refused (ID nosuchtype)" & vbCrLf, File.ReadAllText(log))
        Assert.Contains("nosuchtype"" does not exist", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub CreateTableThrowsOnABadLogin()
        form.txtPassword.Text = "wrong"
        Dim ex = Assert.Throws(Of SqlException)(Function() createTable("CREATE TABLE Never (ID int)"))
        Assert.Equal(18456, ex.Number)
    End Sub

    <Fact>
    Public Sub SaveLabInfoAddsOneServerRow()
        Run("ProCal", "DROP TABLE IF EXISTS LabAddress")
        Assert.True(createTable("CREATE TABLE LabAddress (UseGlobal int, StationName varchar(50), LabNumber varchar(50), LabName varchar(50), " &
                                "LabAdd1 varchar(50), LabAdd2 varchar(50), LabAdd3 varchar(50), LabAdd4 varchar(50), LabAdd5 varchar(50), " &
                                "Temp_Uncert int, Hum_Uncert int, MainsV_Uncert int, MainsF_Uncert int)"))
        Assert.True(SaveLabInfo("L1", "Lab", "1 Road", "Town", "County", "PC1", "UK", 2, 5, 1, 3))

        ' A DELETE that matches every saved value, with UseGlobal 1 and StationName 'SERVER', must
        ' remove exactly one row.
        Assert.Equal(1, Run("ProCal", "DELETE FROM LabAddress WHERE UseGlobal = 1 AND StationName = 'SERVER' AND LabNumber = @p0 AND LabName = @p1 " &
                                      "AND LabAdd1 = @p2 AND LabAdd2 = @p3 AND LabAdd3 = @p4 AND LabAdd4 = @p5 AND LabAdd5 = @p6 " &
                                      "AND Temp_Uncert = @p7 AND Hum_Uncert = @p8 AND MainsV_Uncert = @p9 AND MainsF_Uncert = @p10",
                            "L1", "Lab", "1 Road", "Town", "County", "PC1", "UK", 2, 5, 1, 3))
        ' Zero rows left shows that SaveLabInfo added that single row and nothing else.
        Assert.Equal(0, Run("ProCal", "DELETE FROM LabAddress"))
    End Sub
End Class
