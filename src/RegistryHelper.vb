''' <summary>
''' Reads, writes and deletes values under HKEY_CURRENT_USER at keyValue plus a section name,
''' creating missing keys on the way and logging each creation or deletion. registryKeyValue must be
''' set before any other call. The section is appended with no separator, so the prefix must end
''' with a backslash, as REGISTRY_KEY does. registryRead also writes the default back whenever the
''' key or value is missing, so reading a setting for the first time makes it persistent.
''' </summary>
Module RegistryHelper
    Private keyValue As String
    Public Property registryKeyValue() As String
        Get
            Return keyValue
        End Get
        Set(ByVal Value As String)
            keyValue = Value
        End Set
    End Property


    ''' <summary>
    ''' The subkey is opened writable because a missing value is filled in with DefaultValue. The
    ''' returned Object keeps the registry type, so a default passed as Integer is stored and read
    ''' back as a DWORD.
    ''' </summary>
    Function registryRead(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Object) As Object
        'windows API25 FAQ http://pinvoke.net/default.aspx/advapi32.regqueryvalue
        Dim RootWin2 As String
        Dim regKeyRead As Microsoft.Win32.RegistryKey

        RootWin2 = keyValue + Section
        regKeyRead = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
        If regKeyRead Is Nothing Then
            ' se la chiave o la sezione non esiste, la crea e assegna il default
            My.Computer.Registry.CurrentUser.CreateSubKey(RootWin2).Close()
            regKeyRead = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
            regKeyRead.SetValue(Key, DefaultValue)
            regKeyRead.Close()
            My.Computer.Registry.CurrentUser.Close()
            Log.logMsg(Log.MessageType.WARNING, "REG: created new key [" + Section + "] [" + Key + " / " + DefaultValue.ToString + "].")
            Return DefaultValue
        Else
            If regKeyRead.GetValue(Key) Is Nothing Then
                regKeyRead.SetValue(Key, DefaultValue)
                My.Computer.Registry.CurrentUser.Flush()
                Log.logMsg(Log.MessageType.WARNING, "REG: created new key [" + Section + "] [" + Key + "] value [" + DefaultValue.ToString + "].")
            End If
            ' The default passed here covers the value disappearing between the check and the
            ' read.
            registryRead = regKeyRead.GetValue(Key, DefaultValue)
            regKeyRead.Close()
        End If
    End Function

    Sub registryWrite(ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        Dim RootWin2 As String
        Dim regKeyWrite As Microsoft.Win32.RegistryKey

        ' Unlike registryRead, this overwrites any existing value and never reads it first.
        RootWin2 = keyValue & Section
        regKeyWrite = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)

        If regKeyWrite Is Nothing Then
            ' se la chiave o la sezione non esiste, la crea e assegna il default
            My.Computer.Registry.CurrentUser.CreateSubKey(RootWin2).Close()
            regKeyWrite = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
            regKeyWrite.SetValue(Key, Value)
            My.Computer.Registry.CurrentUser.Close()
            Log.logMsg(Log.MessageType.WARNING, "REG: created new key [" + Section + "] [" + Key + "] value [" + Value.ToString + "].")
        Else
            regKeyWrite.SetValue(Key, Value)
            My.Computer.Registry.CurrentUser.Close()
        End If
        regKeyWrite.Close()
    End Sub

    ''' <summary>
    ''' With Section omitted, the whole tree under keyValue is removed and Key is ignored. With
    ''' Section and Key given, only that value is deleted, and the False argument means a missing
    ''' value raises no error. With Section alone, DeleteSubKey throws if the section has child
    ''' keys, and the catch logs that as an error.
    ''' </summary>
    Sub registryDelete(Optional ByVal Section As String = Nothing, Optional ByVal Key As String = Nothing)
        'http://msdn.microsoft.com/en-us/library/microsoft.win32.registry.currentuser()
        Dim RootWin2 As String
        Dim deleteKey As Microsoft.Win32.RegistryKey

        RootWin2 = keyValue + Section

        Try
            deleteKey = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)

            If deleteKey Is Nothing Then
                Exit Sub ' non esiste la sezione, quindi non c'è nulla da cancellare
            End If

            If Section IsNot Nothing Then
                If Key IsNot Nothing Then
                    deleteKey.DeleteValue(Key, False)
                    Log.logMsg(Log.MessageType.WARNING, "REG: deleted key: [" + Section + "] [" + Key + "].")
                Else
                    My.Computer.Registry.CurrentUser.DeleteSubKey(RootWin2)
                    Log.logMsg(Log.MessageType.WARNING, "REG: deleted key: [" + Section + "].")
                End If
            Else
                'per cancellare tutto il contenuto della sezione senza il nome della sezione
                My.Computer.Registry.CurrentUser.DeleteSubKeyTree(RootWin2)
                Log.logMsg(Log.MessageType.WARNING, "REG: deleted all key: [" + RootWin2 + "].")
            End If
            deleteKey.Close()
            My.Computer.Registry.CurrentUser.Close()
        Catch ex As Exception
            Log.logMsg(Log.MessageType.ERRORS, "REG: delete failed [" + RootWin2 + "] [" + ex.Message + "].")
        End Try
    End Sub

    ''' <summary>
    ''' Same create-then-set sequence as registryWrite, with the value typed as String, so it is
    ''' stored as REG_SZ.
    ''' </summary>
    Private Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim RootWin2 As String
        Dim regKeyWrite As Microsoft.Win32.RegistryKey

        RootWin2 = keyValue + Section
        regKeyWrite = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
        If regKeyWrite Is Nothing Then
            ' se la chiave o la sezione non esiste, la crea e assegna il default
            My.Computer.Registry.CurrentUser.CreateSubKey(RootWin2)
            My.Computer.Registry.CurrentUser.Close()
            regKeyWrite = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
            Log.logMsg(Log.MessageType.WARNING, "REG: created new key: [" + Section + "] [" + Key + "] value [" + Value + "].")
        End If
        regKeyWrite.SetValue(Key, Value)
        My.Computer.Registry.CurrentUser.Close()
    End Sub

    ''' <summary>
    ''' Integer counterpart of WriteString: SetValue stores the value as a DWORD.
    ''' </summary>
    Private Sub WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Integer)
        Dim RootWin2 As String
        Dim regKeyWrite As Microsoft.Win32.RegistryKey

        RootWin2 = keyValue + Section
        regKeyWrite = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
        If regKeyWrite Is Nothing Then
            ' se la chiave o la sezione non esiste, la crea e assegna il default
            My.Computer.Registry.CurrentUser.CreateSubKey(RootWin2)
            My.Computer.Registry.CurrentUser.Close()
            regKeyWrite = My.Computer.Registry.CurrentUser.OpenSubKey(RootWin2, True)
            Log.logMsg(Log.MessageType.WARNING, "REG: created new key [" + Section + "] [" + Key + "] value [" + Value.ToString + "].")
        End If
        regKeyWrite.SetValue(Key, Value)
        My.Computer.Registry.CurrentUser.Close()
    End Sub

End Module
