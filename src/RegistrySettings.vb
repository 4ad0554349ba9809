' Persists the public fields of a derived class as values under a per-product key in the current
' user's registry hive, and also provides a local app data folder and form window state strings.
' The constructor creates and opens the key and reads a stored instance number. SaveSettings
' writes each public field whose name does not start with an underscore and stores a new random
' instance number, and LoadSettings reads the fields back. A non-forced save is skipped when the
' stored number differs from this object's number, meaning another save happened after this object
' was created or last saved.
Imports Microsoft.Win32

Public MustInherit Class RegistrySettings

    Private _ProductName As String
    Private ReadOnly _pathProducerAppData As String
    Private ReadOnly _pathProducerRegistry As String
    Private ReadOnly _pathProductName As String
    Private ReadOnly _producer As String = "dranotia"
    Private ReadOnly _UserRegKey As String
    Dim ActiveSettingsInstance As Integer

    ''' <summary>
    ''' The underscore prefix keeps this public field out of the reflection loops that save and load
    ''' settings.
    ''' </summary>
    Public ReadOnly _RegKey As RegistryKey

    ''' <summary>
    ''' Setting Nothing deletes the value, and a missing value is ignored. Booleans and integers are
    ''' stored as DWORD values, strings as String values, and any other type throws. The getter
    ''' returns Nothing for a missing name.
    ''' </summary>
    Default Public Property Item(ByVal name As String) As Object
        Set(ByVal value As Object)
            If value Is Nothing Then
                Try
                    _RegKey.DeleteValue(name)
                Catch
                End Try
                Return
            End If
            Dim vk As RegistryValueKind
            If TypeOf value Is Boolean Then
                vk = RegistryValueKind.DWord
            ElseIf TypeOf value Is String Then
                vk = RegistryValueKind.String
            ElseIf TypeOf value Is Integer Then
                vk = RegistryValueKind.DWord
            Else
                Throw New Exception("Type not supported in Windows Registry: " & value.GetType.FullName)
            End If
            _RegKey.SetValue(name, value, vk)
        End Set
        Get
            Return _RegKey.GetValue(name, Nothing)
        End Get
    End Property

    Private _UserLocalAppData As String
    Public ReadOnly Property UserLocalAppData() As String
        Get
            If _UserLocalAppData Is Nothing Then
                ' The path is built on first access and the folder is created then, so callers can
                ' write to it at once.
                _UserLocalAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & _pathProducerAppData & _pathProductName
                IO.Directory.CreateDirectory(_UserLocalAppData)
            End If
            Return _UserLocalAppData
        End Get
    End Property

    ''' <summary>
    ''' useProducerKey adds the producer key to the registry path and useProducerFolder adds the
    ''' producer folder to the app data path. For example, product "Player" with the defaults gives
    ''' Software\dranotia\Player.
    ''' </summary>
    Protected Sub New(ByVal productName As String, Optional ByVal useProducerKey As Boolean = True, Optional ByVal useProducerFolder As _
    Boolean = False)
        _ProductName = productName
        _pathProducerAppData = If(useProducerFolder, "\" + _producer, String.Empty)
        _pathProducerRegistry = If(useProducerKey, "\" + _producer, String.Empty)
        _pathProductName = "\" + _ProductName
        _UserRegKey = "Software" + _pathProducerRegistry + _pathProductName
        ' CreateSubKey makes sure the key exists, and the key is then reopened writable for the
        ' indexer.
        Registry.CurrentUser.CreateSubKey(_UserRegKey).Close()
        _RegKey = Registry.CurrentUser.OpenSubKey(_UserRegKey, True)
        ' When no number is stored, the parse fails and the instance number stays 0.
        Integer.TryParse(Item("ActiveSettingsInstance"), ActiveSettingsInstance)
    End Sub

    Public Function SerializeFormState(ByVal f As Form) As String
        ' A normal window at top 0 that touches the left edge or the working area's right edge
        ' gives an empty string, which RestoreFormState treats as no saved state.
        If f.WindowState = FormWindowState.Normal AndAlso f.DesktopBounds.Top = 0 AndAlso (f.DesktopBounds.Left = 0 OrElse f.DesktopBounds.Right = Screen.GetWorkingArea(f).Right) Then Return String.Empty
        ' For example, a normal window at (100, 50) sized 800×600 gives "0 100 50 800 600".
        Return String.Join(" ", CStr(CInt(f.WindowState)), CStr(f.Location.X), CStr(f.Location.Y), CStr(f.Size.Width), CStr(f.Size.Height))
    End Function

    Public Sub RestoreFormState(ByVal state As String, ByVal f As Form)
        Select Case state
            Case Is = String.Empty
                Exit Sub
        End Select
        Dim s As String() = state.Split(" "c)
        ' A minimized state (1) matches neither case and falls through, so the window becomes
        ' normal with its current bounds.
        Select Case CInt(s(0))
            Case FormWindowState.Maximized
                f.WindowState = FormWindowState.Maximized
                Exit Sub
            Case FormWindowState.Normal
                f.Location = New Point(s(1), s(2))
                f.Size = New Size(s(3), s(4))
        End Select
        f.WindowState = FormWindowState.Normal
    End Sub

    Public Sub SaveSettings(Optional ByVal force As Boolean = False)
        If force = False Then
            Dim storedInstance As Integer = Item("ActiveSettingsInstance")
            ' A missing stored value reads as 0, which counts as false, so the save goes ahead. A
            ' nonzero value that differs from ours skips the save.
            If storedInstance AndAlso storedInstance <> ActiveSettingsInstance Then
                Exit Sub
            End If
        End If

        For Each f As System.Reflection.FieldInfo In Me.GetType().GetFields
            If f.Name.Chars(0) = "_"c Then Continue For
            Item(f.Name) = f.GetValue(Me)
        Next
        ' A new random number marks this object as the latest writer for the checks in later
        ' saves.
        ActiveSettingsInstance = New Random().Next(1, Integer.MaxValue)
        Item("ActiveSettingsInstance") = ActiveSettingsInstance
        ' Written to disk now, so that a process started next reads these values.
        _RegKey.Flush()
    End Sub

    Public Sub LoadSettings()
        For Each f As System.Reflection.FieldInfo In Me.GetType().GetFields
            If f.Name.Chars(0) = "_"c Then Continue For
            Dim t As Object = Item(f.Name)
            If t Is Nothing Then Continue For
            Try
                If f.FieldType.Equals(GetType(Boolean)) Then
                    ' Booleans come back as DWORD integers, so 1 maps to True and any other number
                    ' to False.
                    t = (CInt(t) = 1)
                End If
                ' A value that can't be assigned to the field throws, and that field alone is
                ' skipped.
                f.SetValue(Me, t)
            Catch ex As Exception
            End Try
        Next
    End Sub

End Class
