Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO

Public Class Form1

    Dim calibrations_success As Boolean = False
    Dim instruments_success As Boolean = False
    Dim additionaldata_success As Boolean = False
    Dim results_success As Boolean = False
    Dim emailhistory_success As Boolean = False
    Dim holdingresults_success As Boolean = False
    Dim settingsemail_success As Boolean = False
    Dim softwareversion_success As Boolean = False
    Dim licencehash_success As Boolean = False
    Dim userdb_success As Boolean = False
    Dim softwarelicences_success As Boolean = False
    Dim resetphrase_success As Boolean = False
    Dim loginsprosales_success As Boolean = False
    Dim loginsprocaltrack_success As Boolean = False
    Dim loginsprocal_success As Boolean = False
    Dim loginhistory_success As Boolean = False
    Dim contacts_success As Boolean = False
    ''' <summary>
    ''' Ver, Major and Minor are filled in Form1_Load and joined with dots into the window title, so
    ''' the values 1, 0 and 1 show as V1.0.1.
    ''' </summary>
    Dim Ver As Integer
    Dim Minor As Integer
    Dim Major As Integer

    Public AdditionalData_Exists As Boolean = False
    Public Calibrations_Exists As Boolean = False
    Public holdingResults_exists As Boolean = False
    Public Instruments_exists As Boolean = False
    Public Results_exists As Boolean = False
    Public SoftwareVersion_exists As Boolean = False
    Public emailhistory_exists As Boolean = False
    Public settingsemail_exists As Boolean = False
    Public contacts_exists As Boolean = False
    Public loginshistory_exists As Boolean = False
    Public loginsprocal_exists As Boolean = False
    Public loginsprocaltrack_exists As Boolean = False
    Public loginsprosales_exists As Boolean = False
    Public userdb_exists As Boolean = False
    Public licencehash_exists As Boolean = False
    Public softwarelicence_exists As Boolean = False
    Public resetphrase_exists As Boolean = False
    Public numTablesToCreate As Integer = 0
    Dim dbcreated As Boolean = False
    Dim proceduresConverted As Boolean = False
    Dim procpath As String = "C:\ProCal\Procedures"
    ''' <summary>
    ''' Starts the window at 555 by 158, tall enough only for the server search row.
    ''' btnFindServers_Click, SelectSQLBut_Click and btnTestCon_Click each enlarge it in turn (200
    ''' high, then 555 by 380, then 555 by 500) as the next step of the workflow is revealed.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Ver = 1
        Major = 0
        Minor = 1
        Me.Text = "Cyvonia Server Selector V" & Ver & "." & Major & "." & Minor
        Me.Size = New System.Drawing.Size(555, 158)
        Me.Update()
        Me.Show()
        Me.Update()
    End Sub

    Public Sub Main()

    End Sub

    ''' <summary>
    ''' Asks the SqlDataSourceEnumerator for the SQL Server instances it can find on the network and
    ''' hands the resulting table to DisplayData. The call blocks until the search ends, which is
    ''' why btnFindServers_Click sets the wait cursor and repaints the title before calling it.
    ''' </summary>
    Public Sub getInstances()

        Dim table As DataTable
        table = SqlDataSourceEnumerator.Instance.GetDataSources
        DisplayData(table)

    End Sub
    ''' <summary>
    ''' Adds one combo entry per row by joining the first two columns of the enumerator table, the
    ''' server name and the instance name, with a backslash. SelectSQLBut_Click later splits the
    ''' chosen text at that same backslash.
    ''' </summary>
    Private Sub DisplayData(ByVal table As DataTable)
        For Each row As DataRow In table.Rows
            cmbSQlServers.Items.Add(row(0) + "\" + row(1))

            For Each col As DataColumn In table.Columns
            Next
        Next
    End Sub

    ''' <summary>
    ''' Clears earlier results so a repeated search does not duplicate entries. The title is saved
    ''' in tempText and restored afterwards, and Update forces the temporary text to paint before
    ''' the blocking search starts.
    ''' </summary>
    Private Sub btnFindServers_Click(sender As Object, e As EventArgs) Handles btnFindServers.Click
        cmbSQlServers.Items.Clear()
        Cursor = Cursors.WaitCursor
        Dim tempText As String = Me.Text
        Me.Text = "Searching for SQL Servers"
        Me.Update()
        getInstances()
        Me.Cursor = Cursors.Default
        Me.Text = tempText
        cmbSQlServers.Enabled = True
        Me.Update()
        ' Growing the form to 200 pixels uncovers the row holding btnSelectSQL, which is made
        ' visible on the next line.
        Me.Height = 200
        btnSelectSQL.Visible = True


    End Sub


    Private Sub cmbSQlServers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSQlServers.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Opens a connection to the master database with SQL Server authentication, built from the
    ''' labels set by SelectSQLBut_Click and the two text boxes. The instance part is added only
    ''' when lblServerInstance is not blank, so server HOST with instance SQLEXPRESS gives data
    ''' source HOST\SQLEXPRESS, while a blank instance gives just HOST.
    ''' </summary>
    Private Sub btnTestCon_Click(sender As Object, e As EventArgs) Handles btnTestCon.Click
        Dim sqlcon As New SqlConnectionStringBuilder
        If Not lblServerInstance.Text = "" Then
            sqlcon.DataSource = lblServerName.Text & "\" & lblServerInstance.Text
        Else
            sqlcon.DataSource = lblServerName.Text
        End If
        sqlcon.InitialCatalog = "master"
        sqlcon.UserID = txtUserName.Text
        sqlcon.Password = txtPassword.Text
        Try
            Using con As New SqlConnection(sqlcon.ToString)
                con.Open()
                ' Only a confirmed open state reveals the program checkboxes and
                ' btnCreateConString and grows the form to 555 by 500, so connection files can be
                ' written only after a successful test in this session.
                If con.State = ConnectionState.Open Then
                    lblStatus.Text = "Connected Successfully"
                    chkProCal.Visible = True
                    chkPCT.Visible = True
                    chkProSales.Visible = True
                    btnCreateConString.Visible = True
                    Me.Size = New System.Drawing.Size(555, 500)
                End If
            End Using
        Catch ex As SqlException
            MsgBox("SQL Error : " & ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub btnCheckTables_Click(sender As Object, e As EventArgs)

        MsgBox("Feature reserved for future development")

    End Sub

    ''' <summary>
    ''' Turns a database value into an Integer, mapping DBNull to 0. Other values go through CInt,
    ''' which rounds halves to the nearest even number (2.5 gives 2 and 3.5 gives 4) and throws for
    ''' text that is not numeric.
    ''' </summary>
    Public Function convertInteger(intInteger As Object) As Integer
        Dim retInteger As Integer
        If IsDBNull(intInteger) Then
            retInteger = 0
        Else
            retInteger = CInt(intInteger)
        End If
        Return retInteger
    End Function

    ''' <summary>
    ''' Uses the same connection settings as btnTestCon_Click to run CREATE DATABASE against master.
    ''' If the server refuses, for instance because a database of that name already exists, the
    ''' error is shown in two message boxes, the second with the full exception text.
    ''' </summary>
    Private Sub createProCalDB(sender As Object, e As EventArgs) Handles btnCreateProCal.Click

        Dim sqlCon As New SqlConnectionStringBuilder
        Dim SqlCmdText As String
        If Not lblServerInstance.Text = "" Then
            sqlCon.DataSource = lblServerName.Text & "\" & lblServerInstance.Text
        Else
            sqlCon.DataSource = lblServerName.Text
        End If
        sqlCon.InitialCatalog = "master"
        sqlCon.UserID = txtUserName.Text
        sqlCon.Password = txtPassword.Text
        SqlCmdText = "Create Database ProCal"

        Try
            Using con As New SqlConnection(sqlCon.ToString)

                con.Open()
                Using cmd As New SqlCommand(SqlCmdText, con)
                    cmd.ExecuteNonQuery()
                End Using
                con.Close()
            End Using
        Catch ex As Exception
            MsgBox("An error occurred while creating the ProCal database on the Server")
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes scrambled connection settings for each checked program in three passes: make sure its
    ''' folders exist, delete every settings file it could already hold, then write the new files.
    ''' Each pass sets lblStatus and calls Update so the label repaints while the work runs on the
    ''' UI thread.
    ''' </summary>
    Private Sub btnCreateConString_Click(sender As Object, e As EventArgs) Handles btnCreateConString.Click
        ' With none of the three boxes checked the method stops here, before any folder is
        ' touched.
        If chkProCal.Checked = False And chkPCT.Checked = False And chkProSales.Checked = False Then
            MsgBox("Please select program(s) to create connection strings for", MsgBoxStyle.OkOnly, "Select Program(s)")
            Exit Sub
        End If
        lblStatus.Text = "Checking directories..."
        Me.Update()
        ' CreateDirectory also builds missing parent folders, so the first call creates the base
        ' folder when needed. A failure only shows a message and the method carries on; the write
        ' pass below then fails for that folder and reports it through filesFailed.
        If Not chkProCal.Checked = False Then
            If Not (System.IO.Directory.Exists("C:\ProCal\Connection Settings")) Then
                Try
                    IO.Directory.CreateDirectory("C:\ProCal\Connection Settings")
                Catch ex As Exception
                    MsgBox("Failed to create Connection Settings directory, please check read\write permissions")
                End Try
            End If
            If Not (System.IO.Directory.Exists("C:\ProCal\Certificates")) Then
                Try
                    IO.Directory.CreateDirectory("C:\ProCal\Certificates")
                Catch ex As Exception
                    MsgBox("Failed to create ProCal Certificates directory, please check read\write permissions")
                End Try
            End If
            If Not (System.IO.Directory.Exists("C:\ProCal\Programs")) Then
                Try
                    IO.Directory.CreateDirectory("C:\ProCal\Programs")
                Catch ex As Exception
                    MsgBox("Failed to create ProCal Programs directory, please check read\write permissions")
                End Try
            End If
        End If
        If Not chkPCT.Checked = False Then
            If Not (System.IO.Directory.Exists("C:\ProCal-Track")) Then
                Try
                    IO.Directory.CreateDirectory("C:\ProCal-Track")
                Catch ex As Exception
                    MsgBox("Failed to create ProCal-Track directory, please check read\write permissions")
                End Try
            End If
        End If
        If Not chkProSales.Checked = False Then
            If Not (System.IO.Directory.Exists("C:\ProSales")) Then
                Try
                    IO.Directory.CreateDirectory("C:\ProSales")
                Catch ex As Exception
                    MsgBox("Failed to create ProSales directory, please check read\write permissions")
                End Try
            End If
        End If
        lblStatus.Text = "Clearing old connection files..."
        Me.Update()
        ' Both the older file names (SqlMode, SQLDBName, SQLPassword, SQLServerAddress,
        ' SQLUserName) and the names written below are removed from all three folders, so no
        ' earlier setting survives beside the new set. Each delete is guarded by File.Exists, so a
        ' folder holding none of them is left as it is.
        If Not chkProCal.Checked = False Then
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SqlMode.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SqlMode.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLDBName.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLDBName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLPassword.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLPassword.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLServerAddress.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLServerAddress.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLUSerName.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLUserName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLUser.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLUser.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQL2023.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQL2023.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLDB.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLDB.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLPass.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLPass.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Connection Settings\SQLServer.dat") Then
                System.IO.File.Delete("C:\ProCal\Connection Settings\SQLServer.dat")
            End If

            If System.IO.File.Exists("C:\ProCal\Certificates\SqlMode.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SqlMode.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLDBName.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLDBName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLPassword.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLPassword.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLServerAddress.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLServerAddress.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLUserName.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLUserName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLUser.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLUser.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQL2023.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQL2023.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLDB.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLDB.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLPass.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLPass.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Certificates\SQLServer.dat") Then
                System.IO.File.Delete("C:\ProCal\Certificates\SQLServer.dat")
            End If

            If System.IO.File.Exists("C:\ProCal\Programs\SqlMode.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SqlMode.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLDBName.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLDBName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLPassword.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLPassword.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLServerAddress.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLServerAddress.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLUserName.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLUserName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLUser.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLUser.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQL2023.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQL2023.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLDB.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLDB.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLPass.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLPass.dat")
            End If
            If System.IO.File.Exists("C:\ProCal\Programs\SQLServer.dat") Then
                System.IO.File.Delete("C:\ProCal\Programs\SQLServer.dat")
            End If
        End If
        If Not chkPCT.Checked = False Then
            If System.IO.File.Exists("C:\ProCal-Track\SqlMode.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SqlMode.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLDBName.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLDBName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLPassword.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLPassword.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLServerAddress.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLServerAddress.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLUserName.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLUserName.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLUser.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLUser.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQL2023.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQL2023.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLDB.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLDB.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLPass.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLPass.dat")
            End If
            If System.IO.File.Exists("C:\ProCal-Track\SQLServer.dat") Then
                System.IO.File.Delete("C:\ProCal-Track\SQLServer.dat")
            End If
        End If
        If Not chkProSales.Checked = False Then
            If System.IO.File.Exists("C:\ProSales\SqlMode.dat") Then
                System.IO.File.Delete("C:\ProSales\SqlMode.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLDBName.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLDBName.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLPassword.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLPassword.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLServerAddress.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLServerAddress.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLUserName.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLUserName.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLUser.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLUser.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQL2023.dat") Then
                System.IO.File.Delete("C:\ProSales\SQL2023.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLDB.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLDB.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLPass.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLPass.dat")
            End If
            If System.IO.File.Exists("C:\ProSales\SQLServer.dat") Then
                System.IO.File.Delete("C:\ProSales\SQLServer.dat")
            End If
        End If
        lblStatus.Text = "Creating new connection files..."
        Me.Update()
        ' Set when any folder's write block fails; it decides the final status text after every
        ' checked program has been attempted.
        Dim filesFailed As Boolean = False

        If Not chkProCal.Checked = False Then

            ' Each folder has its own Try, so a failure in one folder does not stop the others,
            ' but within a block the first failing write skips the remaining files of that folder.
            Try
                ' File.Create returns an open stream; Close releases it at once so the empty
                ' SQL2023.dat marker is not left locked. The marker is written with no content.
                System.IO.File.Create("C:/ProCal/Connection Settings/SQL2023.dat").Close()
                ' Every value is scrambled by RndCrypt with a fixed second string per file, and a
                ' reader needs that same string to recover it: the database name with "SQLDBName",
                ' the password with "SQLPass", the user name with "SQLUserName" and the server
                ' with "SQLServerAddress".
                System.IO.File.WriteAllText("C:/ProCal/Connection Settings/SQLDB.dat", RndCrypt("ProCal", "SQLDBName"))
                System.IO.File.WriteAllText("C:/ProCal/Connection Settings/SQLPass.dat", RndCrypt(txtPassword.Text, "SQLPass"))
                System.IO.File.WriteAllText("C:/ProCal/Connection Settings/SQLUser.dat", RndCrypt(txtUserName.Text, "SQLUserName"))
                ' The server is taken from cmbSQlServers.Text, the full server\instance text, not
                ' from the split labels used for the test connection.
                System.IO.File.WriteAllText("C:/ProCal/Connection Settings/SQLServer.dat", RndCrypt(cmbSQlServers.Text, "SQLServerAddress"))
            Catch ex As Exception
                filesFailed = True
                MsgBox("Could not create connection setting files in Connection Settings folder")
            End Try

            Try
                System.IO.File.Create("C:/ProCal/Certificates/SQL2023.dat").Close()
                System.IO.File.WriteAllText("C:/ProCal/Certificates/SQLDB.dat", RndCrypt("ProCal", "SQLDBName"))
                System.IO.File.WriteAllText("C:/ProCal/Certificates/SQLPass.dat", RndCrypt(txtPassword.Text, "SQLPass"))
                System.IO.File.WriteAllText("C:/ProCal/Certificates/SQLUser.dat", RndCrypt(txtUserName.Text, "SQLUserName"))
                System.IO.File.WriteAllText("C:/ProCal/Certificates/SQLServer.dat", RndCrypt(cmbSQlServers.Text, "SQLServerAddress"))
            Catch ex As Exception
                filesFailed = True
                MsgBox("Could not create connection setting files in ProCal Certificates folder")
            End Try

            Try
                System.IO.File.Create("C:/ProCal/Programs/SQL2023.dat").Close()
                System.IO.File.WriteAllText("C:/ProCal/Programs/SQLDB.dat", RndCrypt("ProCal", "SQLDBName"))
                System.IO.File.WriteAllText("C:/ProCal/Programs/SQLPass.dat", RndCrypt(txtPassword.Text, "SQLPass"))
                System.IO.File.WriteAllText("C:/ProCal/Programs/SQLUser.dat", RndCrypt(txtUserName.Text, "SQLUserName"))
                System.IO.File.WriteAllText("C:/ProCal/Programs/SQLServer.dat", RndCrypt(cmbSQlServers.Text, "SQLServerAddress"))
            Catch ex As Exception
                filesFailed = True
                MsgBox("Could not create connection setting files in ProCal Programs folder")
            End Try

        End If
        ' Writes the same set of files as the chkProCal folders, plus one extra empty file.
        If Not chkPCT.Checked = False Then
            Try
                System.IO.File.Create("C:/ProCal-Track/SQL2023.dat").Close()
                ' Only this folder gets an empty SQLMode.dat in addition to the SQL2023.dat
                ' marker.
                System.IO.File.Create("C:/ProCal-Track/SQLMode.dat").Close()
                System.IO.File.WriteAllText("C:/ProCal-Track/SQLDB.dat", RndCrypt("ProCal", "SQLDBName"))
                System.IO.File.WriteAllText("C:/ProCal-Track/SQLPass.dat", RndCrypt(txtPassword.Text, "SQLPass"))
                System.IO.File.WriteAllText("C:/ProCal-Track/SQLUser.dat", RndCrypt(txtUserName.Text, "SQLUserName"))
                System.IO.File.WriteAllText("C:/ProCal-Track/SQLServer.dat", RndCrypt(cmbSQlServers.Text, "SQLServerAddress"))
            Catch ex As Exception
                filesFailed = True
                MsgBox("Could not create connection setting files in ProCal-Track folder")
            End Try
        End If
        If Not chkProSales.Checked = False Then
            Try
                System.IO.File.Create("C:/ProSales/SQL2023.dat").Close()
                ' The database name written here is ProCal, the same as for the other two
                ' programs.
                System.IO.File.WriteAllText("C:/ProSales/SQLDB.dat", RndCrypt("ProCal", "SQLDBName"))
                System.IO.File.WriteAllText("C:/ProSales/SQLPass.dat", RndCrypt(txtPassword.Text, "SQLPass"))
                System.IO.File.WriteAllText("C:/ProSales/SQLUser.dat", RndCrypt(txtUserName.Text, "SQLUserName"))
                System.IO.File.WriteAllText("C:/ProSales/SQLServer.dat", RndCrypt(cmbSQlServers.Text, "SQLServerAddress"))
            Catch ex As Exception
                filesFailed = True
                MsgBox("Could not create connection setting files in ProSales folder")
            End Try
        End If
        ' The status reflects all checked programs together: a single failed folder anywhere gives
        ' the failure text.
        If filesFailed Then
            lblStatus.Text = "Could not create all connection files"
        Else
            lblStatus.Text = "Connection files created successfully"
        End If
        Me.Update()


    End Sub
    ''' <summary>
    ''' Pressing Enter in the server combo acts as a click on btnSelectSQL, so a typed or picked
    ''' server can be confirmed from the keyboard.
    ''' </summary>
    Private Sub cmbSQlServers_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbSQlServers.KeyPress

        If e.KeyChar = ControlChars.Cr Then
            btnSelectSQL.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' Scrambles Str with a stream of pseudo-random bytes seeded from Password and returns a string
    ''' of the same length. XOR undoes itself and the same Password always reproduces the same
    ''' stream, so running the output through RndCrypt again with the same Password restores the
    ''' input.
    ''' </summary>
    Public Function RndCrypt(ByVal Str As String, _
    ByVal Password As String) As String
        ' Initialise le générateur de nombres
        ' aléatoires avec le mot de passe

        Rnd(-1)
        ' Calling Rnd with a negative argument right before Randomize is the VB idiom that makes
        ' the seeded sequence repeatable. Here the first seed is only the password's length, so
        ' the random bytes mixed into the key depend on that length alone.
        Randomize(Len(Password))
        ' Calcule une clé à partir du mot de passe
        Dim Key, i As Long
        ' Each password character adds (i Mod 256) Xor its character code Xor a random byte from 0
        ' to 255 to Key; Mod binds tighter than Xor. For "SQLPass" the first term starts as 1 Xor
        ' 83, which is 82, and is then XORed with the first random byte. An empty Password leaves
        ' Key at 0.
        For i = 1 To Len(Password)
            Key += (i Mod 256 Xor Asc(Mid$(Password, i, 1)) _
                Xor Fix(Rnd() * 256))
        Next
        ' Initialise le générateur de nombres
        ' aléatoires avec la clé

        Rnd(-1)
        ' Reseeding with the finished key ties the byte stream to every character of the password,
        ' not just its length. Both reseeds act on VB's single shared random generator, so any Rnd
        ' call made after RndCrypt continues from this sequence.
        Randomize(Key)
        ' Modifie la chaine à crypter
        ' à partir de la clé
        For i = 1 To Len(Str)
            ' Each character code is replaced by its XOR with a byte from 0 to 255; Fix(Rnd() *
            ' 256) never reaches 256 because Rnd returns values below 1. Str is passed ByVal, so
            ' only the local copy is rewritten, and an empty Str comes back empty.
            Mid$(Str, i, 1) = Chr(Fix(Rnd() * 256) Xor _
                Asc(Mid$(Str, i, 1)))
        Next i
        RndCrypt = Str
        ' retourne une chaine cryptée
    End Function

    ''' <summary>
    ''' Splits the chosen text at the backslash. "HOST\SQLEXPRESS" puts HOST in lblServerName and
    ''' SQLEXPRESS in lblServerInstance, while "HOST" alone leaves the instance blank, so
    ''' btnTestCon_Click uses the server name by itself. Parts after a second backslash are ignored,
    ''' and empty text yields a blank server name.
    ''' </summary>
    Private Sub SelectSQLBut_Click(sender As Object, e As EventArgs) Handles btnSelectSQL.Click
        Dim SQLServerDetails As String() = Split(cmbSQlServers.Text, "\")

        lblServerName.Text = SQLServerDetails(0)

        If SQLServerDetails.Count > 1 Then
            lblServerInstance.Text = SQLServerDetails(1)
        Else
            lblServerInstance.Text = ""
        End If
        ' Disabling the search controls fixes the chosen server for the rest of the session.
        ' pnlMain, with the login fields, is then shown and the form grows to 555 by 380.
        cmbSQlServers.Enabled = False
        btnFindServers.Enabled = False
        btnSelectSQL.Enabled = False
        pnlMain.Visible = True
        Me.Size = New System.Drawing.Size(555, 380)
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

End Class
