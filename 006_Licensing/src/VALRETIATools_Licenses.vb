' Keeps a set of per-tool licenses for one main version, which it fills from a license string,
' writes to the registry under HKEY_LOCAL_MACHINE, and reads back from there.
' EvaluateLicenseString builds the tool array from a string, SaveAllLicenses writes that array
' together with encrypted and plain license properties, and ReadAllLicenses rebuilds the array and
' checks the encrypted properties against the plain ones. All methods share the tool array, the
' license form, the count and the start and end dates. EvaluateLicenseString or ReadAllLicenses
' must run before TestLicense or a save can give a meaningful answer. Validity and the accumulated
' error text are exposed through read-only properties.
Option Explicit On
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports VALRETIA
Imports System.Linq

Class VALRETIATools_Licenses

#Region "Types"
    
    ''' <summary>
    ''' Parsed from text by name with Enum.TryParse in several places. Undefined and Unknown both
    ''' count as "no usable license form" in ReadAllLicenses.
    ''' </summary>
    Friend Enum eLicenseForm
        Undefined
        Unknown
        Normal
        Demo
        Subscription
    End Enum

    ''' <summary>
    ''' One licensed tool. Its 1-based tool index i is stored in array slot i-1.
    ''' </summary>
    Friend Structure tLicense
        Friend LicIndex As Integer
        Friend LicUID As String
        Friend LicName As String
        Friend LicShortName As String
        Friend LicSEVersion As Integer
        ''' <summary>
        ''' Filled only by ReadLicense, from the fifth field of the decrypted tool key.
        ''' </summary>
        Friend LicenseCount As Integer 'for Subscription, license count
        ''' <summary>
        ''' ReadLicense fills both dates from the tool key, and CheckToolDateInterval compares them
        ''' with the main license interval.
        ''' </summary>
        Friend LicStartDate As DateTime
        Friend LicEndDate As DateTime
    End Structure
#End Region


#Region "Members"
    ''' <summary>
    ''' Zero-based tool array in which slot i-1 holds tool index i. Slots whose tool is unlicensed
    ''' keep LicUID as Nothing.
    ''' </summary>
    Dim _Licenses() As tLicense
    Dim _ValidLicenses As Boolean
    Dim _LicenseErrorText As String = ""
    Dim _LicenseToolCount As Integer = 0
    Dim _LicenseVersion As Integer = 0
    Dim _LicenseFileVersion As Integer = 0
    Dim _LicenseForm As eLicenseForm = eLicenseForm.Unknown
    ''' <summary>
    ''' These starting values differ from the 1.1.1800 placeholder that ReadAllLicenses and
    ''' CompactDateToDate use for "no date".
    ''' </summary>
    Dim _LicenseDatumVon As DateTime = DateTime.Parse("2.1.1800", New CultureInfo("de-DE", True))
    Dim _LicenseDatumBis As DateTime = DateTime.Parse("3.1.1800", New CultureInfo("de-DE", True))
    ''' <summary>
    ''' Defaults to 1. Only a Subscription string or the encrypted properties change it before
    ''' ReadAllLicenses runs its cross-check.
    ''' </summary>
    Dim _LicenseCount As Integer = 1
#End Region

#Region "Consts"
    Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"
    Const USER_ROOT As String = "HKEY_CURRENT_USER"

    ''' <summary>
    ''' Used by DeleteKey relative to the SOFTWARE key, so it names the same path as the
    ''' "Software\VALRETIA\SE Tools\Version " strings built elsewhere.
    ''' </summary>
    Const REG_KEY_LIC_BASE As String = "VALRETIA\SE Tools\Version "
    Const REG_KEY_LIC As String = "\Lic\"

    ''' <summary>
    ''' Name of the encrypted "form:count:from:to" value. When this value is present,
    ''' ReadAllLicenses prefers it over the plain values below.
    ''' </summary>
    Const REG_LIC_PROPS As String = "ToolLicProps"
    Const REG_TOOL_COUNT As String = "ToolCount"
    Const REG_MODE As String = "LicenseMode"
    Const REG_LIC_COUNT As String = "LicenseCount"

    Const REG_TEST_START As String = "TestStartDate"
    Const REG_TEST_END As String = "TestEndDate"
    Const REG_TOOL_SHORT_NAME As String = "ShortName"
    Const REG_TOOL_NAME As String = "Name"
    Const REG_TOOL_KEY As String = "Key"

#End Region

#Region "Properties"
    Public ReadOnly Property ValidLicenses() As Boolean
        Get
            Return _ValidLicenses
        End Get
    End Property

    Public ReadOnly Property LicenseErrorText() As String
        Get
            Return _LicenseErrorText
        End Get
    End Property

    Public ReadOnly Property LicenseCount() As Integer
        Get
            Return _LicenseCount
        End Get
    End Property


    Public ReadOnly Property LicenseToolCount() As Integer
        Get
            Return _LicenseToolCount
        End Get
    End Property

    ''' <summary>
    ''' Equals the highest 1-based tool index the array can hold, because index i sits in slot i-1.
    ''' </summary>
    Public ReadOnly Property MaxIndex() As Integer
        Get
            Return _Licenses.Length
        End Get
    End Property

    Public ReadOnly Property LicenseVersion() As Integer
        Get
            Return _LicenseVersion
        End Get
    End Property

    Public ReadOnly Property LicenseFileVersion() As Integer
        Get
            Return _LicenseFileVersion
        End Get
    End Property


    Public ReadOnly Property LicenseForm() As eLicenseForm
        Get
            Return _LicenseForm
        End Get
    End Property

    ''' <summary>
    ''' Gives the enum member name, for example "Demo". SaveAllLicenses writes this name as
    ''' LicenseMode, and ReadAllLicenses parses it back with TryParse.
    ''' </summary>
    Public ReadOnly Property LicenseFormName() As String
        Get
            Return eLicenseForm.GetName(GetType(eLicenseForm), _LicenseForm)
        End Get
    End Property


    Default Friend ReadOnly Property License(ByVal index As Integer) As tLicense
        Get
            Return _Licenses(index)
        End Get
    End Property

    Public ReadOnly Property LicenseValidFrom() As DateTime
        Get
            Return _LicenseDatumVon
        End Get
    End Property

    Public ReadOnly Property LicenseValidTo() As DateTime
        Get
            Return _LicenseDatumBis
        End Get
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Only the Demo and Subscription texts include dates and the days left, which DaysToLicenseEnd
    ''' computes against the current time.
    ''' </summary>
    Public Overrides Function ToString() As String
        If _ValidLicenses Then
            If _LicenseForm = eLicenseForm.Normal Then
                Return String.Format("License for {0}, file version: {1}, Tools Licensed: {2}", _
                    _LicenseVersion, _LicenseFileVersion, _LicenseToolCount)
            ElseIf _LicenseForm = eLicenseForm.Demo Then
                Return String.Format("Demo license for {0}, file version: {1}, tools licensed: {2} period from {3} to {4}, {5} days left", _
                    _LicenseVersion, _LicenseFileVersion, _LicenseToolCount, _LicenseDatumVon.ToString("d"), _LicenseDatumBis.ToString("d"), DaysToLicenseEnd(Now()).ToString)
            ElseIf _LicenseForm = eLicenseForm.Subscription Then
                Return String.Format("Subscription license for {0}, file version: {1}, license count: {2}, tools licensed: {3} period from {4} to {5}, {6} days left", _
                     _LicenseVersion, _LicenseFileVersion, _LicenseCount, _LicenseToolCount, _LicenseDatumVon.ToString("d"), _LicenseDatumBis.ToString("d"), DaysToLicenseEnd(Now()).ToString)
            Else
                Return "Unknown license form: " & _LicenseErrorText
            End If
        Else
            Return "No valid Licenses: " & _LicenseErrorText
        End If


    End Function

    ''' <summary>
    ''' Expected input is "fileVer:form:x:y:uid1:uid2:...#idx:short:name#idx:short:name...". For
    ''' each tool position whose UID is not "0", the next '#' part must start with that tool's
    ''' 1-based index. For example, "5:Normal:0:0:abc:0:def#1:A:Alpha#3:C:Gamma" gives three slots
    ''' and licenses tools 1 and 3. With ThisVersion at most 5, the call returns 2.
    ''' </summary>
    Friend Function EvaluateLicenseString(ByVal InputString As String, ByVal ThisVersion As Integer) As Integer
        Dim ts() As String
        Dim tsl() As String
        Dim file_ok As Boolean
        Dim i As Integer

        ' Starts out invalid, so every early return and every failure leaves ValidLicenses False.
        _ValidLicenses = False
        EvaluateLicenseString = 0
        _LicenseToolCount = 0

        Try
            ' Index errors from a short string throw inside this Try and are caught below, where
            ' they mark the input as bad.
            ts = InputString.Split("#")
            ' first split is the main version, secondstring willstore the (short-)names

            tsl = ts(0).Split(":")
            'the size of the array is important for knowing the max versoiuon we have
            ReDim _Licenses(tsl.Length - 5)
            'and jump into the new index
            i = 1


            file_ok = False

            ' Fields 0 and 1 are the file version and the form name. The meaning of fields 2 and 3
            ' depends on the form.
            _LicenseFileVersion = CInt(tsl(0))
            ' An unparsable form name does not throw. The resulting form then leads ToString and
            ' TestLicense1 into their fall-through branches.
            eLicenseForm.TryParse(tsl(1), _LicenseForm)
            If _LicenseForm = eLicenseForm.Demo Then
                _LicenseDatumVon = CompactDateToDate(tsl(2))
                _LicenseDatumBis = CompactDateToDate(tsl(3))
            ElseIf _LicenseForm = eLicenseForm.Subscription Then
                Integer.TryParse(tsl(2), _LicenseCount)
                _LicenseDatumBis = CompactDateToDate(tsl(3))
            End If


            ' The form and dates are parsed before this check, so they stay set even when the call
            ' returns 0 here.
            If ThisVersion = 0 Then
                _LicenseVersion = 0
                _LicenseFileVersion = 0
                _ValidLicenses = False
                Return 0
            Else
                ' The file version must be at least the requested version. For example, file
                ' version 5 licenses version 4 but not version 6.
                If _LicenseFileVersion >= ThisVersion Then
                    _LicenseVersion = ThisVersion
                Else
                    _LicenseVersion = 0
                    _ValidLicenses = False
                    Return 0
                End If
            End If

            ' The UID positions start at field 4, so field n maps to tool index n-3 and to array
            ' slot n-4. The ReDim above sized the array to exactly these positions.
            For n As Integer = 4 To tsl.GetUpperBound(0)
                ' A UID of "0" means the tool is unlicensed. Its slot stays empty, and it consumes
                ' no '#' part, which is why i advances only inside this branch.
                If tsl(n) <> "0" Then
                    Try
                        Dim tsn() As String
                        tsn = ts(i).Split(":")

                        ' Indexes must be the same
                        If (n - 3) = CInt(tsn(0)) Then
                            _Licenses(n - 4).LicIndex = CInt(tsn(0))
                            _LicenseToolCount += 1
                        Else
                            file_ok = True
                        End If
                        _Licenses(n - 4).LicUID = tsl(n)
                        _Licenses(n - 4).LicSEVersion = _LicenseVersion
                        _Licenses(n - 4).LicShortName = tsn(1)
                        _Licenses(n - 4).LicName = tsn(2)

                        i += 1
                    Catch ex As Exception
                        file_ok = True
                    End Try
                End If

            Next
        Catch ex As Exception
            file_ok = True
        End Try

        ' Setting file_ok True marks the input as bad, so any mismatch or parse error makes the
        ' call return 0 with ValidLicenses False.
        If file_ok Then
            _ValidLicenses = False
            Return 0
        Else
            _ValidLicenses = True
            Return LicenseToolCount
        End If

    End Function


    ''' <summary>
    ''' Changes only the version used in registry paths by ReadLicense, SaveLicense and
    ''' SaveAllLicenses. The LicSEVersion of each tool is left as it is.
    ''' </summary>
    Friend Sub ForceSEVersion(ByVal SEMainVersion As Integer)
        _LicenseVersion = SEMainVersion
    End Sub

    ''' <summary>
    ''' ToolIndex is 1-based. The result is LicenseNotFound whenever ValidLicenses is False, and
    ''' also when the form is Undefined or Unknown, or when a date comparison throws, because none
    ''' of those paths returns another value.
    ''' </summary>
    Friend Function TestLicense1(ByVal ToolIndex As Integer, ByVal ToolVersion As Integer, ByVal ToolID As String, ByVal TestDate As DateTime) As SEAddinToolInfo.LicenseStatusEnum
        TestLicense1 = SEAddinToolInfo.LicenseStatusEnum.LicenseNotFound
        If _ValidLicenses Then
            If ToolIndex >= 1 And ToolIndex <= _Licenses.Length Then
                If _Licenses(ToolIndex - 1).LicUID IsNot Nothing Then
                    ' UIDs are compared without regard to case.
                    If ToolID.ToLower = _Licenses(ToolIndex - 1).LicUID.ToLower Then
                        ' A tool licensed for SE version 5 passes requests for version 5 and
                        ' below.
                        If ToolVersion <= _Licenses(ToolIndex - 1).LicSEVersion Then
                            If _LicenseForm = eLicenseForm.Demo Then
                                Try
                                    ' Comparing against the day after the end date makes the whole
                                    ' end day valid. If the end is day D at midnight, any time on
                                    ' D passes, and D+1 at midnight fails.
                                    If TestDate >= _LicenseDatumVon And TestDate < _LicenseDatumBis.AddDays(1) Then
                                        Return SEAddinToolInfo.LicenseStatusEnum.LicenseOK
                                    Else
                                        Return SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail
                                    End If
                                Catch ex As Exception

                                End Try
                            ElseIf _LicenseForm = eLicenseForm.Subscription Then
                                Try
                                    ' A Subscription checks only the end date, with the same
                                    ' whole-day rule. An earlier TestDate always passes.
                                    If TestDate < _LicenseDatumBis.AddDays(1) Then
                                        Return SEAddinToolInfo.LicenseStatusEnum.LicenseOK
                                    Else
                                        Return SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail
                                    End If
                                Catch ex As Exception

                                End Try
                            ElseIf _LicenseForm = eLicenseForm.Normal Then
                                Return SEAddinToolInfo.LicenseStatusEnum.LicenseOK
                            End If

                        Else
                            Return SEAddinToolInfo.LicenseStatusEnum.LicenseVersionFail
                        End If

                    Else
                        Return SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
                    End If
                Else
                    Return SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
                End If
            Else
                Return SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
            End If
        End If

    End Function

    ''' <summary>
    ''' Collapses the detailed status to True only for LicenseOK.
    ''' </summary>
    Friend Function TestLicense(ByVal ToolIndex As Integer, ByVal ToolVersion As Integer, ByVal ToolID As String, ByVal TestDate As DateTime) As Boolean
        Dim LicOK As Boolean = False
        LicOK = (TestLicense1(ToolIndex, ToolVersion, ToolID, TestDate) = SEAddinToolInfo.LicenseStatusEnum.LicenseOK)
        Return LicOK
    End Function

    ''' <summary>
    ''' Rebuilds the licenses from HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\Version N and
    ''' returns the number of tool keys accepted. ThisVersion 0 returns 0 with everything reset.
    ''' </summary>
    Friend Function ReadAllLicenses(ByVal ThisVersion As Integer) As Integer
        Dim OK As Boolean
        Dim tmp_BaseKey As String
        _ValidLicenses = False
        _LicenseVersion = ThisVersion
        _LicenseFileVersion = 0
        _LicenseToolCount = 0
        _LicenseDatumVon = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True))
        _LicenseDatumBis = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True))
        If ThisVersion = 0 Then
            Return 0
        End If
        Dim reg_mode As eLicenseForm = eLicenseForm.Unknown
        Dim _lic_count As Integer = 0
        Dim dtStart As DateTime = DateTime.Parse("01.01.1800", New CultureInfo("de-DE", True))
        Dim dtEnd As DateTime = DateTime.Parse("01.01.1800", New CultureInfo("de-DE", True))

        tmp_BaseKey = "Software\VALRETIA\SE Tools\Version " & ThisVersion.ToString
        ' first read the registry values 

        _LicenseForm = eLicenseForm.Undefined

        ' CryptedRead records whether the encrypted properties exist. It decides which source sets
        ' the form and dates, and whether CheckLicenseValues recreates the encrypted value.
        Dim CryptedRead As Boolean = False
        Try
            ' just read this if crypted key exists (if set, VALRETIATools is licensed)
            Dim sLicData As String = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_LIC_PROPS, "")
            CryptedRead = Not String.IsNullOrEmpty(sLicData)
            If CryptedRead Then
                ' On success, the decrypted "form:count:from:to" sets the form, count and dates.
                ' If the text cannot be split, the form becomes Unknown and an error is recorded.
                If Not SplitLicenseProps(MOD_Crypt.DecryptText(sLicData), _LicenseForm, _LicenseCount, _LicenseDatumVon, _LicenseDatumBis) Then
                    AddErrorText("Invalid License Properties")
                    _LicenseForm = eLicenseForm.Unknown
                End If
            End If
        Catch ex As Exception
            _LicenseForm = eLicenseForm.Undefined
        End Try


        Try
            ' The plain LicenseMode is always read, because CheckLicenseValues compares it with
            ' the encrypted form even when the encrypted form is the one in use.
            Dim s As String = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_MODE, "")
            If s <> "" Then
                eLicenseForm.TryParse(s, reg_mode)
                If reg_mode = eLicenseForm.Undefined Then
                    reg_mode = eLicenseForm.Unknown
                End If
            End If

        Catch ex As Exception

        End Try
        If Not CryptedRead Then
            ' use the unprotected value 
            _LicenseForm = reg_mode
        End If

        Dim StoredTools As Integer = 0

        ' Without a usable form, no tool keys are read, the array shrinks to one empty slot, and
        ' the call returns 0.
        If _LicenseForm = eLicenseForm.Undefined Or _LicenseForm = eLicenseForm.Unknown Then
            ReDim _Licenses(0)
            _LicenseVersion = 0
            _LicenseCount = 0
            _LicenseDatumVon = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True))
            _LicenseDatumBis = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True))
        Else

            Try
                ReDim _Licenses(0)
                ' Any registry or conversion exception here leaves OK False, so no tool keys are
                ' read and ValidLicenses stays False.
                _LicenseToolCount = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_COUNT, "0")
                Dim s As String = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_LIC_COUNT, CType(1, String))
                Int32.TryParse(s, _lic_count)
                ' Start and end dates are read only for Demo and Subscription. With an encrypted
                ' value present, the dates are kept only for the comparison in CheckLicenseValues.
                If _LicenseForm <> eLicenseForm.Normal Then
                    dtStart = CompactDateToDate(Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TEST_START, CType("18000101", String)))
                    dtEnd = CompactDateToDate(Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TEST_END, CType("18000101", String)))
                    If Not CryptedRead Then
                        ' only when not read from crypted keys!
                        _LicenseDatumVon = dtStart
                        _LicenseDatumBis = dtEnd
                    End If
                End If
                OK = True
            Catch ex As Exception

            End Try

            If OK Then
                _ValidLicenses = True
                Dim i As Integer = 1
                ' The loop checks subkeys Lic\01 to Lic\99 in order, skipping missing ones, until
                ' it has as many tools as ToolCount. Because Do...Loop Until tests at the end,
                ' index 1 is always read, even when ToolCount is 0.
                Do
                    If ReadLicense(i) Then
                        ' For Demo and Subscription, each tool's own dates must equal the main
                        ' interval. A single mismatch zeroes the counts, which makes StoredTools
                        ' >= LicenseToolCount true, so the loop ends at once.
                        If LicenseForm = eLicenseForm.Normal OrElse CheckToolDateInterval(_Licenses(i - 1)) Then
                            StoredTools += 1
                        Else
                            _ValidLicenses = False
                            _LicenseCount = 0
                            StoredTools = 0
                            _LicenseToolCount = 0
                        End If

                    End If
                    i += 1
                Loop Until i > 99 Or StoredTools >= LicenseToolCount
            End If

            ' Runs even when reading the tool keys failed, so form, count or date mismatches still
            ' add error text.
            CheckLicenseValues(CryptedRead, reg_mode, _lic_count, dtStart, dtEnd)
        End If

        Return StoredTools
    End Function

    ''' <summary>
    ''' Writes in a fixed order: it blanks the mode and tool count, removes the whole Lic subtree,
    ''' writes each non-empty tool, then writes the encrypted properties and the plain values. An
    ''' exception stops the remaining writes and returns False.
    ''' </summary>
    Friend Function SaveAllLicenses() As Boolean
        Dim bRet As Boolean = False

        Dim tmp_BaseKey As String

        If _LicenseVersion = 0 Then
            SaveAllLicenses = False
            Exit Function
        End If


        tmp_BaseKey = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion

        Try

            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_MODE, "")
            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_COUNT, "0")
            ' The result of the delete is overwritten by the loop below, so a missing Lic subtree
            ' does not by itself make the save fail.
            bRet = DeleteKey(MACHINE_ROOT, REG_KEY_LIC_BASE & _LicenseVersion, "Lic")


            For i As Integer = 1 To _Licenses.Length
                ' In VB a Nothing string equals "", so unlicensed slots whose UID was never set
                ' are skipped.
                If _Licenses(i - 1).LicUID <> "" Then
                    bRet = SaveLicense(i)
                    If Not bRet Then
                        Exit For
                    End If
                End If
            Next

            ' CombineLicenseProps returns "" when ValidLicenses is False, so an invalid set stores
            ' the encrypted form of an empty string.
            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_LIC_PROPS, MOD_Crypt.CryptText(CombineLicenseProps()))

            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_MODE, LicenseFormName)
            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_LIC_COUNT, LicenseCount.ToString)
            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_COUNT, LicenseToolCount.ToString)
            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TEST_START, DateToCompactDate(_LicenseDatumVon))
            Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TEST_END, DateToCompactDate(_LicenseDatumBis))

            SaveAllLicenses = True
        Catch ex As Exception
            SaveAllLicenses = False
        End Try

    End Function

    ''' <summary>
    ''' Returns False without writing anything when the set is invalid or the slot's UID is empty.
    ''' Tool index 3 writes to subkey Lic\03.
    ''' </summary>
    Friend Function SaveLicense(ByVal ToolIndex As Integer) As Boolean
        Dim tmp_BaseKey As String

        If _ValidLicenses And _Licenses(ToolIndex - 1).LicUID <> "" Then
            Try
                tmp_BaseKey = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion & REG_KEY_LIC & Format(ToolIndex, "00")

                Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_SHORT_NAME, _Licenses(ToolIndex - 1).LicShortName)
                Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_NAME, _Licenses(ToolIndex - 1).LicName)
                ' The tool key stores the main license dates and count, not the tool's own
                ' LicStartDate and LicEndDate. This is what lets CheckToolDateInterval match each
                ' tool against the main interval on the next read.
                Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_KEY, MOD_Crypt.CryptText(CombineToolKey(_Licenses(ToolIndex - 1).LicUID, _Licenses(ToolIndex - 1).LicSEVersion, DateToCompactDate(_LicenseDatumVon), DateToCompactDate(_LicenseDatumBis), _LicenseCount)))

                SaveLicense = True
            Catch ex As Exception
                SaveLicense = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Normal licenses report 1000. For other forms, whole days are truncated toward zero and one
    ''' is added. An end date two days after today at midnight gives 3, and an end date that has
    ''' passed gives 0 rather than a negative number.
    ''' </summary>
    Friend Function DaysToLicenseEnd(ByVal today As DateTime) As Integer
        Dim d As Integer

        If _LicenseForm = eLicenseForm.Normal Then
            Return 1000
        End If

        d = (_LicenseDatumBis - today).Days + 1

        If d < 0 Then
            Return 0
        Else
            Return d
        End If

    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Fills slot ToolIndex-1 from subkey Lic\NN and returns True only when a non-empty encrypted
    ''' Key value exists. A missing key leaves the array unchanged.
    ''' </summary>
    Private Function ReadLicense(ByVal ToolIndex As Integer) As Boolean
        Dim sKey As String
        Dim tmp_BaseKey As String
        Dim SoftwareVersionID As String = ""
        Dim SEVersion As Integer = 0
        Dim dtStart As String = ""
        Dim dtEnd As String = ""
        Dim lic_count As Integer


        ReadLicense = False

        If _Licenses Is Nothing Then
            ReDim _Licenses(0)
        End If

        Try
            tmp_BaseKey = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion.ToString & REG_KEY_LIC & Format(ToolIndex, "00")


            sKey = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_KEY, CType("", String))
            If Not String.IsNullOrEmpty(sKey) Then
                ' Grows the array, keeping its contents, so that a higher tool index read from the
                ' registry always has a slot.
                If ToolIndex > _Licenses.Length Then ReDim Preserve _Licenses(ToolIndex - 1)

                ' The result of SplitToolKey is not checked. Fields it could not fill keep the
                ' defaults declared above, such as an empty UID and version 0.
                SplitToolKey(MOD_Crypt.DecryptText(sKey), SoftwareVersionID, SEVersion, dtStart, dtEnd, lic_count)

                With _Licenses(ToolIndex - 1)
                    .LicUID = SoftwareVersionID
                    .LicSEVersion = SEVersion
                    .LicIndex = ToolIndex
                    .LicStartDate = CompactDateToDate(dtStart)
                    .LicEndDate = CompactDateToDate(dtEnd)
                    .LicenseCount = lic_count

                    .LicShortName = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_SHORT_NAME, CType("", String))
                    .LicName = Registry.GetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_TOOL_NAME, CType("", String))
                End With

                ReadLicense = True        'hurraaa! So far so good.
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Produces "form:count:from:to", with the form as its enum name and the dates as yyyyMMdd.
    ''' SplitLicenseProps reads this layout back.
    ''' </summary>
    Private Function CombineLicenseProps() As String
        If Me.ValidLicenses Then
            Return String.Join(":", Me.LicenseForm, Me.LicenseCount, DateToCompactDate(Me.LicenseValidFrom), DateToCompactDate(Me.LicenseValidTo))
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Needs at least four colon-separated fields. A missing or non-numeric field gives Unknown and
    ''' records "License Manipulated!!".
    ''' </summary>
    Private Function SplitLicenseProps(ByVal LicProps As String, ByRef LicForm As eLicenseForm, ByRef LicCount As Integer, ByRef FromDate As String, ByRef ToDate As String) As Boolean
        Dim s() As String = LicProps.Split(":")
        Try

            eLicenseForm.TryParse(s(0), LicForm)
            LicCount = CInt(s(1))
            FromDate = CompactDateToDate(CStr(s(2)))
            ToDate = CompactDateToDate(CStr(s(3)))
            Return True
        Catch ex As Exception
            LicForm = eLicenseForm.Unknown
            AddErrorText("License Manipulated!!")
            Return False
        End Try

    End Function

    Private Function CombineToolKey(ByVal UID As String, ByVal Version As Integer, ByVal FromDate As String, ByVal ToDate As String, ByVal LicenseCount As Integer) As String
        Return UID & ":" & Version.ToString & ":" & FromDate & ":" & ToDate & ":" & LicenseCount.ToString
    End Function

    ''' <summary>
    ''' Reverses CombineToolKey. Keys with only four fields get LicenseCount 1. A missing or
    ''' non-numeric required field makes the function return False.
    ''' </summary>
    Private Function SplitToolKey(ByVal Key As String, ByRef UID As String, ByRef Version As Integer, ByRef FromDate As String, ByRef ToDate As String, ByRef LicenseCount As Integer) As Boolean
        Dim s() As String = Key.Split(":")
        Try
            UID = CStr(s(0))
            Version = CInt(s(1))
            FromDate = s(2)
            ToDate = s(3)
            'license count is an imrovement introduced onwards Version 3.2, will be 0ne if not found
            If s.Count > 4 Then
                LicenseCount = CInt(s(4))
            Else
                LicenseCount = 1
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rearranges YYYYMMDD into DD.MM.YYYY and parses it with German culture. "0", input of six
    ''' characters or fewer, and unparsable text all give the 1.1.1800 placeholder.
    ''' </summary>
    Private Function CompactDateToDate(ByVal DateIn As String) As DateTime
        ' compact date string format: YYYYMMDD
        Dim d As String

        If DateIn = "0" Then
            Return DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True))
        End If
        Dim nfi As CultureInfo = New CultureInfo("de-DE", True)

        If DateIn.Length > 6 Then
            d = DateIn.Substring(6, 2) + "." + DateIn.Substring(4, 2) + "." + DateIn.Substring(0, 4)
        Else
            d = "01.01.1800"
        End If

        Try
            CompactDateToDate = DateTime.Parse(d, nfi, DateTimeStyles.NoCurrentDateDefault)
        Catch ex As Exception
            CompactDateToDate = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True))
        End Try

    End Function

    ''' <summary>
    ''' Each part is zero-padded, so the result is always eight digits and CompactDateToDate can
    ''' read it back to the same day.
    ''' </summary>
    Private Function DateToCompactDate(ByVal DateIn As DateTime) As String
        Return Format(DateIn, "yyyy") & Format(DateIn, "MM") & Format(DateIn, "dd")

    End Function

    ''' <summary>
    ''' Despite its name, ValueName is a subkey, and its whole tree under SOFTWARE\SubKey is
    ''' removed. Returns True only when SubKey exists and the delete succeeds.
    ''' </summary>
    Private Function DeleteKey(ByVal Root As String, ByVal SubKey As String, ByVal ValueName As String) As Boolean
        Dim BaseKey As RegistryKey = Nothing, SearchKey As RegistryKey = Nothing
        DeleteKey = False

        Try
            If Root = USER_ROOT Then
                BaseKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
            ElseIf Root = MACHINE_ROOT Then
                BaseKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            End If

            Try
                ' A root that matches neither constant leaves BaseKey as Nothing. The exception
                ' this causes is caught here and gives False.
                SearchKey = BaseKey.OpenSubKey(SubKey, True)
                If Not SearchKey Is Nothing Then
                    SearchKey.DeleteSubKeyTree(ValueName)
                    DeleteKey = True
                End If

            Catch ex As Exception
                DeleteKey = False
            End Try

            If Not SearchKey Is Nothing Then
                SearchKey.Close()
            End If

            If Not BaseKey Is Nothing Then
                BaseKey.Close()
            End If

        Catch ex As Exception
            DeleteKey = False
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Ccompare recovery readed values with real readed ones
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckLicenseValues(ByVal FoundCryptLic As Boolean, _
                            ByVal ClearLicForm As eLicenseForm, _
                            ByVal ClearLicCount As Integer, _
                            ByVal ClearLicStart As DateTime, _
                            ByVal ClearLicEnd As DateTime)
        ' The fields hold the values that ReadAllLicenses took from the encrypted properties, or
        ' from the plain values when no encrypted value existed. The first check that differs
        ' records its own message and invalidates the set, and the remaining checks are skipped.
        If _LicenseForm = ClearLicForm Then
            If _LicenseCount = ClearLicCount Then
                ' Normal licenses carry no dates, so only their form and count are compared.
                If _LicenseForm <> eLicenseForm.Normal Then
                    If _LicenseDatumVon = ClearLicStart Then
                        If _LicenseDatumBis = ClearLicEnd Then
                            'will NOT compare as the crypto license might have been deleted 
                            If Not FoundCryptLic And _ValidLicenses Then
                                'create crypted license from recovery read values
                                Dim tmp_BaseKey As String = "Software\VALRETIA\SE Tools\Version " & _LicenseVersion.ToString
                                Try
                                    ' Recreates the encrypted properties from the plain values, so
                                    ' the next ReadAllLicenses has an encrypted value to compare
                                    ' against.
                                    Registry.SetValue(MACHINE_ROOT & "\" & tmp_BaseKey, REG_LIC_PROPS, MOD_Crypt.CryptText(CombineLicenseProps()))

                                Catch ex As Exception

                                End Try
                            End If
                        Else
                            AddErrorText("License end date changed")
                            _ValidLicenses = False
                            Exit Sub
                        End If
                    Else
                        AddErrorText("License start date changed")
                        _ValidLicenses = False
                        Exit Sub
                    End If
                End If
            Else
                AddErrorText("License count changed")
                _ValidLicenses = False
                Exit Sub
            End If
        Else
            AddErrorText("License form changed")
            _ValidLicenses = False
        End If
    End Sub

    ''' <summary>
    ''' Joins messages with ", ". This code only ever appends to the text.
    ''' </summary>
    Private Sub AddErrorText(ByVal Err As String)
        If Not String.IsNullOrEmpty(_LicenseErrorText) Then _LicenseErrorText &= ", "
        _LicenseErrorText &= Err
    End Sub

    ''' <summary>
    ''' Returns False, and records which tool differs, when a non-Normal tool's own dates differ
    ''' from the main interval. For Normal, any stored tool date other than the placeholder switches
    ''' the form to Unknown.
    ''' </summary>
    Private Function CheckToolDateInterval(ByVal Lic As tLicense) As Boolean
        'check if individual date ranges are ok - will not complain if license empty (zero dates)
        'just for trial interval so we can tell the tools from each other
        If _LicenseForm = eLicenseForm.Normal Then
            ' Both dates must be the 1.1.1800 placeholder, which is what a Normal key saved
            ' without dates converts back to.
            If Lic.LicStartDate = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True)) And Lic.LicEndDate = DateTime.Parse("1.1.1800", New CultureInfo("de-DE", True)) Then
                Return True
            Else
                'we mismatched between 2 different license methods
                _LicenseForm = eLicenseForm.Unknown
                Return False
            End If
        Else
            'for anything else so far, vaidate that the license starts and ends exactly the same as the stroed main license
            If Lic.LicStartDate <> _LicenseDatumVon OrElse Lic.LicEndDate <> _LicenseDatumBis Then
                'we mismatched between 2 different license methods
                AddErrorText(String.Format("Tool {0} has different license date interval", Lic.LicShortName))
                Return False
            End If
        End If

        Return True
    End Function
#End Region
End Class
