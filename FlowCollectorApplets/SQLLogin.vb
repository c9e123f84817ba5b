' Wraps a SQL connection dialog for COM clients. Settings live in plain properties. Create builds
' the dialog from a connection string, and it must run before ShowDialog and Dispose, which both
' use m_Form. ShowDialog may add driver and auto-connect rows, shows the dialog, then copies the
' user's choices back into the properties. The class also converts connection strings between ADO
' and .NET form, and encrypts or decrypts a password with AES using a key derived from a
' passphrase and salt.
Imports QuataRo.Dialogs.SQLConnect
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.Cryptography
Imports QuataRo.Dialogs.Shared

''' <summary>
''' ComClass uses the three GUID constants below to register the class, its interface and its events
''' for COM.
''' </summary>
<ComClass(SQLLogin.ClassId, SQLLogin.InterfaceId, SQLLogin.EventsId), ComVisible(True)>
Public Class SQLLogin

    Public Const ClassId As String = "5f706963-f83a-494c-9170-e0c23cc8eb04"
    Public Const InterfaceId As String = "e13689a1-4ebc-4b69-9625-133973b73e22"
    Public Const EventsId As String = "41a74c4a-076f-4fce-9b1a-15241eeee14f"


    Dim _ConnectionString As String = String.Empty
    ''' <summary>
    ''' Stays empty until ShowDialog has run; it is filled there after the dialog's password has
    ''' been blanked.
    ''' </summary>
    Dim _ConnectionStringNoPassword As String = String.Empty
    Dim _AutoConnectVisible As Boolean = False
    Dim _DriverVisible As Boolean = False
    Dim _SavePassword As Boolean = False
    Dim _SavePasswordVisible As Boolean = True
    Dim _AutoConnect As Boolean = False
    Dim _TryAutoConnect As Boolean = False
    ''' <summary>
    ''' Used as the index into the driver combo built in ShowDialog: 0 SQL Server, 1 Sybase, 2 ODBC.
    ''' </summary>
    Dim _Driver As Integer = 0 'enumDatabaseDriver.SqlClient
    Dim _ServerName As String = "MyServer"
    Dim m_Form As SQLConnectDialog

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Public ReadOnly Property ConnectionStringNoPassword() As String
        Get
            Return _ConnectionStringNoPassword
        End Get
    End Property

    Public Property AutoConnectVisible() As Boolean
        Get
            Return _AutoConnectVisible
        End Get
        Set(ByVal value As Boolean)
            _AutoConnectVisible = value
        End Set
    End Property

    Public Property DriverVisible() As Boolean
        Get
            Return _DriverVisible
        End Get
        Set(ByVal value As Boolean)
            _DriverVisible = value
        End Set
    End Property

    Public Property SavePassword() As Boolean
        Get
            Return _SavePassword
        End Get
        Set(ByVal value As Boolean)
            _SavePassword = value
        End Set
    End Property

    Public Property SavePasswordVisible() As Boolean
        Get
            Return _SavePasswordVisible
        End Get
        Set(ByVal value As Boolean)
            _SavePasswordVisible = value
        End Set
    End Property

    Public Property AutoConnect() As Boolean
        Get
            Return _AutoConnect
        End Get
        Set(ByVal value As Boolean)
            _AutoConnect = value
        End Set
    End Property
    Public Property TryAutoConnect() As Boolean
        Get
            Return _TryAutoConnect
        End Get
        Set(ByVal value As Boolean)
            _TryAutoConnect = value
        End Set
    End Property
    Public Property Driver() As Integer
        Get
            Return _Driver
        End Get
        Set(ByVal value As Integer)
            _Driver = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property

    Public Function ToADO() As String
        ' The driver index is passed along with the connection string, so the ADO result can
        ' differ by driver.
        Return ConnectionStringConverter.NetToAdo(ConnectionString, Driver)
    End Function

    Public Sub FromAdo(ByVal ADOCnString As String)
        ConnectionString = ConnectionStringConverter.AdoToNet(ADOCnString)
    End Sub

    ''' <summary>
    ''' The parameter shadows the property, hence Me. m_Form is Nothing until this runs.
    ''' </summary>
    <ComVisible(True)> Public Sub Create(ByVal ConnectionString As String)
        Me.ConnectionString = ConnectionString

        m_Form = New SQLConnectDialog(ConnectionString)
    End Sub

    ''' <summary>
    ''' Initializes Tariscope Language
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitTariscopeLanguage()
        ' Any failure is swallowed and the UI language is left unchanged; a missing registry key
        ' makes OpenSubKey return Nothing, so GetValue then throws.
        Try

            Dim LanguageKey As String
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Siemens\Tariscope 2000\BR\General", False)
                ' String.Empty reads the key's default value; the fallback text is used when that
                ' value is absent.
                LanguageKey = key.GetValue(String.Empty, "English (United Kingdom)", Microsoft.Win32.RegistryValueOptions.None).ToString
            End Using

            LanguageManager.lm().ChangeUICulture(LanguageKey)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' PBKDF2 (Rfc2898DeriveBytes) turns passphrase and salt into the key and then the IV. With the
    ''' default 256-bit key and 128-bit block, the first 32 bytes are the key and the next 16 are
    ''' the IV. Decode must draw them in the same order. The salt must be at least 8 bytes, or the
    ''' constructor throws.
    ''' </summary>
    Public Function Encode(ByVal ActualPassword As String, ByVal Passphrase As String, ByVal salt As Byte()) As String

        Dim aesAlg As Aes = Aes.Create()

        Dim clearBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(ActualPassword)
        Dim msEncrypt As MemoryStream = New MemoryStream()
        Dim rfc As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(Passphrase, salt)
        ' KeySize / 8 yields a Double that is implicitly narrowed to Integer, e.g. 256 / 8 = 32.
        Dim csEncrypt As CryptoStream = New CryptoStream(msEncrypt, aesAlg.CreateEncryptor(rfc.GetBytes(aesAlg.KeySize / 8), rfc.GetBytes(aesAlg.BlockSize / 8)), CryptoStreamMode.Write)

        csEncrypt.Write(clearBytes, 0, clearBytes.Length)
        ' Closing the CryptoStream writes the final padded block; MemoryStream.ToArray still works
        ' after the stream is closed.
        csEncrypt.Close()

        Dim encryptedBytes As Byte() = msEncrypt.ToArray()
        msEncrypt.Close()

        Return Convert.ToBase64String(encryptedBytes)

    End Function

    ''' <summary>
    ''' Decode reverses Encode and needs the same passphrase and salt. A wrong one either throws
    ''' from the padding check or yields wrong text.
    ''' </summary>
    Public Function Decode(ByVal EncryptedString As String, ByVal Passphrase As String, ByVal salt As Byte()) As String

        Dim aesAlg As Aes = Aes.Create()

        Dim encryptedBytes As Byte() = Convert.FromBase64String(EncryptedString)

        Dim msDecrypt As MemoryStream = New MemoryStream(encryptedBytes)
        Dim rfc As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(Passphrase, salt)
        Dim csDecrypt As CryptoStream = New CryptoStream(msDecrypt, aesAlg.CreateDecryptor(rfc.GetBytes(aesAlg.KeySize / 8), rfc.GetBytes(aesAlg.BlockSize / 8)), CryptoStreamMode.Read)

        ' VB array bounds are inclusive, so the buffer is Length + 1 bytes; the plaintext is never
        ' longer than the ciphertext. Only the first `decrypted` bytes are turned back into text.
        Dim fromEncrypt As Byte() = New Byte(encryptedBytes.Length) {}
        Dim decrypted As Integer = csDecrypt.Read(fromEncrypt, 0, encryptedBytes.Length)
        csDecrypt.Close()
        msDecrypt.Close()
        Return System.Text.Encoding.UTF8.GetString(fromEncrypt, 0, decrypted)

    End Function


    Public Function ShowDialog() As Integer
        m_Form.SuspendLayout()

        ' Driver

        Dim cmb As New System.Windows.Forms.ComboBox
        With cmb
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The driver combo copies the size of the database-name combo so the two line up.
            .Size = New Size(m_Form.cmbDatabaseName.Size)

            With .Items
                .AddRange(New String() {"SQL Server", "Sybase", "ODBC"})
            End With
            ' A Driver outside 0..2 throws here. The combo is built even when hidden, so Driver
            ' reads back unchanged in that case.
            .SelectedIndex = Driver
        End With

        If DriverVisible = True Then

            ' Draw the dummy label
            Dim label As New System.Windows.Forms.Label
            With label
                .Text = String.Empty
                .Visible = True
                .AutoSize = True
            End With

            ' Create the panel.
            Dim panel As New System.Windows.Forms.Panel
            With panel
                .Visible = True
                ' The panel is 3 pixels taller than the combo to leave room below it.
                .Size = New Size(m_Form.Width, cmb.Height + 3)
            End With
            panel.Controls.Add(label)
            panel.Controls.Add(cmb)
            m_Form.LayoutTable.Controls.Add(panel)

            ' Adjust the Locations. We should start with cmb.
            cmb.Location = New Drawing.Point(m_Form.cmbDatabaseName.Location)
            label.Location = New Point(4, 6)

            ' Finally, increase the height of the form.
            m_Form.Height += (panel.Height + m_Form.LayoutTable.Margin.Top + m_Form.LayoutTable.Margin.Bottom)

        End If

        ' Auto Connect
        Dim chk As New System.Windows.Forms.CheckBox
        ' The checkbox is built even when hidden, so AutoConnect round-trips unchanged if
        ' AutoConnectVisible is False.
        With chk
            .Text = String.Empty
            .Visible = True
            .Checked = AutoConnect
            .AutoSize = True
        End With

        If AutoConnectVisible = True Then

            Dim panel As New System.Windows.Forms.Panel
            With panel
                .Visible = True
                .Size = New Size(m_Form.Width, chk.Height)
            End With
            panel.Controls.Add(chk)
            chk.Location = New Drawing.Point(m_Form.cmbDatabaseName.Location)

            m_Form.LayoutTable.Controls.Add(panel)


            ' Finally, increase the height of the form.
            m_Form.Height += (panel.Height + m_Form.LayoutTable.Margin.Top + m_Form.LayoutTable.Margin.Bottom)

        End If

        m_Form.ResumeLayout()
        m_Form.ConnectionInfo.ConnectionString = ConnectionString
        m_Form.TryAutoConnect = TryAutoConnect
        m_Form.DisposeConnection = True

        ' Hiding save-password only disables the checkbox; RememberPassword is still set from
        ' SavePassword below.
        If _SavePasswordVisible = False Then
            m_Form.chkSavePassword.Enabled = False
        End If

        m_Form.RememberPassword = SavePassword

        Dim R As DialogResult
        R = m_Form.ShowDialog()
        ' Results are copied back whatever R is, so Cancel also updates these properties.
        AutoConnect = chk.Checked
        Driver = cmb.SelectedIndex

        ' Order matters: ConnectionString is taken before the password is blanked, and
        ' _ConnectionStringNoPassword after.
        ConnectionString = m_Form.ConnectionInfo.ConnectionString
        m_Form.ConnectionInfo.Password = String.Empty

        _ConnectionStringNoPassword = m_Form.ConnectionInfo.ConnectionString

        _SavePassword = m_Form.RememberPassword

        ' DialogResult converts implicitly to Integer, e.g. OK is 1 and Cancel is 2.
        Return R
    End Function

    ''' <summary>
    ''' After this, m_Form is Nothing, so ShowDialog and another Dispose need a new Create first.
    ''' </summary>
    Public Sub Dispose()
        m_Form.Dispose()
        m_Form = Nothing
    End Sub


End Class
