' Provides typed settings storage under a HKEY_LOCAL_MACHINE subkey chosen by a derived class,
' plus a fixed test email message. When ShouldWrite is True, the Write methods store values in the
' registry at once and reads go straight to it. When ShouldWrite is False, writes are staged in
' dirObject, or in dirobjShouldEncrypt for values that must be encrypted, and reads prefer those
' staged values until WriteAll persists them. Typed readers and writers convert values through
' strings, using the DateFMT formats for dates and times. Their value names default to the calling
' member's name, so a property can read and write itself without naming its key.
Namespace Reg
    Public Class TestMessage
        Implements CR.Emails.IMessage

        Private _sitename As String
        Private _destination As String
        Private _application As String

        Public Sub New(ByVal sitename As String, ByVal destination As String, ByVal application As String)
            _sitename = sitename
            _destination = destination
            _application = application
        End Sub

        ''' <summary>
        ''' Each get returns a new one-element list, so adding to the returned list does not change
        ''' the message. Setting the property throws.
        ''' </summary>
        Public Property DestinationList As List(Of String) Implements Emails.IMessage.DestinationList
            Get
                Return New List(Of String) From {_destination}
            End Get
            Set(value As List(Of String))
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property Subject As String Implements Emails.IMessage.Subject
            Get
                Return _sitename & " - " & _application & " " & "Test message "
            End Get
            Set(value As String)

            End Set
        End Property

        Public Property Footer As String Implements Emails.IMessage.Footer
            Get
                Return "This is only test message. Don't panic." & vbCrLf & "Do not reply as it's only a test."
            End Get
            Set(value As String)
                Throw New NotImplementedException()
            End Set
        End Property

        Private _MessageSent As Boolean

        Public Property MessageSent As Boolean Implements Emails.IMessage.MessageSent
            Get
                Return _MessageSent
            End Get
            Set(value As Boolean)
                _MessageSent = value
            End Set
        End Property


        ''' <summary>
        ''' Always returns a new empty list, and assignments are discarded, so this message never
        ''' carries attachments.
        ''' </summary>
        Public Property AtachmentObjects As List(Of Emails.IAttachmentCreator) Implements Emails.IMessage.AtachmentObjects
            Get
                Return New List(Of Emails.IAttachmentCreator)
            End Get
            Set(value As List(Of Emails.IAttachmentCreator))

            End Set
        End Property
    End Class

    Public MustInherit Class RegAccessLocalMachine
        Inherits ValidatingObject
        ''' <summary>
        ''' Decides whether values go to the registry immediately (True) or are staged in the
        ''' dictionaries until WriteAll (False).
        ''' </summary>
        Public ShouldWrite As Boolean = True
        ''' <summary>
        ''' Holds the key handle from the most recent write; each write opens it again with
        ''' CreateSubKey.
        ''' </summary>
        Private CurrentKey As Microsoft.Win32.RegistryKey
        ''' <summary>
        ''' Staged plain values, plus values cached by Read while ShouldWrite is False. A cached
        ''' entry may be Nothing.
        ''' </summary>
        Protected dirObject As New Dictionary(Of String, Object)
        ''' <summary>
        ''' Staged values that are still plaintext. WriteAll encrypts them before storing.
        ''' </summary>
        Protected dirobjShouldEncrypt As New Dictionary(Of String, String)
        Protected MustOverride ReadOnly Property RegPath As String
        Protected Sub New()

        End Sub
        ''' <summary>
        ''' Opens the path read-only, so unlike the read and write helpers it never creates the
        ''' subkey.
        ''' </summary>
        Public Function RegPathExists() As Boolean
            Return Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegPath, False) IsNot Nothing
        End Function


        ''' <summary>
        ''' Accepts a value stored as a string or as bytes, which are decoded as ASCII text. A
        ''' missing value, or a value of any other type, gives "".
        ''' </summary>
        Private Function DecryptFromReg(ByVal KeyName As String) As String
            Dim val1 = ReadFromReg(KeyName)
            Dim sVALUE As String
            If val1 Is Nothing Then Return ""
            If val1.GetType() Is GetType(String) Then
                sVALUE = CStr(val1)
            ElseIf val1.GetType() Is GetType(Byte()) Then
                sVALUE = System.Text.Encoding.ASCII.GetString(DirectCast(val1, Byte()))
            End If

            Dim ben = New CR.Encryption.BasicEncryter()

            If sVALUE IsNot Nothing Then
                Return ben.Decrypt(sVALUE)
            Else
                Return ""
            End If


        End Function


        ''' <summary>
        ''' CreateSubKey needs write access to HKLM. If it throws, the path is opened read-only
        ''' instead. A missing value, or a path that cannot be opened, returns Nothing.
        ''' </summary>
        Private Function ReadFromReg(ByVal KeyName As String) As Object
            Dim key As Microsoft.Win32.RegistryKey
            Try
                key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
            Catch ex As Exception
                key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegPath, False)
            End Try
            If key Is Nothing Then Return Nothing
            Return key.GetValue(KeyName)
        End Function

        ''' <summary>
        ''' With ShouldWrite True, defaultval is ignored and a missing value comes back as Nothing,
        ''' so the typed readers apply their own defaults. With ShouldWrite False, the first call
        ''' caches the registry value even if it is Nothing. A later call that finds a cached
        ''' Nothing reads again and caches defaultval if the value is still missing. WriteAll then
        ''' writes that cached default to the registry.
        ''' </summary>
        Protected Function Read(ByVal KeyName As String, ByVal defaultval As Object) As Object
            If ShouldWrite Then
                Return ReadFromReg(KeyName)
            Else
                Dim sval As Object

                If Not dirObject.ContainsKey(KeyName) Then
                    sval = ReadFromReg(KeyName)
                    If Not dirObject.ContainsKey(KeyName) Then
                        dirObject.Add(KeyName, sval)
                    End If

                ElseIf dirObject(KeyName) Is Nothing Then
                    sval = ReadFromReg(KeyName)

                    If sval Is Nothing Then

                        sval = defaultval
                    End If

                    dirObject(KeyName) = sval
                Else
                    sval = dirObject(KeyName)
                End If
                Return sval


            End If


        End Function


        ''' <summary>
        ''' With ShouldWrite True, this returns the decrypted registry text without applying
        ''' defaultval, so a missing value gives "". With ShouldWrite False, a value staged by
        ''' WriteEncrypted wins over the registry, and an empty result falls back to defaultval.
        ''' Nothing read here is cached.
        ''' </summary>
        Protected Function ReadEncrypted(Optional ByVal defaultval As String = "", <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As String
            If ShouldWrite Then Return DecryptFromReg(KeyName)

            Dim sval As String = ""
            If dirobjShouldEncrypt.ContainsKey(KeyName) Then


                sval = dirobjShouldEncrypt(KeyName)
            Else

                sval = DecryptFromReg(KeyName)
            End If

            If sval = "" Then
                Return defaultval
            Else
                Return sval
            End If


        End Function

        ''' <summary>
        ''' Read returns an Object that is converted to String on assignment. A missing value
        ''' becomes "" and falls back to defaultval.
        ''' </summary>
        Protected Function ReadString(Optional ByVal defaultval As String = "", <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As String
            Dim sval As String = Read(KeyName, defaultval)

            If sval <> "" Then

                Return sval
            Else
                Return defaultval
            End If
        End Function

        ''' <summary>
        ''' If the cached default comes back as a Date, its text may not match DateFMT.LongDate.
        ''' Either way the result is defaultval: a successful parse yields that same date, and a
        ''' failed one returns defaultval.
        ''' </summary>
        Protected Function ReadLongDate(Optional ByVal defaultval As Date = DateNotSet, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As DateTime
            Dim sval As String = Read(KeyName, defaultval)

            If sval <> "" Then
                Dim res As DateTime
                If DateTime.TryParseExact(sval, DateFMT.LongDate, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, res) Then
                    Return res
                Else
                    Return defaultval
                End If
            Else
                Return defaultval
            End If
        End Function

        Protected Function ReadShortDate(Optional ByVal defaultval As Date = DateNotSet, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As DateTime
            Dim sval As String = Read(KeyName, defaultval)
            If sval <> "" Then
                Dim res As DateTime
                If DateTime.TryParseExact(sval, DateFMT.ShortDate, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, res) Then
                    Return res
                Else
                    Return defaultval
                End If
            Else
                Return defaultval
            End If
        End Function


        ''' <summary>
        ''' Only TimeOfDay of the parsed value is returned, so any whole days in a stored span are
        ''' lost.
        ''' </summary>
        Protected Function ReadShortTime(Optional ByVal defaultval As TimeSpan = Nothing, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As TimeSpan
            ' The default goes in as the text WriteShortTime stores, which the cache may hand back.
            Dim sval As String = Read(KeyName, Format(Today + defaultval, DateFMT.ShortTime))
            If sval <> "" Then
                Dim res As DateTime
                If DateTime.TryParseExact(sval, DateFMT.ShortTime, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, res) Then
                    Return res.TimeOfDay
                Else
                    Return defaultval
                End If
            Else
                Return defaultval
            End If
        End Function


        ''' <summary>
        ''' CLng rounds fractional text to even, so "12.5" reads as 12 and "12.6" as 13. Text that
        ''' cannot be converted, such as "abc", returns defaultval.
        ''' </summary>
        Protected Function ReadLong(Optional ByVal defaultval As Long = -1, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As Long
            Dim sval As String = Read(KeyName, defaultval)
            If sval <> "" Then
                Try
                    Return CLng(sval)
                Catch ex As Exception
                    Return defaultval
                End Try
            Else
                Return defaultval
            End If
        End Function

        ''' <summary>
        ''' CBool accepts "True" and "False" in any letter case, as well as numeric text, where "0"
        ''' is False and any other number is True. Other text, such as "yes", throws and gives
        ''' defaulval.
        ''' </summary>
        Protected Function ReadBool(Optional ByVal defaulval As Boolean = False, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As Boolean
            Dim sval As String = Read(KeyName, defaulval)
            If sval <> "" Then
                Try
                    Return CBool(sval)
                Catch ex As Exception
                    Return defaulval
                End Try
            Else
                Return defaulval
            End If
        End Function


        ''' <summary>
        ''' IsNumeric screens out text that is not a number. The Try still catches a conversion that
        ''' passes the check but fails, returning defaulval.
        ''' </summary>
        Protected Overridable Function ReadSingle(Optional ByVal defaulval As Single = -1, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As Single
            Dim sval As String = Read(KeyName, defaulval)
            If IsNumeric(sval) Then
                Try
                    Return sval
                Catch ex As Exception
                    Return defaulval

                End Try
            Else
                Return defaulval
            End If
        End Function
        ''' <summary>
        ''' Numeric text outside the Integer range, e.g. "3000000000", passes IsNumeric but
        ''' overflows on conversion and returns defaulval. Fractional text rounds to even, so "2.5"
        ''' gives 2.
        ''' </summary>
        Protected Overridable Function ReadInt(Optional ByVal defaulval As Integer = -1, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As Integer
            Dim sval As String = Read(KeyName, defaulval)
            If IsNumeric(sval) Then
                Try
                    Return sval
                Catch ex As Exception
                    Return defaulval

                End Try
            Else
                Return defaulval
            End If
        End Function

        ''' <summary>
        ''' Enum.Parse is case-sensitive and also accepts the numeric value as text. A missing
        ''' value, or a name that is not defined, returns defaulval. The result is boxed as Object,
        ''' so callers must cast it.
        ''' </summary>
        Protected Overridable Function ReadEnum(Of t)(Optional ByVal defaulval As Object = Nothing, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal KeyName As String = Nothing) As Object
            Dim stype As String = Read(KeyName, defaulval)
            Try
                Return CType([Enum].Parse(GetType(t), stype), t)
            Catch ex As Exception
                Return defaulval
            End Try
        End Function

        ''' <summary>
        ''' Default for the date readers when no default is given.
        ''' </summary>
        Private Const DateNotSet As Date = #1/1/1900#


        Private Function GetEncryptedString(ByVal value As String) As String
            Dim ben = New CR.Encryption.BasicEncryter()
            Return ben.Encrypt(value)
        End Function


        ''' <summary>
        ''' Inserts or overwrites the staged value for keyName.
        ''' </summary>
        Private Sub SetObject(ByVal keyName As String, ByVal Value As Object)


            If dirObject.ContainsKey(keyName) Then
                dirObject(keyName) = Value
            Else
                dirObject.Add(keyName, Value)
            End If

        End Sub

        ''' <summary>
        ''' Creates the subkey if needed and skips Nothing values, so cached misses from Read are
        ''' never written. It ignores ShouldWrite and always writes at once.
        ''' </summary>
        Protected Sub Writetoreg(ByVal KeyName As String, ByVal Value As Object)
            CurrentKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
            If Value IsNot Nothing Then
                CurrentKey.SetValue(KeyName, Value)
            End If

        End Sub

        ''' <summary>
        ''' Writes straight to the registry whatever ShouldWrite is. A Nothing array is stored as an
        ''' empty binary value.
        ''' </summary>
        Protected Sub WriteBytes(ByVal Value() As Byte, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            CurrentKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
            If Value Is Nothing Then Value = {}
            CurrentKey.SetValue(Keyname, Value)
        End Sub

        ''' <summary>
        ''' Adds Today to the span so it can be formatted as a time, e.g. 1 hour 30 minutes becomes
        ''' 01:30 on today's date, formatted with DateFMT.ShortTime.
        ''' </summary>
        Protected Sub WriteShortTime(ByVal Value As TimeSpan, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            Dim sval = Format(Today + Value, DateFMT.ShortTime)
            Write(sval, Keyname)
        End Sub
        Protected Sub WriteLongDate(ByVal Value As Date, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            Dim sval = Format(Value, DateFMT.LongDate)
            Write(sval, Keyname)
        End Sub
        Protected Sub WriteShortDate(ByVal Value As Date, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            Dim sval = Format(Value, DateFMT.ShortDate)
            Write(sval, Keyname)
        End Sub

        Protected Sub WriteString(ByVal Value As String, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            Write(Value, Keyname)
        End Sub


        ''' <summary>
        ''' When ShouldWrite is False, the staged value is what Read returns for this key until
        ''' WriteAll stores it.
        ''' </summary>
        Protected Sub Write(ByVal Value As String, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            If ShouldWrite Then
                CurrentKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
                CurrentKey.SetValue(Keyname, Value)
            Else
                SetObject(Keyname, Value)
            End If
        End Sub
        ''' <summary>
        ''' Stores the enum name from ToString, which ReadEnum parses back. Value must not be
        ''' Nothing.
        ''' </summary>
        Protected Sub WriteEnum(ByVal Value As Object, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            Write(Value.ToString, Keyname)
        End Sub


        ''' <summary>
        ''' Stores a byte array as a binary registry value, or stages it like the string overload
        ''' when ShouldWrite is False.
        ''' </summary>
        Protected Sub Write(ByVal Value() As Byte, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)
            If ShouldWrite Then
                CurrentKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(RegPath)
                CurrentKey.SetValue(Keyname, Value)
            Else
                SetObject(Keyname, Value)
            End If
        End Sub

        ''' <summary>
        ''' The value is converted to String on assignment and stays plaintext until WriteAll
        ''' encrypts it.
        ''' </summary>
        Protected Overridable Sub SetEncryptedObject(keyName As String, Value As Object)


            If dirobjShouldEncrypt.ContainsKey(keyName) Then
                dirobjShouldEncrypt(keyName) = Value
            Else
                dirobjShouldEncrypt.Add(keyName, Value)
            End If

        End Sub


        ''' <summary>
        ''' Plain values are written first and encrypted ones second, so a key staged in both
        ''' dictionaries ends up holding the encrypted text. The dictionaries are not cleared, so a
        ''' later call writes the same values again.
        ''' </summary>
        Public Overridable Sub WriteAll()
            For Each Key In dirObject.Keys
                Writetoreg(Key, dirObject(Key))
            Next
            For Each Key In dirobjShouldEncrypt.Keys
                Dim value = dirobjShouldEncrypt(Key)
                Writetoreg(Key, GetEncryptedString(value))
            Next
        End Sub

        ''' <summary>
        ''' With ShouldWrite False, only plaintext is staged here. ReadEncrypted returns it
        ''' directly, and encryption happens in WriteAll.
        ''' </summary>
        Protected Overridable Sub WriteEncrypted(ByVal Value As String, <Runtime.CompilerServices.CallerMemberName()> Optional ByVal Keyname As String = Nothing)

            If ShouldWrite Then
                Writetoreg(Keyname, GetEncryptedString(Value))
            Else
                SetEncryptedObject(Keyname, Value)
            End If
        End Sub

    End Class

End Namespace
