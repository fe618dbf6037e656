' Loads and saves application settings by mapping the browsable properties of registered option
' objects onto entries in an AMS.Profile store. Each property's Category becomes the section name
' and its DisplayName the entry name. There are two independent sets: private options, stored in
' the registry or in an INI, XML or Config file whose name is built from a path and the program
' name, and global options, stored in a file named directly by GlobalFileName. InitializePrivate
' or InitializeGlobal must run first to create the profile and read values into the objects. After
' that, ReadUserChanges and SaveUserChanges re-read or write the private set, and a recursive set
' of type-dispatching helpers converts each value to and from its stored form.
Imports AMS.Profile
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Globalization


Namespace Config
Public Class ProgramOptions
    ''' <summary>
    ''' Option objects for the global store. Each one is looked up by its exact runtime type, and
    ''' its browsable properties are read from the global profile.
    ''' </summary>
    Dim GlobalConfigList As New Generic.List(Of Object)
    ''' <summary>
    ''' Used unchanged as the global profile's Name, so it must already hold the full file path.
    ''' Unlike the private settings, nothing derives it from the program name or adds an extension.
    ''' </summary>
    Public Property GlobalFileName As String
    ''' <summary>
    ''' Option objects for the private store. They are read by InitializePrivate and ReadUserChanges
    ''' and written by SaveUserChanges.
    ''' </summary>
    Dim PrivatConfigList As New Generic.List(Of Object)
    ''' <summary>
    ''' Backing store for private options. Only this enum offers the registry. None creates no
    ''' profile at all.
    ''' </summary>
    Enum OptTypePrivate
        None
        OptTypeIni
        OptTypeReg
        OptTypeXML
        OptTypeConf
    End Enum
    ''' <summary>
    ''' Backing store for global options, which are file-based only.
    ''' </summary>
    Enum OptTypeGlobal
        None
        OptTypeIni
        OptTypeXML
        OptTypeConf
    End Enum

    ''' <summary>
    ''' The program name becomes the registry subkey or the base file name of the private store.
    ''' </summary>
    Public Sub New(ProgramName As String)
        _ProgName = ProgramName
    End Sub
    Dim _ProgName As String = ""
    Public ReadOnly Property ProgramName As String
        Get
            Return _ProgName
        End Get
    End Property

    Dim _PrivateOptType As OptTypePrivate
    Dim _PrivatInitialized As Boolean = False
    ''' <summary>
    ''' Changes are ignored once the global options have been read successfully, so the store type
    ''' cannot change under a live profile.
    ''' </summary>
    Public Property GlobalOptType As OptTypeGlobal
        Get
            Return _GlobalOptType
        End Get
        Set(ByVal value As OptTypeGlobal)
            If Not _GlobalInitialized Then
                _GlobalOptType = value
            End If
        End Set
    End Property
    Dim _GlobalOptType As OptTypeGlobal
    Dim _GlobalInitialized As Boolean = False

    Public ReadOnly Property GlobalInitialized As Boolean
        Get
            Return _GlobalInitialized
        End Get
    End Property
    Public ReadOnly Property GlobalError As String
        Get
            Return _ErrGlobalString
        End Get
    End Property
    ''' <summary>
    ''' Locked after a successful InitializePrivate, like PrivatePath, because both decide which
    ''' profile was created.
    ''' </summary>
    Public Property PrivateOptType As OptTypePrivate
        Get
            Return _PrivateOptType
        End Get
        Set(ByVal value As OptTypePrivate)
            If Not _PrivatInitialized Then
                _PrivateOptType = value
            End If
        End Set
    End Property

    Private _PrivatePath As String = ""
    Private _PrivateFileName As String = ""
    Private _PrivateRegKey As String = ""

    ''' <summary>
    ''' Registry and None stores have no file, so they report an empty name whatever the field
    ''' holds.
    ''' </summary>
    Public ReadOnly Property PrivateFileName As String
        Get
            Select Case (_PrivateOptType)
                Case OptTypePrivate.None, OptTypePrivate.OptTypeReg
                    Return ""
                Case Else
                    Return _PrivateFileName
            End Select

        End Get
    End Property
    ''' <summary>
    ''' Acts as a directory for file stores and as a key path under the current user for the
    ''' registry store. It is ignored after a successful initialization.
    ''' </summary>
    Public Property PrivatePath As String
        Get
            Return _PrivatePath
        End Get
        Set(ByVal value As String)
            If Not _PrivatInitialized Then
                _PrivatePath = value
            End If
        End Set
    End Property
    Public ReadOnly Property PrivateInitialized As Boolean
        Get
            Return _PrivatInitialized
        End Get
    End Property
    Public ReadOnly Property PrivateError As String
        Get
            Return _ErrPrivateString
        End Get
    End Property
    ''' <summary>
    ''' Both profiles are created by the Initialize methods and are Nothing until then. Every read
    ''' and save uses them.
    ''' </summary>
    Private _PrivateProfile As Profile
    Private _GlobalProfile As Profile
    Private _ErrPrivateString As String = ""
    Private _ErrGlobalString As String = ""

    ''' <summary>
    ''' Matches the exact runtime type only, so subclasses do not match. The first match in the list
    ''' wins, and Nothing is returned when no object of that type was added.
    ''' </summary>
    Public Function GetPrivateOptionByType(type As Type) As Object
        Dim opt As Object = Nothing
        For Each act As Object In PrivatConfigList
            If act.GetType() Is type Then
                opt = act
                Exit For
            End If
        Next
        Return opt
    End Function

    Public Function GetGlobalOptionByType(type As Type) As Object
        Dim opt As Object = Nothing
        For Each act As Object In GlobalConfigList
            If act.GetType() Is type Then
                opt = act
                Exit For
            End If
        Next
        Return opt
    End Function
    ''' <summary>
    ''' Does not clear the private initialized flag. InitializePrivate returns early once it has
    ''' succeeded, so a newly added object is only read by ReadUserChanges.
    ''' </summary>
    Public Sub AddPrivateOption(opt As Object)
        PrivatConfigList.Add(opt)
    End Sub
    ''' <summary>
    ''' Returns True only when the object was in the list and has been removed.
    ''' </summary>
    Public Function RemovePrivateOption(opt As Object)
        If PrivatConfigList.Contains(opt) Then
            PrivatConfigList.Remove(opt)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clearing the flag makes the next InitializeGlobal read all global options again, including
    ''' the new one.
    ''' </summary>
    Public Sub AddGlobalOption(opt As Object)
        GlobalConfigList.Add(opt)
        _GlobalInitialized = False
    End Sub
    Public Function RemoveGlobalOption(opt As Object)
        If GlobalConfigList.Contains(opt) Then
            GlobalConfigList.Remove(opt)
            _GlobalInitialized = False
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Runs only until it first succeeds, and later calls just return the flag. It creates the
    ''' profile for the chosen store and then reads every private option, writing out current
    ''' property values as defaults for any missing entries. Any error message recorded during the
    ''' call leaves the method returning False, and the message is then available in PrivateError.
    ''' </summary>
    Public Function InitializePrivate() As Boolean
        If Not _PrivatInitialized Then
            _ErrPrivateString = ""
            If _PrivatePath <> "" Then
                Select Case (_PrivateOptType)
                    Case OptTypePrivate.None : Exit Select
                    Case OptTypePrivate.OptTypeReg
                        _PrivateFileName = ""
                        ' Example: PrivatePath "Software\Demo" and program "Tool" open the key
                        ' HKEY_CURRENT_USER\Software\Demo\Tool.
                        _PrivateProfile = New AMS.Profile.Registry(Microsoft.Win32.Registry.CurrentUser, _PrivatePath & "\" & _ProgName)
                    Case OptTypePrivate.OptTypeIni
                        _PrivateProfile = New AMS.Profile.Ini()
                        ' Must run before the Name assignment below, because it computes
                        ' _PrivateFileName and creates the directory.
                        DoInitializePrivateFile()
                        _PrivateProfile.Name = _PrivateFileName
                    Case OptTypePrivate.OptTypeXML
                        _PrivateProfile = New AMS.Profile.Xml()
                        DoInitializePrivateFile()
                        _PrivateProfile.Name = _PrivateFileName
                    Case OptTypePrivate.OptTypeConf
                        _PrivateProfile = New AMS.Profile.Config()
                        DoInitializePrivateFile()
                        _PrivateProfile.Name = _PrivateFileName
                End Select
                ' With an empty option list the flag is never set, so the method keeps returning
                ' False and later calls try again.
                If PrivatConfigList.Count > 0 Then
                    For Each opt As Object In PrivatConfigList
                        Try
                            ' Passing True writes the object's current property values into the
                            ' store for entries that do not exist yet, so a first run fills the
                            ' file with defaults.
                            ReadOptionsByObjectProperties(opt, _PrivateProfile, True)
                        Catch ex As Exception
                            _ErrPrivateString = ex.Message
                            Exit For
                        End Try
                    Next
                    ' The first failing object stops the loop. A directory error recorded by
                    ' DoInitializePrivateFile also keeps the flag False, even when every read
                    ' succeeds.
                    _PrivatInitialized = String.IsNullOrEmpty(_ErrPrivateString)
                End If
                Return _PrivatInitialized
            Else
                ' The private store cannot be placed without a path, so nothing is created or
                ' read.
                _ErrPrivateString = "No private path defined"
                Return _PrivatInitialized
            End If
        Else
            Return _PrivatInitialized
        End If
    End Function
    ''' <summary>
    ''' Same flow as InitializePrivate, but the profile name comes straight from GlobalFileName.
    ''' DoForce decides whether missing entries are first written with the objects' current values.
    ''' </summary>
    Public Function InitializeGlobal(ByVal DoForce As Boolean) As Boolean
        If Not _GlobalInitialized Then
            _ErrGlobalString = ""
            If _GlobalFileName <> "" Then
                Select Case (_GlobalOptType)
                    Case OptTypeGlobal.None : Exit Select
                    Case OptTypeGlobal.OptTypeIni
                        _GlobalProfile = New AMS.Profile.Ini()
                        _GlobalProfile.Name = _GlobalFileName
                    Case OptTypeGlobal.OptTypeXML
                        _GlobalProfile = New AMS.Profile.Xml()
                        _GlobalProfile.Name = _GlobalFileName
                    Case OptTypeGlobal.OptTypeConf
                        _GlobalProfile = New AMS.Profile.Config()
                        _GlobalProfile.Name = _GlobalFileName
                End Select
                If GlobalConfigList.Count > 0 Then
                    For Each opt As Object In GlobalConfigList
                        Try
                            ' When DoForce is False, missing entries are not created, and each
                            ' property keeps its current value as the default.
                            ReadOptionsByObjectProperties(opt, _GlobalProfile, DoForce)
                        Catch ex As Exception
                            _ErrGlobalString = ex.Message
                            Exit For
                        End Try
                    Next
                    _GlobalInitialized = String.IsNullOrEmpty(_ErrGlobalString)
                End If
                Return _GlobalInitialized
            Else
                _ErrGlobalString = "No global path defined"
                Return _GlobalInitialized
            End If
        Else
            Return _GlobalInitialized
        End If
    End Function
    ''' <summary>
    ''' Reads the private values into the objects again without creating missing entries. It relies
    ''' on a profile created earlier by InitializePrivate and does not check the flag. An error
    ''' clears the flag, which blocks SaveUserChanges.
    ''' </summary>
    Public Sub ReadUserChanges()
        If PrivatConfigList.Count > 0 Then
            For Each opt As Object In PrivatConfigList
                Try
                    ReadOptionsByObjectProperties(opt, _PrivateProfile, False)
                Catch ex As Exception
                    _ErrPrivateString = ex.Message
                    Exit For
                End Try
            Next
            _PrivatInitialized = String.IsNullOrEmpty(_ErrPrivateString)
        End If


    End Sub

    ''' <summary>
    ''' Writes every browsable property of every private option, but only after a successful
    ''' initialization or reread. Write errors are not caught here.
    ''' </summary>
    Public Sub SaveUserChanges()
        If _PrivatInitialized Then
            If PrivatConfigList.Count > 0 Then
                For Each opt As Object In PrivatConfigList
                    SaveOptionsByObjectProperties(opt, _PrivateProfile)
                Next
            End If
        End If
    End Sub

    Public Sub SaveGlobalChanges()

    End Sub

#Region "Helper -- Private Methods"
    ''' <summary>
    ''' Makes sure the private directory exists and builds the file name from the path, the program
    ''' name and a store-specific extension. If the directory cannot be created, the message is kept
    ''' and _PrivateFileName is left unchanged.
    ''' </summary>
    Private Sub DoInitializePrivateFile()
        Dim p As String = ""
        _ErrPrivateString = ""
        ' The directory is created only when it is missing, so an existing directory does not
        ' touch the error string.
        If Not System.IO.Directory.Exists(_PrivatePath) Then
            Try
                System.IO.Directory.CreateDirectory(_PrivatePath)
                p = _PrivatePath
            Catch ex As Exception
                _ErrPrivateString = ex.Message
            End Try
        End If

        If _ErrPrivateString = "" Then
            ' Example: path "D:\Cfg", program "Tool" and type Ini give "D:\Cfg\Tool.INI". Because
            ' p already contains _PrivatePath, p is used as the file name as it is.
            p = System.IO.Path.Combine(_PrivatePath, _ProgName)
            Select Case (_PrivateOptType)
                Case OptTypePrivate.OptTypeIni : p &= ".INI"
                Case OptTypePrivate.OptTypeXML : p &= ".xml"
                Case OptTypePrivate.OptTypeConf : p &= ".Config"
                Case OptTypePrivate.OptTypeReg : Exit Select
            End Select
            _PrivateFileName = p
        End If

    End Sub


    ''' <summary>
    ''' Each browsable property maps to the section named by its Category and the entry named by its
    ''' DisplayName. The property's current value is the fallback for a missing or unreadable entry,
    ''' and the type of that value decides how it is converted. Errors raised by the helpers
    ''' propagate to the calling loop.
    ''' </summary>
    Private Sub ReadOptionsByObjectProperties(ByVal Opt As Object, ByVal ThisProfile As AMS.Profile.Profile, ByVal CreateValue As Boolean)
        Dim ObjType As Type = Opt.GetType()
        Dim SectName As String = ""
        For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(Opt)
            If p.IsBrowsable Then
                SectName = p.Category
                If CreateValue Then
                    ' Only missing entries are written, so values the user already stored are
                    ' never overwritten here.
                    If Not HasProfileValueByType(ThisProfile, SectName, p.DisplayName, p.PropertyType) Then
                        SetProfileValueByType(ThisProfile, SectName, p.DisplayName, p.GetValue(Opt))
                    End If
                End If
                ' The value read back is assigned even when it is just the default, so the setter
                ' runs for every browsable property.
                p.SetValue(Opt, GetProfileValueByType(ThisProfile, SectName, p.DisplayName, p.GetValue(Opt)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Overwrites each browsable property's entry with its current value, using the same section
    ''' and entry mapping as reading.
    ''' </summary>
    Private Sub SaveOptionsByObjectProperties(ByVal Opt As Object, ByVal ThisProfile As AMS.Profile.Profile)
        Dim ObjType As Type = Opt.GetType()
        Dim SectName As String = ""
        For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(Opt)
            If p.IsBrowsable Then
                SectName = p.Category
                SetProfileValueByType(ThisProfile, SectName, p.DisplayName, p.GetValue(Opt))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Decides whether a stored value exists in the layout that SetProfileValueByType produces for
    ''' this type. Value types other than DateTime report False, and abstract classes raise an
    ''' error.
    ''' </summary>
    Private Function HasProfileValueByType(TheProfile As AMS.Profile.Profile, ProfileSect As String, ProfileEntry As String, ValType As Type) As Boolean
        'first cycle for all primitive and all Enum types: Int, UInt, Bool, Double, String, etc and of Optype Enum:
        Dim bRet As Boolean = False
        If ValType.IsPrimitive() Then
            bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry)
        ElseIf ValType.IsEnum() Then
            bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry)
        ElseIf ValType.IsValueType() Then
            Select Case ValType.Name
                Case "DateTime" : bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry)
                Case Else
                    bRet = False
            End Select
        ElseIf ValType.IsClass() Then
            Select Case ValType.Name
                Case "String"
                    bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry)
                    Exit Select
                Case Else
                    ' Any type whose name starts with "List" counts as a list, and its first
                    ' generic argument is the element type.
                    If ValType.Name.StartsWith("List") Then
                        'Special case List of
                        Dim ListType = ValType.GetGenericArguments()(0)
                        ' Lists of classes keep a "{ListOf...}" marker under the entry itself.
                        ' Lists of primitives or strings have only numbered entries, so index 0 or
                        ' 1 is probed.
                        If Not (ListType.IsPrimitive()) And (ListType.Name <> "String") Then
                            'this ListOf<> will be Stored in an ini-file in a "{LstOf<ListType.Name>" construct
                            bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry)
                        Else
                            '...or will be stored in Key0 = value, Key1 = value etc...
                            bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry & "0") Or TheProfile.HasEntry(ProfileSect, ProfileEntry & "1")
                        End If
                    Else
                        If Not ValType.IsAbstract() Then
                            'main part, stored in an ini-file in a "{ClassName>" construct
                            bRet = TheProfile.HasEntry(ProfileSect, ProfileEntry)
                        Else
                            ' Raises error 5, which the Initialize and ReadUserChanges loops catch
                            ' and record as the error message.
                            Err.Raise(5, , "Value Type not supported: " & ValType.ToString())
                        End If
                    End If
            End Select
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Reads one entry and converts it to the runtime type of DefaultValue. If the entry is absent,
    ''' or its text cannot be converted, DefaultValue is returned. Lists and objects are rebuilt
    ''' recursively from numbered or dotted sub-entries.
    ''' </summary>
    Private Function GetProfileValueByType(TheProfile As AMS.Profile.Profile, ProfileSect As String, ProfileEntry As String, DefaultValue As Object) As Object
        Dim Ret As Object = Nothing
        Dim ValType As Type
        ' A property holding Nothing is read as a string with an empty default.
        If DefaultValue Is Nothing Then
            ValType = GetType(String)
            DefaultValue = ""
        Else
            ValType = DefaultValue.GetType()
        End If
        ' Checking existence first means an absent entry never reaches the conversion code, and
        ' the default comes back unchanged.
        If Not HasProfileValueByType(TheProfile, ProfileSect, ProfileEntry, ValType) Then Return DefaultValue

        Ret = DefaultValue
        'first cycle for all primitive and all Enum types: Int, UInt, Bool, Double, String, etc and of Optype Enum:
        If ValType.IsPrimitive() Then
            Select Case (ValType.Name)
                Case "Int32"
                    Try
                        ' If the profile cannot convert the text, the exception is swallowed and
                        ' Ret keeps the default.
                        Ret = TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultValue)
                    Catch ex As Exception
                    End Try

                Case "Int64"
                    Try
                        Ret = CLng(TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultValue))
                    Catch ex As Exception
                    End Try

                Case "Int16"
                    Try
                        Ret = CShort(TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultValue))
                    Catch ex As Exception
                    End Try

                Case "Byte"
                    Try
                        Ret = CByte(TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultValue))
                    Catch ex As Exception
                    End Try

                Case "Double"
                    Dim cultinfo As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                    'Care about localization in ini file: Always use . and not "," as decimal separator
                    Dim y As Object = TheProfile.GetValue(ProfileSect, ProfileEntry)
                    ' A value that is present but Nothing gives the default rather than parsing.
                    If y Is Nothing Then
                        Return DefaultValue
                    End If
                    Dim x As Double = 0.0
                    ' Parsing uses the invariant culture, so "2.5" reads as 2.5 on every machine.
                    ' Text that fails to parse leaves the default in Ret.
                    If Double.TryParse(y.ToString, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, cultinfo, x) Then
                        Ret = x
                    End If

                Case "Single"
                    Dim cultinfo As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                    'Care about localization in ini file: Always use . and not "," as decimal separator
                    Dim y As Object = TheProfile.GetValue(ProfileSect, ProfileEntry)
                    If y Is Nothing Then
                        Return DefaultValue
                    End If
                    Dim x As Single = 0.0
                    If Double.TryParse(y.ToString, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, cultinfo, x) Then
                        Ret = x
                    End If

                Case "Boolean"
                    Try
                        Ret = TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultValue)
                    Catch ex As Exception
                    End Try

                Case Else
                    Err.Raise(5, , "Value Type not supported: " & DefaultValue.GetType().ToString())
            End Select
        ElseIf ValType.IsEnum() Then
            ' Enums are stored as their integer value. For example, a stored 2 becomes the member
            ' whose value is 2, and a read failure falls back to the default.
            Dim DefaultInt As Integer = 0
            Try
                DefaultInt = TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultInt)
                Ret = [Enum].ToObject(DefaultValue.GetType(), DefaultInt)
            Catch ex As Exception
                Ret = DefaultValue
            End Try
        ElseIf ValType.IsValueType() Then
            'valuetyoes are structues or Datatime = struct valutypes ar dissolved in seconds and millisevonds per ticks...
            Select Case ValType.Name
                Case "DateTime"
                    Dim cultinfo As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                    'Care about localization in ini file: Always use . and not "," as decimal separator
                    Dim y As Object = TheProfile.GetValue(ProfileSect, ProfileEntry)
                    If y Is Nothing Then
                        Return DefaultValue
                    End If
                    Dim x As DateTime = New DateTime(599266080000000000)
                    ' Parses the text written by SetProfileValueByType with the invariant general
                    ' format. A failed parse keeps the default.
                    If DateTime.TryParse(y.ToString, cultinfo, Globalization.DateTimeStyles.None, x) Then
                        Ret = x
                    End If
            End Select
        ElseIf ValType.IsClass() Then
            'direct storing to string or list of values or classes...
            Select Case ValType.Name
                Case "String"
                    ' Strings are returned directly from the profile, with DefaultValue as its
                    ' fallback.
                    Return TheProfile.GetValue(ProfileSect, ProfileEntry, DefaultValue)
                Case Else
                    If ValType.Name.StartsWith("List") Then
                        'Special case List of
                        Dim LstIdxFrom As Integer = -1
                        ' A list may begin at Entry0 or Entry1. If neither exists, the default
                        ' list is returned unchanged.
                        If TheProfile.HasEntry(ProfileSect, ProfileEntry & "0") Then
                            LstIdxFrom = 0
                        ElseIf TheProfile.HasEntry(ProfileSect, ProfileEntry & "1") Then
                            LstIdxFrom = 1
                        End If
                        If LstIdxFrom >= 0 Then
                            ' A new list of the same type is filled, so the default list's
                            ' elements are not carried over.
                            Dim lst As Object = Activator.CreateInstance(DefaultValue.GetType())
                            Dim ListType = lst.GetType().GetGenericArguments()(0)
                            Dim lv As Object
                            ' Reading stops at the first missing index. For example, Entry0,
                            ' Entry1 and Entry3 give a list of two elements.
                            While TheProfile.HasEntry(ProfileSect, ProfileEntry & LstIdxFrom.ToString())
                                If ListType.Name = "String" Then
                                    lv = ""
                                Else
                                    lv = Activator.CreateInstance(ListType)
                                End If
                                ' Each element is read recursively, with an empty string or a new
                                ' element instance as its default, which fixes the conversion
                                ' type. Value types therefore start from their zero value.
                                lv = GetProfileValueByType(TheProfile, ProfileSect, ProfileEntry & LstIdxFrom.ToString, lv)
                                LstIdxFrom += 1
                                lst.Add(lv)
                            End While
                            Ret = lst
                        Else
                            Ret = DefaultValue
                        End If
                    Else
                        If Not (ValType.IsAbstract()) Then
                            Dim f As AMS.Profile.Profile = TheProfile
                            ' With the XML profile, an object is stored as one entry per browsable
                            ' property, named "Entry.DisplayName", and nested objects extend the
                            ' dotted name further.
                            If (f.GetType().ToString() = "AMS.Profile.Xml") Then 'saving as properties
                                'Don't do it directly by calling Activator.CreateInstance(CType) since
                                ' nested classes would also be created by the parameterless constructor if any.
                                ' Do it by GetProperties() and set the default values for those Props from the Default object:
                                Dim obj As Object
                                Dim ObjProp As Object
                                If DefaultValue Is Nothing Then
                                    obj = Activator.CreateInstance(ValType)
                                Else
                                    ' The default object is filled in place and returned, so the
                                    ' caller's existing instance receives the stored values.
                                    obj = DefaultValue
                                End If
                                Dim ppt As PropertyDescriptorCollection = TypeDescriptor.GetProperties(obj)
                                For Each p As PropertyDescriptor In ppt
                                    If p.IsBrowsable() Then
                                        ' The current property value serves as the sub-default.
                                        ' Null strings become "" and other null properties become
                                        ' new instances, so the recursion knows each target type.
                                        ObjProp = obj.GetType().GetProperty(p.Name).GetValue(DefaultValue, Nothing)
                                        If ObjProp Is Nothing Then
                                            If obj.GetType().GetProperty(p.Name).PropertyType.Name = "String" Then
                                                ObjProp = ""
                                            Else
                                                ObjProp = Activator.CreateInstance(obj.GetType().GetProperty(p.Name).PropertyType)
                                            End If
                                        End If
                                        ' Example: entry "Window" with a property displayed as
                                        ' "Width" is read from the entry "Window.Width".
                                        obj.GetType().GetProperty(p.Name).SetValue(obj, GetProfileValueByType(TheProfile, ProfileSect, ProfileEntry + "." + p.DisplayName, ObjProp), Nothing)
                                    End If
                                Next
                                Return obj
                            Else
                                'saving as serialized XML:
                                If (ValType.IsSerializable() And f.GetType.ToString <> "AMS.Profile.Ini") Then
                                    'deserialize and set value
                                    Dim XMLVal As Object = TheProfile.GetValue(ProfileSect, ProfileEntry)
                                    Dim ser As XmlSerializer = New XmlSerializer(DefaultValue.GetType())
                                    Dim reader As System.IO.StringReader = Nothing
                                    ' An empty stored string returns the default without
                                    ' deserializing.
                                    If XMLVal = "" Then
                                        Return DefaultValue
                                    End If
                                    Try
                                        reader = New System.IO.StringReader(XMLVal)
                                        Return ser.Deserialize(reader)
                                    Catch ex As Exception
                                        If reader IsNot Nothing Then reader.Close()
                                        ' Malformed XML raises error 5 with the stored text in the
                                        ' message.
                                        Err.Raise(5, , "Value has wrong serialization: " & XMLVal)
                                    End Try
                                End If
                            End If
                        Else
                            Err.Raise(5, , "Value Type not supported: " & DefaultValue.GetType().ToString())
                        End If
                    End If
            End Select
        End If
        Return Ret
    End Function

    ''' <summary>
    ''' Writes one value in a type-specific form that GetProfileValueByType can read back. Lists and
    ''' objects are written as several entries through recursive calls.
    ''' </summary>
    Private Sub SetProfileValueByType(TheProfile As AMS.Profile.Profile, ProfileSect As String, ProfileEntry As String, Value As Object)

        ' Nothing is never written, so an existing entry keeps its old value.
        If Value Is Nothing Then
            Exit Sub
        End If
        Dim ValType As Type = Value.GetType()

        'first cycle for all primitive and all Enum types: Int, UInt, Bool, Double, String, etc and of Optype Enum:
        If ValType.IsPrimitive() Then
            Select Case (ValType.Name)
                Case "Int32", "Int64", "Int16", "Byte", "Boolean"
                    TheProfile.SetValue(ProfileSect, ProfileEntry, Value)

                ' Written with invariant formatting so the decimal point is always ".". This
                ' matches the invariant parsing used when reading.
                Case "Double", "Single"
                    Dim cultinfo As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                    'Care about localization in ini file: Always use . and not "," as decimal separator
                    Dim s As String = String.Format(cultinfo, "{0:G}", Value)
                    TheProfile.SetValue(ProfileSect, ProfileEntry, s)

                Case Else
                    Err.Raise(5, , "Value Type not supported: " & Value.GetType().ToString())
            End Select
        ElseIf ValType.IsEnum() Then
            ' Enums are written as their integer value, the form the enum read path expects.
            Dim i As Integer = CInt(Value)
            TheProfile.SetValue(ProfileSect, ProfileEntry, i)
        ElseIf ValType.IsValueType() Then
            Select Case ValType.Name
                ' Value types other than DateTime fall through this Select and are not written.
                Case "DateTime"
                    Dim cultinfo As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
                    'Care about localization in ini file: Always use . and not "," as decimal separator
                    Dim s As String = String.Format(cultinfo, "{0:G}", Value)
                    TheProfile.SetValue(ProfileSect, ProfileEntry, s)
            End Select
        ElseIf ValType.IsClass() Then
            Select Case ValType.Name
                Case "String"
                    TheProfile.SetValue(ProfileSect, ProfileEntry, Value)
                    Exit Sub
                Case Else
                    If ValType.Name.StartsWith("List") Then
                        'Special case List of
                        Dim ListType = Value.GetType().GetGenericArguments()(0)
                        ' The marker is written under the bare entry name, which the existence
                        ' check looks for when reading lists of classes. Elements then go to
                        ' Entry0, Entry1 and onwards.
                        If Not (ListType.IsPrimitive()) And (ListType.Name <> "String") Then
                            'this ListOf<> will be Stored in an ini-file in a "{LstOf<ListType.Name>" construct
                            SetProfileValueByType(TheProfile, ProfileSect, ProfileEntry, "{ListOf" & ListType.Name & "}")
                        End If
                        Dim LstIdx As Integer = 0
                        ' Example: three strings under "Names" are written to Names0, Names1 and
                        ' Names2, and any old Names3 and later are removed below.
                        For Each v As Object In Value
                            SetProfileValueByType(TheProfile, ProfileSect, ProfileEntry & LstIdx.ToString, v)
                            LstIdx += 1
                        Next
                        ' Old entries past the new end are removed (Entry0 always: reading may start at 1).
                        While LstIdx = 0 OrElse TheProfile.HasEntry(ProfileSect, ProfileEntry & LstIdx.ToString)
                            TheProfile.RemoveEntry(ProfileSect, ProfileEntry & LstIdx.ToString) : LstIdx += 1
                        End While
                    Else
                        ' The "{ClassName}" marker is written first under the entry. The
                        ' serialized branch below overwrites that same entry, while the XML branch
                        ' adds the dotted sub-entries next to it.
                        If Not (ValType.IsAbstract()) Then
                            'main part, stored in an ini-file in a "{ClassName>" construct
                            SetProfileValueByType(TheProfile, ProfileSect, ProfileEntry, "{" & ValType.Name & "}")

                            Dim f As AMS.Profile.Profile = TheProfile

                            ' Each browsable property is written recursively to
                            ' "Entry.DisplayName", which mirrors the reading branch.
                            If (f.GetType().ToString() = "AMS.Profile.Xml") Then 'saving as properties
                                Dim ppt As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Value)
                                For Each p As PropertyDescriptor In ppt
                                    If p.IsBrowsable() Then
                                        SetProfileValueByType(TheProfile, ProfileSect, ProfileEntry + "." + p.DisplayName, Value.GetType.GetProperty(p.Name).GetValue(Value, Nothing))
                                    End If
                                Next
                            Else 'saving as serialized XML:
                                ' For an INI profile neither branch runs, so only the class marker
                                ' is stored for the object.
                                If (ValType.IsSerializable() And f.GetType.ToString <> "AMS.Profile.Ini") Then
                                    'serialize and set value
                                    Dim xmls As New XmlSerializer(Value.GetType())
                                    Dim writer As New System.IO.StringWriter
                                    xmls.Serialize(writer, Value)
                                    writer.Close()
                                    TheProfile.SetValue(ProfileSect, ProfileEntry, writer.ToString)
                                End If
                            End If
                        Else
                            Err.Raise(5, , "Value Type not supported: " & ValType.ToString())
                        End If
                    End If
            End Select
        End If

    End Sub


#End Region

End Class


End Namespace
