' Creates database tables from script files, saves lab details to a SQL Server database, and
' provides a folder picker. autogenTable maps a table name to a creation script under the working
' directory and hands its text to createTable. createTable and SaveLabInfo each build their
' connection from the server, instance, user name and password on Form1, so those controls must be
' filled in before either runs. Failed SQL commands are appended to a per-minute error log instead
' of being thrown. OpenFolderDialog uses the shell's COM file dialog through NativeMethods on
' newer Windows and falls back to a WinForms file dialog otherwise.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices

Module MainModule
    ''' <summary>
    ''' Returns True when no script runs, either because no Case matches the name or because the
    ''' script file is missing. Otherwise it returns createTable's result. That result is False when
    ''' the SQL throws, and also when the file is empty, because createTable then never assigns its
    ''' result. For example, "Users" runs the whole text of CreationScripts\create_userdb.dat as one
    ''' command.
    ''' </summary>
    Public Function autogenTable(tablename As String) As Boolean
        Dim creationscript As String = ""
        autogenTable = True

        Select Case tablename
            Case "Calibrations"
                ' Every Case follows this pattern, so a new table needs a new Case and its script
                ' in CreationScripts. CurrentDirectory is the process working directory, which
                ' need not be the executable's folder.
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_calibrations.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        ' ReadToEnd sends the file as a single batch, so the script cannot use GO
                        ' separators, which are a client-tool feature and not SQL.
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Instruments"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_instruments.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Additional Data"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_additionaldata.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Results"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_results.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Holding Results"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_holdingresults.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Contacts"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_contacts.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Email History"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_emailhistory.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Licence Hash"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_licencehash.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Logins History"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_loginshistory.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Logins ProCal"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_loginsprocal.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Logins ProCal-Track"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_loginsprocaltrack.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Logins ProSales"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_loginsprosales.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Reset Phrase"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_resetphrase.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Email Settings"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_settingsemail.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Software Licences"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_softwarelicences.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Software Version"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_softwareversion.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
            Case "Users"
                creationscript += My.Computer.FileSystem.CurrentDirectory + "\CreationScripts\create_userdb.dat"
                If File.Exists(creationscript) Then
                    Using reader As New StreamReader(creationscript)
                        autogenTable = createTable(reader.ReadToEnd())
                    End Using
                End If
        End Select
    End Function
    ''' <summary>
    ''' Runs creationtext as one non-query command with SQL Server authentication. It returns True
    ''' on success, and False after logging the script and the exception when execution throws. If
    ''' the connection fails to open, that exception is not caught and reaches the caller.
    ''' </summary>
    Public Function createTable(creationtext As String) As Boolean
        Dim cs = New SqlConnectionStringBuilder()
        ' With an instance name, the data source becomes server\instance: server "SRV" and
        ' instance "SQLEXPRESS" give "SRV\SQLEXPRESS". An empty instance label targets the
        ' server's default instance.
        If Form1.lblServerInstance.Text <> "" Then
            cs.DataSource = Form1.lblServerName.Text + "\" + Form1.lblServerInstance.Text
        Else
            cs.DataSource = Form1.lblServerName.Text
        End If
        cs.InitialCatalog = "ProCal"
        cs.UserID = Form1.txtUserName.Text
        cs.Password = Form1.txtPassword.Text


        Using con = New SqlConnection(cs.ToString)
            con.Open()

            ' The connection opens before this check, so an empty script still requires a
            ' reachable server, yet the result stays at the Boolean default of False.
            If creationtext <> "" Then
                Using com = New SqlCommand(creationtext, con)
                    Try
                        com.ExecuteNonQuery()
                        createTable = True
                    Catch ex As Exception
                        createTable = False
                        ' The log name has minute resolution (errorLog_MM_dd_yyyy_HH_mm.txt).
                        ' AppendAllText adds to the file, so failures in the same minute share it.
                        IO.File.AppendAllText(My.Computer.FileSystem.CurrentDirectory + "\errorLog_" + DateTime.Now.ToString("MM_dd_yyyy_HH_mm") + ".txt", creationtext + vbCrLf + ex.ToString)
                    End Try
                End Using
            End If
            ' The one-second pause blocks the calling thread on every call, whether the command
            ' succeeded or failed. Building all seventeen tables whose scripts exist therefore
            ' takes at least seventeen seconds.
            System.Threading.Thread.Sleep(1000)
            con.Close()
        End Using
    End Function


    ''' <summary>
    ''' Inserts one LabAddress row with UseGlobal fixed at 1 and StationName fixed at 'SERVER'. The
    ''' other values come from the arguments as parameters, so quotes in names need no escaping.
    ''' Nothing checks for an existing row, so each call inserts another one unless the table's
    ''' constraints refuse it. Any change to how the connection is built must also be made in
    ''' createTable.
    ''' </summary>
    Public Function SaveLabInfo(labno As String, labname As String, labadd1 As String, labadd2 As String, labadd3 As String, labadd4 As String,
                                labadd5 As String, labtemp As Integer, labhum As Integer, mainsv As Integer, mainsf As Integer) As Boolean
        Dim cs = New SqlConnectionStringBuilder()
        If Form1.lblServerInstance.Text <> "" Then
            cs.DataSource = Form1.lblServerName.Text + "\" + Form1.lblServerInstance.Text
        Else
            cs.DataSource = Form1.lblServerName.Text
        End If
        cs.InitialCatalog = "ProCal"
        cs.UserID = Form1.txtUserName.Text
        cs.Password = Form1.txtPassword.Text


        Using con = New SqlConnection(cs.ToString)
            con.Open()
            ' The column list and the VALUES list must stay aligned: thirteen columns take two
            ' literals and eleven parameters.
            Dim addsql As String = "INSERT INTO LabAddress (UseGlobal,StationName,LabNumber,LabName,LabAdd1,LabAdd2,LabAdd3,LabAdd4,LabAdd5,Temp_Uncert,Hum_Uncert,MainsV_Uncert,MainsF_Uncert) VALUES (1,'SERVER',@LabNo,@LabName,@LabAdd1,@LabAdd2,@LabAdd3,@LabAdd4,@LabAdd5,@Temp,@Humidity,@MainsV,@MainsF)"
            Using add = New SqlCommand(addsql, con)
                Try
                    ' AddWithValue infers each SQL type from the .NET value, so the Strings become
                    ' nvarchar and the Integers become int. A Nothing argument is sent without a
                    ' value, which makes the insert throw and the function return False.
                    add.Parameters.AddWithValue("@LabNo", labno)
                    add.Parameters.AddWithValue("@LabName", labname)
                    add.Parameters.AddWithValue("@LabAdd1", labadd1)
                    add.Parameters.AddWithValue("@LabAdd2", labadd2)
                    add.Parameters.AddWithValue("@LabAdd3", labadd3)
                    add.Parameters.AddWithValue("@LabAdd4", labadd4)
                    add.Parameters.AddWithValue("@LabAdd5", labadd5)
                    add.Parameters.AddWithValue("@Temp", labtemp)
                    add.Parameters.AddWithValue("@Humidity", labhum)
                    add.Parameters.AddWithValue("@MainsV", mainsv)
                    add.Parameters.AddWithValue("@MainsF", mainsf)
                    add.ExecuteNonQuery()
                    SaveLabInfo = True
                Catch ex As Exception
                    SaveLabInfo = False
                    ' Only the statement text with its parameter names is logged, not the argument
                    ' values.
                    IO.File.AppendAllText(My.Computer.FileSystem.CurrentDirectory + "\errorLog_" + DateTime.Now.ToString("MM_dd_yyyy_HH_mm") + ".txt", addsql + vbCrLf + ex.ToString)
                End Try
            End Using
            System.Threading.Thread.Sleep(1000)
            con.Close()
        End Using
    End Function

    ''' <summary>
    ''' Lets the user pick a folder and returns the path through Folder. Folder changes only when
    ''' ShowDialog returns OK, so after Cancel it keeps its previous value.
    ''' </summary>
    Public Class OpenFolderDialog
        Implements IDisposable

#Region "Public Properties"
        Public Property InitialFolder As String = String.Empty
        Public Property DefaultFolder As String = String.Empty

        Private m_Folder As String = String.Empty
        Public Property Folder As String
            Get
                Return m_Folder
            End Get
            Private Set(value As String)
                m_Folder = value
            End Set
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Sets all three paths to the user's Documents folder and shows nothing. Without this
        ''' call, the paths start as empty strings.
        ''' </summary>
        Public Sub OpenFileDialog()
            Me.InitialFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Me.DefaultFolder = InitialFolder
            Me.Folder = InitialFolder
        End Sub

        ''' <summary>
        ''' Major version 6 or higher (Windows Vista onward) uses the COM dialog. The modern path
        ''' reads owner.Handle, so owner must not be Nothing there.
        ''' </summary>
        Public Overloads Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
            If Environment.OSVersion.Version.Major >= 6 Then
                Return ShowModernDialog(owner)
            Else
                Return ShowLegacyDialog(owner)
            End If
        End Function
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Creates the dialog through COM, adds folder-picking flags, and points the dialog at
        ''' InitialFolder and DefaultFolder when each resolves to a shell item. It then shows the
        ''' dialog modally and, on success, reads the chosen item's file-system path into Folder.
        ''' Every other outcome, including the user cancelling, returns Cancel.
        ''' </summary>
        Private Function ShowModernDialog(ByVal owner As IWin32Window) As DialogResult
            Dim dialog As NativeMethods.IFileDialog = New NativeMethods.FileOpenDialogRCW()
            Dim options As UInteger

            dialog.GetOptions(options)

            ' OR-ing keeps the dialog's existing options. PICKFOLDERS makes it a folder picker,
            ' and FORCEFILESYSTEM limits choices to items with file-system paths, which the
            ' SIGDN_FILESYSPATH request below needs. NOVALIDATE and NOTESTFILECREATE skip the
            ' dialog's checks on the selection, and DONTADDTORECENT keeps the choice out of the
            ' recent list.
            options = options Or NativeMethods.FOS_PICKFOLDERS Or NativeMethods.FOS_FORCEFILESYSTEM Or NativeMethods.FOS_NOVALIDATE Or NativeMethods.FOS_NOTESTFILECREATE Or NativeMethods.FOS_DONTADDTORECENT

            dialog.SetOptions(options)

            ' A path that does not resolve gives a non-S_OK code, and the dialog keeps its own
            ' starting folder.
            If Me.InitialFolder IsNot Nothing Then
                Dim riid As Guid = GetType(NativeMethods.IShellItem).GUID
                Dim folderShellItem As NativeMethods.IShellItem = Nothing

                If NativeMethods.SHCreateItemFromParsingName(Me.InitialFolder, IntPtr.Zero, riid, folderShellItem) = NativeMethods.S_OK Then
                    dialog.SetFolder(folderShellItem)
                End If
            End If

            ' SetFolder above forces the starting folder, whereas SetDefaultFolder applies only
            ' when the dialog has no remembered folder. After OpenFileDialog has run, both hold
            ' the same path.
            If Me.DefaultFolder IsNot Nothing Then
                Dim riid As Guid = GetType(NativeMethods.IShellItem).GUID
                Dim folderShellItem As NativeMethods.IShellItem = Nothing

                If NativeMethods.SHCreateItemFromParsingName(Me.DefaultFolder, IntPtr.Zero, riid, folderShellItem) = NativeMethods.S_OK Then
                    dialog.SetDefaultFolder(folderShellItem)
                End If
            End If

            ' Show blocks until the dialog closes. Because Show is PreserveSig, a cancel comes
            ' back as a nonzero HRESULT rather than an exception and falls through to Cancel.
            Dim hr As UInteger = dialog.Show(owner.Handle)

            If hr = NativeMethods.S_OK Then
                Dim resultShellItem As NativeMethods.IShellItem = Nothing
                Dim pszString As IntPtr = IntPtr.Zero

                hr = dialog.GetResult(resultShellItem)

                ' Each step runs only while hr is still S_OK. GetDisplayName allocates the path
                ' with COM's task allocator, which is why FreeCoTaskMem releases it.
                If hr = NativeMethods.S_OK Then hr = resultShellItem.GetDisplayName(NativeMethods.SIGDN_FILESYSPATH, pszString)

                If hr = NativeMethods.S_OK Then
                    If pszString <> IntPtr.Zero Then
                        ' Finally runs after the Return value is set, so the native string is
                        ' freed once PtrToStringAuto has copied it into a managed String.
                        Try
                            Me.Folder = Marshal.PtrToStringAuto(pszString)

                            Return DialogResult.OK
                        Finally
                            Marshal.FreeCoTaskMem(pszString)
                        End Try
                    End If
                End If
            End If

            Return DialogResult.Cancel
        End Function

        ''' <summary>
        ''' Makes a file dialog act as a folder picker: the user opens a folder and presses Open
        ''' with the placeholder name left in place. With CheckFileExists and ValidateNames off, the
        ''' nonexistent name is accepted. GetDirectoryName then strips it, so choosing C:\Data gives
        ''' FileName C:\Data\any and Folder C:\Data. DefaultFolder is not used here.
        ''' </summary>
        Private Function ShowLegacyDialog(ByVal owner As IWin32Window) As DialogResult
            Using fileDialog As New OpenFileDialog()
                fileDialog.CheckFileExists = False
                fileDialog.CheckPathExists = True
                ' The only filter entry has an empty description and a GUID string as its pattern,
                ' so listed files are narrowed to that pattern while folders stay visible for
                ' navigation.
                fileDialog.Filter = "|" & Guid.Empty.ToString()
                fileDialog.FileName = "any"

                ' In VB a Nothing string equals String.Empty, so both are skipped here and the
                ' dialog chooses its own start folder.
                If Me.InitialFolder <> String.Empty Then
                    fileDialog.InitialDirectory = Me.InitialFolder
                End If

                fileDialog.Title = "Select Folder"
                fileDialog.ValidateNames = False

                If fileDialog.ShowDialog(owner) = DialogResult.OK Then
                    Me.Folder = Path.GetDirectoryName(fileDialog.FileName)

                    Return DialogResult.OK
                End If

                Return DialogResult.Cancel
            End Using
        End Function
#End Region

#Region "IDisposable Support"
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Holds the shell32 import, flag constants and COM declarations that OpenFolderDialog uses.
    ''' DebuggerStepThrough makes the debugger step over them.
    ''' </summary>
    <DebuggerStepThrough()>
    Friend NotInheritable Class NativeMethods
        ''' <summary>
        ''' The private constructor prevents instances; every member is Shared, a constant, or a
        ''' nested type.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Methods"
        ''' <summary>
        ''' PreserveSig:=True returns the HRESULT, so a folder that does not exist gives a failure
        ''' code for the S_OK checks instead of an exception.
        ''' </summary>
        <DllImport("shell32.dll", EntryPoint:="SHCreateItemFromParsingName", CharSet:=CharSet.Unicode, PreserveSig:=True)>
        Public Shared Function SHCreateItemFromParsingName(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszPath As String, ByVal pbc As IntPtr, <MarshalAs(UnmanagedType.LPStruct)> ByVal riid As Guid, <MarshalAs(UnmanagedType.Interface, IidParameterIndex:=2)> ByRef ppv As IShellItem) As Integer
        End Function
#End Region

#Region "Constants"
        ''' <summary>
        ''' These are the shell's FILEOPENDIALOGOPTIONS flags. Each is a single bit, so they combine
        ''' with Or.
        ''' </summary>
        Public Const FOS_PICKFOLDERS As UInteger = &H20UI
        Public Const FOS_FORCEFILESYSTEM As UInteger = &H40UI
        Public Const FOS_NOVALIDATE As UInteger = &H100UI
        Public Const FOS_NOTESTFILECREATE As UInteger = &H10000UI
        Public Const FOS_DONTADDTORECENT As UInteger = &H2000000UI

        ''' <summary>
        ''' Any nonzero HRESULT, whether a success or a failure code, fails these equality checks.
        ''' </summary>
        Public Const S_OK As UInteger = 0
        Public Const SIGDN_FILESYSPATH As UInteger = &H80058000UI
#End Region

#Region "Interfaces"
        ''' <summary>
        ''' ComImport interface members must stay in native vtable order, starting with Show from
        ''' IModalWindow. Inserting, removing or reordering a member shifts every later slot and
        ''' sends calls to the wrong native method. Show is the only member marked PreserveSig.
        ''' </summary>
        <ComImport()>
        <Guid("42F85136-DB7E-439C-85F1-E4075D135FC8")>
        <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IFileDialog
            <PreserveSig()> Function Show(<[In](), [Optional]()> ByVal hwndOwner As IntPtr) As UInteger
            Function SetFileTypes(<[In]()> ByVal cFileTypes As UInteger, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal rgFilterSpec As IntPtr) As UInteger
            Function SetFileTypeIndex(<[In]()> ByVal iFileType As UInteger) As UInteger
            Function GetFileTypeIndex(ByRef piFileType As UInteger) As UInteger
            Function Advise(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal pfde As IntPtr, ByRef pdwCookie As UInteger) As UInteger
            Function Unadvise(<[In]()> ByVal dwCookie As UInteger) As UInteger
            Function SetOptions(<[In]()> ByVal fos As UInteger) As UInteger
            Function GetOptions(ByRef fos As UInteger) As UInteger
            Sub SetDefaultFolder(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal psi As IShellItem)
            Function SetFolder(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal psi As IShellItem) As UInteger
            Function GetFolder(<MarshalAs(UnmanagedType.Interface)> ByRef ppsi As IShellItem) As UInteger
            Function GetCurrentSelection(<MarshalAs(UnmanagedType.Interface)> ByRef ppsi As IShellItem) As UInteger
            Function SetFileName(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String) As UInteger
            Function GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef pszName As String) As UInteger
            Function SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszTitle As String) As UInteger
            Function SetOkButtonLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszText As String) As UInteger
            Function SetFileNameLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszLabel As String) As UInteger
            Function GetResult(<MarshalAs(UnmanagedType.Interface)> ByRef ppsi As IShellItem) As UInteger
            Function AddPlace(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal psi As IShellItem, ByVal fdap As UInteger) As UInteger
            Function SetDefaultExtension(<[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal pszDefaultExtension As String) As UInteger
            Function Close(<MarshalAs(UnmanagedType.[Error])> ByVal hr As UInteger) As UInteger
            Function SetClientGuid(<[In]()> ByRef guid As Guid) As UInteger
            Function ClearClientData() As UInteger
            Function SetFilter(<MarshalAs(UnmanagedType.Interface)> ByVal pFilter As IntPtr) As UInteger
        End Interface

        ''' <summary>
        ''' The same ordering rule applies here: the five members follow IShellItem's vtable after
        ''' IUnknown.
        ''' </summary>
        <ComImport()>
        <Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE")>
        <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Friend Interface IShellItem
            Function BindToHandler(<[In]()> ByVal pbc As IntPtr, <[In]()> ByRef rbhid As Guid, <[In]()> ByRef riid As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef ppvOut As IntPtr) As UInteger
            Function GetParent(<MarshalAs(UnmanagedType.Interface)> ByRef ppsi As IShellItem) As UInteger
            Function GetDisplayName(<[In]()> ByVal sigdnName As UInteger, ByRef ppszName As IntPtr) As UInteger
            Function GetAttributes(<[In]()> ByVal sfgaoMask As UInteger, ByRef psfgaoAttribs As UInteger) As UInteger
            Function Compare(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal psi As IShellItem, <[In]()> ByVal hint As UInteger, ByRef piOrder As Integer) As UInteger
        End Interface
#End Region

#Region "Classes"
        ''' <summary>
        ''' The shell's File Open dialog (CLSID_FileOpenDialog); New makes it through COM.
        ''' </summary>
        <ComImport()>
        <Guid("DC1C5A9C-E88A-4DDE-A5A1-60F82A20AEF7")>
        <ClassInterface(ClassInterfaceType.None)>
        Friend Class FileOpenDialogRCW
        End Class
#End Region
    End Class
End Module
