Imports System.Text.RegularExpressions
Friend Class clsLicense
#Region " Declarations"
    ' This class encapsulates all methods for licensing.

    ' Licensing controls functionality at the start or after some but little processing has been done.
    ' Also, the license key is held in a registry entry, not in a property of the database.

    ' Thus, there is nothing inside the database as such in the license class.

    ' The license key consists of four sections separated by a dash:
    '  1. the product
    '  2. the serial, in hex digits. The serial is incremented after license creation.
    '  3. the license data (key role and expiry date), mixed up.
    '  4. the checksum over the first three sections.

    Private o__RegistryBaseKey As Microsoft.Win32.RegistryKey = Nothing
#End Region
#Region " Keys and Checksums"
    Enum enumKeyRole
        kr_Pretrial = 0
        kr_Trial = 1
        kr_Normal = 2
        kr_Diagnostic = 9
    End Enum
    Enum enumLicenseKeyStatus
        lks_Missing = 0
        lks_Invalid = 1
        lks_Unexpired = 2
        lks_Expiring = 3
        lks_Expired = 4
        lks_NonExpiring = 5
    End Enum

    Private Const T_SectionSep As String = "-"
    Private Const N_NoProduct As Integer = 0
    Private Const T_SerialisationName As String = "Serialisation"
    Private Const T_LicenseName1 As String = "License"
    Private Const T_LicenseName2 As String = "License2"

    Private Const N_MinSerial As Integer = 1
    ''' <summary>
    ''' Four hex digits hold at most 65535, matching the serial section of the key pattern.
    ''' </summary>
    Private Const N_MaxSerial As Integer = &HFFFF
    ' The serialisation data is represented by up to 4 hex digits (1..65535).

    Private Const N_MaxOpenText = 15

    Private s__Regex As String = ""
    '  The regex is constant for a given object and can be calculated in the "Get" accessor.

    Private e__KeyRole As enumKeyRole = enumKeyRole.kr_Normal
    '  Not created yet, please link into "KeyRole" only.
    Private s__KeyText As String = ""
    '  Not created yet, please link into "KeyText" only.
    Private i__InboundProduct As Integer = N_NoProduct
    Private i__OutboundProduct As Integer = N_NoProduct
    '  Standard license read from the key - not created yet.

    '  The license is non expiring if the expiry date equals this date.
    Private d__NoExpiryDate As Date = DateSerial(0, 0, 0)
    Private d__ExpiryDate As Date = DateSerial(0, 0, 0)
    Private i__ExpiryWarningPeriod As Integer = 0
    Private s__OpenText As String = ""
    '  Standard license read from the key - not created yet.
    Private i__InboundSerial As Integer = N_MinSerial
    '  Standard license read from the key - not created yet.

    Private i__ErrorFlags As Integer = 0
    ''' <summary>
    ''' Each flag is a single bit so several can be held in i__ErrorFlags at once.
    ''' </summary>
    Private Const K_MissingError As Integer = 1
    Private Const K_RegexError As Integer = 2
    Private Const K_ChecksumError As Integer = 4
    Private Const K_ProductError As Integer = 8
    Private Const K_ExpiryError As Integer = 16
    '  Errors determined at the time of loading and therefore not created yet.

    Private b__ExpiryWarning As Boolean = False
    Private s__Checksum As String = ""
    Private i__MarkerCount As Integer = -1
#End Region
#Region " Initialisation"
    Friend Sub New(ByVal i_OutboundProduct As Integer, ByVal i_ExpiryWarningPeriod As Integer)
        '  Called at the beginining of the session as the key is held in the registry, not the database.

        MyBase.New()

        Call Reset()

        ' This must be set before the key is loaded at the end, because loading the inbound
        ' product compares it with this value to set the product error.
        i__OutboundProduct = i_OutboundProduct
        i__ExpiryWarningPeriod = i_ExpiryWarningPeriod
        '  Set the expiry warning period here, rather than in the Reset procedure to avoid the need to reset it subsequently.

        s__KeyText = f_ReadStringOption(T_LicenseName2, "", "")
        '  Load the serialisation data. 

        If s__KeyText.Length > 0 Then s__KeyText = f_Unserialise(s__KeyText)
        ' Loading through KeyTextRaw also writes the key back to the settings, so construction
        ' always rewrites the stored value. An empty setting ends as a missing key.
        KeyTextRaw = s__KeyText
    End Sub
#End Region
#Region " License Setting (Setting, Reading and Change Management)"
    ''' <summary>
    ''' Returns True whenever the tell tale is absent, even when a key already exists and no trial
    ''' key is written.
    ''' </summary>
    Friend Function SetTrial(ByVal b_HasTellTale As Boolean, ByVal i_OutboundProduct As Integer, _
                             ByVal i_TrialDays As Integer, ByVal i_WarningPeriod As Integer) As Boolean
        '  Sets the trial license if the tell tale is not present.
        '  The caller must have determined whether or not the trial is allowed and pass this information as a paramter.

        SetTrial = Not b_HasTellTale

        If s__KeyText.Length = 0 AndAlso Not b_HasTellTale Then
            '  Only set a trial key is there is no key set.

            Call Reset()
            Me.OutboundProduct = i_OutboundProduct
            Me.KeyRole = enumKeyRole.kr_Trial
            Me.ExpiryDate = DateAdd(DateInterval.Day, i_TrialDays, Date.Today)
            Me.ExpiryWarningPeriod = i_WarningPeriod
            ' Create must come before the load. The load starts with Reset and rebuilds role,
            ' expiry and product from the key text, so the values set above only reach the license
            ' through the created key.
            Me.KeyTextRaw = Create()

            SetTrial = True
        End If
    End Function
    ''' <summary>
    ''' Outbound product and expiry warning period are left untouched, so they survive every key
    ''' load.
    ''' </summary>
    Friend Sub Reset()
        '  Set all error and warning flags and any class variables to an invalid state.

        s__KeyText = ""
        '  Not created yet.
        e__KeyRole = enumKeyRole.kr_Normal
        '  Not created yet.
        i__InboundProduct = N_NoProduct
        d__ExpiryDate = d__NoExpiryDate
        '  Not created yet.
        s__OpenText = ""
        '  Not created yet.
        i__InboundSerial = N_MinSerial
        '  Not created yet.

        i__ErrorFlags = 0
        '  flags for each type of error determined at the time of loading and therefore not created yet.

        b__ExpiryWarning = False
        s__Checksum = ""
        i__MarkerCount = -1
    End Sub
    Friend Property KeyText() As String
        '  This is an external interface to represent the visible license. 
        '  Trial and pretrial keys are not shown.
        Get
            Dim e_KeyRole As enumKeyRole

            e_KeyRole = e__KeyRole
            ' Keys with format errors are shown as typed. Valid trial and pretrial keys are
            ' hidden.
            If HasFormatError Then e_KeyRole = enumKeyRole.kr_Normal

            Select Case e_KeyRole
                Case enumKeyRole.kr_Normal, enumKeyRole.kr_Diagnostic
                    '  No need to wam the user on checked invalid keys. 
                    '  The user has no mechanism to check the key and the program can check it as needed.
                    KeyText = s__KeyText

                Case Else
                    KeyText = ""
            End Select
        End Get
        Set(ByVal Value As String)
            ' Writing goes straight to the raw key, so any role can be set here even though
            ' reading hides some.
            KeyTextRaw = Value
        End Set
    End Property
    Friend Property KeyTextRaw() As String
        Get
            KeyTextRaw = s__KeyText
        End Get
        Set(ByVal Value As String)
            Call p_LoadKey(Value)
            ' The text is stored as given, whether or not it passed the checks.
            p_WriteStringOption(T_LicenseName2, f_Serialise(s__KeyText), "")
            '  Save the serialisation data. See the explanation of the read.
        End Set
    End Property
    Friend Property KeyRole() As enumKeyRole
        Get
            KeyRole = e__KeyRole
        End Get
        Set(ByVal Value As enumKeyRole)
            e__KeyRole = Value
        End Set
    End Property
    Friend Property KeyRoleAsString() As String
        Get
            KeyRoleAsString = CInt(e__KeyRole).ToString
        End Get
        Set(ByVal Value As String)
            ' Only "0", "1" and "9" are recognised. Every other text, including "2", gives the
            ' normal role.
            Select Case Value
                Case 0.ToString
                    KeyRole = enumKeyRole.kr_Pretrial
                Case 1.ToString
                    KeyRole = enumKeyRole.kr_Trial
                Case 9.ToString
                    KeyRole = enumKeyRole.kr_Diagnostic
                Case Else
                    KeyRole = enumKeyRole.kr_Normal
            End Select
        End Set
    End Property
    Friend Property InboundProduct() As Integer
        Get
            InboundProduct = i__InboundProduct
        End Get
        Set(ByVal Value As Integer)
            i__InboundProduct = Value
            ' The product error follows every assignment, including N_NoProduct from a failed
            ' parse.
            p_WriteErrorFlag(K_ProductError, i__InboundProduct <> i__OutboundProduct)
        End Set
    End Property
    Friend Property InboundProductAsString() As String
        Get
            InboundProductAsString = i__InboundProduct.ToString
        End Get
        Set(ByVal Value As String)
            Try
                Me.InboundProduct = CInt(Value)
            Catch ex As Exception
                Me.InboundProduct = N_NoProduct
            End Try
        End Set
    End Property
    Friend Property OutboundProduct() As Integer
        Get
            OutboundProduct = i__OutboundProduct
        End Get
        Set(ByVal Value As Integer)
            i__OutboundProduct = Value
        End Set
    End Property
    Friend Property OutboundProductAsString() As String
        Get
            OutboundProductAsString = i__OutboundProduct.ToString
        End Get
        Set(ByVal Value As String)
            Try
                Me.OutboundProduct = CInt(Value)
            Catch ex As Exception
                Me.OutboundProduct = N_NoProduct
            End Try
        End Set
    End Property
    '  Having an expiry date automativally makes the license a restricted version.
    '  Having an expiry warning period automatically represents the expiry status of the license.

    Friend ReadOnly Property HasExpiryDate() As Boolean
        Get
            ' The sentinel date from DateSerial(0, 0, 0) marks a non expiring key. A real expiry
            ' on that same date would read as none.
            HasExpiryDate = d__ExpiryDate <> d__NoExpiryDate
        End Get
    End Property
    Friend Property ExpiryDate() As Date
        Get
            ExpiryDate = d__ExpiryDate
        End Get
        Set(ByVal Value As Date)
            d__ExpiryDate = Value

            If HasExpiryDate = False Then
                b__ExpiryWarning = False
                '  Has no meaning without an expiry date.

                p_WriteErrorFlag(K_ExpiryError, False)

            Else
                ' A key counts as expired only once today is more than one day past the expiry
                ' date. With expiry on day D, day D+1 is still not expired and D+2 is.
                p_WriteErrorFlag(K_ExpiryError, Date.Today > DateAdd(DateInterval.Day, 1, d__ExpiryDate))
                If i__ExpiryWarningPeriod > 0 Then
                    ' The warning needs a key that is not expired and a today later than expiry
                    ' minus the period. With a period of 7 it starts on D-6. With a period of zero
                    ' or less the flag keeps whatever value it already had.
                    b__ExpiryWarning = Not f_ReadErrorFlag(K_ExpiryError) And _
                                       (Date.Today > DateAdd(DateInterval.Day, -i__ExpiryWarningPeriod, d__ExpiryDate))
                End If
            End If
        End Set
    End Property
    Friend Property ExpiryDateAsString() As String
        Get
            ' "0" stands for no expiry date and is read back as such by the setter.
            Dim s_Return As String = 0.ToString
            Dim n_Month As Integer = 0
            Dim n_Day As Integer = 0

            If HasExpiryDate Then
                '  Internal values have two digits.
                Dim n_Year As Integer = DatePart(DateInterval.Year, d__ExpiryDate)
                n_Month = DatePart(DateInterval.Month, d__ExpiryDate)
                n_Day = DatePart(DateInterval.Day, d__ExpiryDate)

                ' This gives six digits YYMMDD. Month 4 and day 9 become "04" and "09", and the
                ' year keeps only its last two digits.
                s_Return = Microsoft.VisualBasic.Right(Format(n_Year, "0#"), 2) + Format(n_Month, "0#") + Format(n_Day, "0#")
            End If
            ExpiryDateAsString = s_Return
        End Get
        Set(ByVal Value As String)
            Dim d_Expiry As Date = d__NoExpiryDate

            Try
                ' A value of zero means no expiry date. Any value that fails to convert or is
                ' shorter than six characters also ends with no expiry date.
                If CLng(Value) <> 0 Then
                    d_Expiry = DateSerial(CInt(Value.Substring(0, 2)), CInt(Value.Substring(2, 2)), CInt(Value.Substring(4, 2)))
                End If
            Catch ex As Exception
                d_Expiry = d__NoExpiryDate
            End Try
            ExpiryDate = d_Expiry
        End Set
    End Property
    Friend Property ExpiryWarningPeriod() As Integer
        Get
            ExpiryWarningPeriod = i__ExpiryWarningPeriod
        End Get
        Set(ByVal Value As Integer)
            ' Reassigning the expiry date recalculates the warning flag for the new period.
            i__ExpiryWarningPeriod = Value
            '  Reapply the expiry date to recalculate the expiry warning.
            ExpiryDate = ExpiryDate
        End Set
    End Property

    Friend ReadOnly Property DaysLeft() As Long
        Get
            '  Always use the day date format to avoid errors.
            DaysLeft = 0
            If HasExpiryDate Then
                ' The expiry day itself counts as a day left. Expiry today gives 1, expiry
                ' yesterday gives 0, and anything earlier is clamped to 0.
                DaysLeft = DateDiff(DateInterval.Day, Date.Today, DateAdd(DateInterval.Day, 1, ExpiryDate))
                If DaysLeft < 0 Then DaysLeft = 0
            End If
        End Get
    End Property
    Friend ReadOnly Property LicenseStatus() As enumLicenseKeyStatus
        Get
            LicenseStatus = enumLicenseKeyStatus.lks_Invalid

            If f_ReadErrorFlag(K_MissingError) Then
                LicenseStatus = enumLicenseKeyStatus.lks_Missing
            ElseIf HasFormatError Then
                LicenseStatus = enumLicenseKeyStatus.lks_Invalid
            ElseIf HasExpiryDate Then
                If f_ReadErrorFlag(K_ExpiryError) Then
                    LicenseStatus = enumLicenseKeyStatus.lks_Expired
                ElseIf HasExpiryWarning Then
                    LicenseStatus = enumLicenseKeyStatus.lks_Expiring
                Else
                    LicenseStatus = enumLicenseKeyStatus.lks_Unexpired
                End If
            ElseIf i__ErrorFlags = 0 Then
                LicenseStatus = enumLicenseKeyStatus.lks_NonExpiring
            End If
        End Get
    End Property
    Friend ReadOnly Property HasUsableLicense(Optional ByVal i_MarkerCount As Integer = -1) As Boolean
        Get
            HasUsableLicense = False

            Select Case LicenseStatus
                Case enumLicenseKeyStatus.lks_Missing, enumLicenseKeyStatus.lks_Invalid, enumLicenseKeyStatus.lks_Expired
                    HasUsableLicense = False
                Case enumLicenseKeyStatus.lks_Unexpired, enumLicenseKeyStatus.lks_Expiring, enumLicenseKeyStatus.lks_NonExpiring
                    HasUsableLicense = True
            End Select
        End Get
    End Property
    Friend ReadOnly Property LicenseStatusAsString() As String
        Get
            Dim s_Text As String = ""

            Select Case LicenseStatus
                Case enumLicenseKeyStatus.lks_Missing
                    s_Text = My.Resources.T_LicenseKeyMissing

                Case enumLicenseKeyStatus.lks_Unexpired
                    s_Text = My.Resources.T_LicenseTrialIsExpiring

                Case enumLicenseKeyStatus.lks_Expiring
                    s_Text = My.Resources.T_LicenseTrialExpiringNow

                Case enumLicenseKeyStatus.lks_Expired
                    s_Text = My.Resources.T_LicenseTrialExpired

                Case enumLicenseKeyStatus.lks_NonExpiring
                    s_Text = My.Resources.T_LicenseValid

                Case Else
                    s_Text = My.Resources.T_LicenseInvalid
            End Select

            ' The resource texts receive, in order, the formatted expiry date, days left, error
            ' flags and purchase caption.
            LicenseStatusAsString = f_Format(s_Text, Format(ExpiryDate, o_G.Options.DateDisplayFormat), _
                                             DaysLeft.ToString, i__ErrorFlags.ToString, f_Format(My.Resources.T_BtnPurchaseCaption))
        End Get
    End Property
    Friend ReadOnly Property LicenseStatusAsColor() As Color
        Get
            '  Okay, this does not properly belong here, but saves onerous multiple redundant coding in numerous modules.

            Select Case LicenseStatus
                Case enumLicenseKeyStatus.lks_Missing, enumLicenseKeyStatus.lks_Invalid, enumLicenseKeyStatus.lks_Expired
                    LicenseStatusAsColor = Color.LightCoral
                Case enumLicenseKeyStatus.lks_Expiring
                    LicenseStatusAsColor = Color.Yellow
                Case enumLicenseKeyStatus.lks_Unexpired, enumLicenseKeyStatus.lks_NonExpiring
                    LicenseStatusAsColor = Color.PaleGreen
            End Select
        End Get
    End Property
    '  Unexpired and non expiring are good colors.
    '  Missing, invalid and expired are bad colors.
    Friend ReadOnly Property HasPurchaseWarning() As Boolean
        Get
            ' Any status not listed below also prompts for a purchase.
            HasPurchaseWarning = True

            Select Case LicenseStatus
                Case enumLicenseKeyStatus.lks_Missing, enumLicenseKeyStatus.lks_Invalid, _
                        enumLicenseKeyStatus.lks_Expiring, enumLicenseKeyStatus.lks_Expired
                    HasPurchaseWarning = True
                Case enumLicenseKeyStatus.lks_Unexpired, enumLicenseKeyStatus.lks_NonExpiring
                    HasPurchaseWarning = False
            End Select
        End Get
    End Property
    '  Set to buy if no license or license status is invalid or expiring or expired.

    Friend ReadOnly Property HasFormatError() As Boolean
        '  Those keys with invalid regex are even more invalid than keys with checksum errors.
        Get
            ' Product and expiry errors are excluded here. They affect the status but not the
            ' format test.
            HasFormatError = f_ReadErrorFlag(K_MissingError) Or _
                f_ReadErrorFlag(K_RegexError) Or _
                f_ReadErrorFlag(K_ChecksumError)
        End Get
    End Property
    '  Invalid cases under the Regex are considered format errors for all purposes.
    Private Sub p_WriteErrorFlag(ByVal i_Flag As Integer, Optional ByVal b_Status As Boolean = True)
        If b_Status Then
            i__ErrorFlags = i__ErrorFlags Or i_Flag
        Else
            i__ErrorFlags = i__ErrorFlags And Not i_Flag
        End If
    End Sub
    Private Function f_ReadErrorFlag(ByVal i_Flag As Integer) As Boolean
        ' This is true only when every bit of the mask is set, which for these single-bit flags
        ' means the one flag.
        Return (i__ErrorFlags And i_Flag) = i_Flag
    End Function

    Friend ReadOnly Property HasExpiryWarning() As Boolean
        Get
            Return b__ExpiryWarning
        End Get
    End Property
    '  Warning if license can be used but expires in less than the set number of days.
    ' This format resides in the key, not the license.
    Friend Property InboundSerial() As Integer
        Get
            InboundSerial = i__InboundSerial
        End Get
        Set(ByVal Value As Integer)
            i__InboundSerial = Value
        End Set
    End Property
    Friend Property InboundSerialAsString() As String
        Get
            InboundSerialAsString = f_Hex(InboundSerial, 0).ToUpper
        End Get
        Set(ByVal s_Serial As String)
            Try

                ' A failed parse falls back to the minimum serial. The key pattern limits the
                ' section to four hex digits, so at most 65535.
                InboundSerial = Convert.ToInt32(s_Serial, 16)
                '  The serialisation data is represented by 4 hex digits.
            Catch ex As Exception
                InboundSerial = N_MinSerial
            End Try
        End Set
    End Property
    Friend Property OutboundSerial() As Integer
        Get
            ' Stored values outside 1 to 65535 are read as 1.
            OutboundSerial = f_ReadIntegerOption(T_SerialisationName, N_MinSerial, N_MaxSerial, N_MinSerial, "")
        End Get
        Set(ByVal Value As Integer)
            ' Out of range values wrap to the minimum, so incrementing 65535 stores 1 again.
            If Value < N_MinSerial Or Value > N_MaxSerial Then Value = N_MinSerial
            Call p_WriteIntegerOption(T_SerialisationName, Value, "")
        End Set
    End Property
    Friend Property OutboundSerialAsString() As String
        '  The serialisation data is represented by 4 hex digits = 2 bytes = 1 integer (0..65535).
        Get
            OutboundSerialAsString = Hex(OutboundSerial).ToUpper
        End Get
        Set(ByVal s_Serial As String)
            Try
                OutboundSerial = Convert.ToInt32(s_Serial, 16)
                '  The serialisation data is represented by 4 hex digits.
            Catch ex As Exception
                OutboundSerial = N_MinSerial
            End Try
        End Set
    End Property

    Friend Property OpenText() As String
        '  The open data is a short string without separators to use as a name only. (Blanked by default).
        Get
            OpenText = s__OpenText
        End Get
        Set(ByVal Value As String)
            '  This property handles all of the formatting on its own.
            Value = Value.Replace(" ", "")
            Value = Value.Replace("@", "")
            Value = Value.Replace(".", "")
            Value = Value.Replace("_", "")
            Value = Value.Replace("-", "")

            ' Separator characters are removed first and the result is cut to 15 characters, so "
            ' a.b@c_d-e " becomes "ABCDE".
            s__OpenText = Left(Value.Trim.ToUpper, N_MaxOpenText)
        End Set
    End Property
#End Region
#Region " Key management (creation and checking)"
    Private ReadOnly Property KeyRegex() As String
        Get
            ' The pattern is built once per object and cached. Only uppercase hex passes, and the
            ' product section allows decimal digits only.
            If s__Regex.Length = 0 Then
                '  1 - 4 digits.
                s__Regex &= "\d{1,4}"
                '  -
                s__Regex &= T_SectionSep
                '  group a: 1 - 4 hexdigits
                s__Regex &= "[0-9A-F]{1,4}"
                '  -
                s__Regex &= T_SectionSep
                '  group b: 2 - 7 hexdigits
                s__Regex &= "[0-9A-F]{2,7}"
                '  -
                s__Regex &= T_SectionSep
                '  group c: 1 or more hexdigits
                s__Regex &= "([0-9A-F]+)"
            End If
            KeyRegex = s__Regex
        End Get
    End Property

    Private Sub p_LoadKey(ByVal s_Text As String)
        '  Called from the external interface and from the startup for forcible creation of the initial key.
        '  This procedure ensures that the error flags are properly set.

        Dim s_Key() As String = New String() {""}

        Call Reset()

        '  This is the cardinal test for the key's existence.
        s__KeyText = s_Text
        If s__KeyText.Length = 0 Then
            p_WriteErrorFlag(K_MissingError, True)
            Exit Sub
        End If

        '  At this point, the license can be read.
        '  First test the Regex to verify that the basic key format test has been passed.
        If System.Text.RegularExpressions.Regex.IsMatch(s__KeyText, KeyRegex) = False Then
            ' The pattern carries no anchors, so any text containing a matching run passes this
            ' test.
            p_WriteErrorFlag(K_RegexError, True)
            Exit Sub
        End If

        '  For all keys which pass the format test.
        Try
            s_Key = s__KeyText.Split(CChar(T_SectionSep))

            '  Test the hash now. 
            s__Checksum = s_Key(3)
            ' The sections are joined without separators before hashing, exactly as in Create. A
            ' mismatch leaves product, serial, role and expiry at their Reset values.
            If f_Hash(s_Key(0) & s_Key(1) & s_Key(2)) <> s__Checksum Then
                p_WriteErrorFlag(K_ChecksumError, True)
                Exit Sub
            End If

            InboundProductAsString = s_Key(0)
            InboundSerialAsString = s_Key(1)

            '  The main data section is mixed up.
            s_Key(2) = f_PlugBoard(s_Key(2))
            ' The first unmixed character is the role digit and the rest is the expiry text, so
            ' every role value must stay a single digit.
            KeyRoleAsString = s_Key(2).Substring(0, 1)
            ExpiryDateAsString = s_Key(2).Substring(1)

        Catch ex As Exception
            ' Any exception after the pattern test, such as a missing section or a data section
            ' too short for Substring, is recorded as a regex error so it counts as a format
            ' error.
            p_WriteErrorFlag(K_RegexError, True)
            Exit Sub
        End Try
    End Sub

    Friend Function Create() As String
        ' Form the license from its component parts.
        Dim s_Key(3) As String

        s_Key(0) = OutboundProductAsString
        '  The license type is sent to the caller.
        s_Key(1) = OutboundSerialAsString
        ' The key carries the serial read before this increment. The stored counter then moves on,
        ' so a key that is never loaded still uses up its serial.
        OutboundSerial += 1
        '  Only keys which get this far consume a serial number.
        '  They can be lost in some way later (eg transmission).

        s_Key(2) = KeyRoleAsString
        ' Before mixing, the data section is 2 characters (role plus "0") or 7 characters (role
        ' plus YYMMDD).
        s_Key(2) &= ExpiryDateAsString
        s_Key(2) = f_PlugBoard(s_Key(2))

        s_Key(3) = f_Hash(s_Key(0) & s_Key(1) & s_Key(2))
        Create = Join(s_Key, T_SectionSep)
    End Function
    Private Function f_ImportInt32(ByVal s_Int32 As String) As Integer
        'This function converts only those values which pass the hex regex. 
        'A zero result could be a bad character set in the input string which resulted in a zero output.
        'This Is simpler than adding a validity Return.

        Try
            f_ImportInt32 = Convert.ToInt32(s_Int32, 16)
        Catch ex As Exception
            f_ImportInt32 = 0
        End Try
    End Function
    Private Function f_ExportInt32(ByVal i_Int32 As Integer) As String
        'This function outputs an empty string for a zero input.
        'It relies on the receiving function's input regex to maintain the required output width.

        f_ExportInt32 = ""
        If i_Int32 <> 0 Then
            f_ExportInt32 = Hex(i_Int32).ToUpper
        End If
    End Function
#End Region
#Region " Debugging and Cleanup"
    ''' <summary>
    ''' Reading OutboundSerial here only reads the setting and consumes no serial.
    ''' </summary>
    Friend Function Dump(ByVal s_Caption As String, ByVal b_Extended As Boolean) As String
        'Dump the raw data of the license.
        Dim s_Text As String = ""

        s_Text &= f_Format("%1%", s_Caption)
        s_Text &= f_Format("%n%Visible key <%1%>", KeyText)
        s_Text &= f_Format("%n%Raw key <%1%>", KeyTextRaw)
        s_Text &= f_Format("%n% Key Role: ""%1%"" (%2%)", KeyRoleAsString, KeyRole.ToString)
        s_Text &= f_Format("%n% Outbound product: ""%1%"" (%2%)", OutboundProductAsString, OutboundProduct.ToString)
        s_Text &= f_Format("%n% Inbound product: ""%1%"" (%2%)", InboundProductAsString, InboundProduct.ToString)
        s_Text &= f_Format("%n% Has expiry date: %1%", HasExpiryDate.ToString)
        If HasExpiryDate Then s_Text &= f_Format("%n%  Expiry date: ""%1%"" (%2%) (%3% days left)", ExpiryDateAsString, _
                                                 Format(ExpiryDate, o_G.Options.DateDisplayFormat), DaysLeft.ToString)
        s_Text &= f_Format("%n% Expiry warning period: %1% days", ExpiryWarningPeriod.ToString)
        s_Text &= f_Format("%n% Outbound serial: %1%", OutboundSerial.ToString)
        s_Text &= f_Format("%n% Inbound serial: %1%", InboundSerial.ToString)
        s_Text &= f_Format("%n% Open text: ""%1%""", OpenText)
        s_Text &= f_Format("%n% Checksum: ""%1%""", s__Checksum)

        s_Text &= f_Format("%n% Key Missing error: %1%", f_ReadErrorFlag(K_MissingError).ToString)
        s_Text &= f_Format("%n% Key Checksum error: %1%", f_ReadErrorFlag(K_ChecksumError).ToString)
        s_Text &= f_Format("%n% Key Regex error: %1%", f_ReadErrorFlag(K_RegexError).ToString)

        s_Text &= f_Format("%n% Key Format error: %1%", HasFormatError.ToString)
        s_Text &= f_Format("%n% Product error: %1%", f_ReadErrorFlag(K_ProductError).ToString)
        s_Text &= f_Format("%n% Key Expiry error: %1%", f_ReadErrorFlag(K_ExpiryError).ToString)
        s_Text &= f_Format("%n% Key Expiry warning: %1%", HasExpiryWarning.ToString)

        s_Text &= f_Format("%n% Has usable license: %1%", HasUsableLicense.ToString)
        s_Text &= f_Format("%n% License status: %1% (%2%)", LicenseStatus.ToString, LicenseStatusAsString)
        s_Text &= f_Format("%n% Has Purchase warning: %1%", HasPurchaseWarning.ToString)

        Dump = s_Text
    End Function

    Friend Sub Destroy()
        ' It is called only during the finalisation phase of the program, and before any normal cleaning.
        If o__RegistryBaseKey IsNot Nothing Then
            o__RegistryBaseKey.Close()
            o__RegistryBaseKey = Nothing
        End If
    End Sub
#End Region
End Class
