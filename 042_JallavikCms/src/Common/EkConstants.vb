Imports System.Configuration

Namespace Common
''' <summary>
''' The class has no instance fields, so its instance methods need an object only to be called.
''' Shared members, including the two key arrays, are not serialized with an instance.
''' </summary>
<Serializable()> _
Public Class EkConstants

    ' Summary:
    '       Database command timeout, in seconds.

    Public Shared ReadOnly Property SqlCommandTimeout() As Integer
        Get
            Dim iTimeout As Integer = 30
            ' A missing or empty setting keeps the 30-second default.
            If (ConfigurationManager.AppSettings("SqlCommandTimeoutSeconds") IsNot Nothing AndAlso ConfigurationManager.AppSettings("SqlCommandTimeoutSeconds") <> "") Then

                Int32.TryParse(ConfigurationManager.AppSettings("SqlCommandTimeoutSeconds"), iTimeout)
            End If
            Return iTimeout
        End Get
    End Property

    Public Const AdminUser As Long = 1L
    Public Const BuiltIn As Long = 999999999L
    Public Const InternalAdmin As Long = 18611864L
    Public Const g_IMAGE As Long = 1L
    Public Const g_FILE As Long = 2L
    ''' <summary>
    ''' These arrays are shared and not read-only, so an element changed by one caller is seen by
    ''' every caller in the process.
    ''' </summary>
    Public Shared g_AssetTypeSubfieldKeys As String() = {"ImageUrl"}
    Public Shared m_AssetInfoKeys As String() = {"AssetID", "AssetVersion", "AssetFilename", "MimeType", "FileExtension", _
                                                "MimeName", "ImageUrl", "MediaAsset"}
    Public Const g_AllMemberShipGroup As Long = 888888L
    Public Const g_EveryOneGroup As Integer = 2
    Public Const g_AdminGroup As Integer = 1
    Public Const g_lADUserPassError As Long = -2147023570L
    Public Const g_lSuccess As Long = 0L
    Public Const g_lFailure As Long = 1L
    ''' <summary>
    ''' Boolean status values run opposite to the Long ones: True means failure and False means
    ''' success. Test against these constants rather than a literal True.
    ''' </summary>
    Public Const g_bSuccess As Boolean = False
    Public Const g_bFailure As Boolean = True
    Public Const g_lDisabled As Long = 0L
    Public Const g_lEnabled As Long = 1L
    Public Const g_lCMSName As Long = 1L
    Public Const g_lADName As Long = 2L
    Public Const g_lADAuthDisabled As Long = 0L
    Public Const g_lADAuthEnabled As Long = 1L
    Public Const g_lLDAPAuthEnabled As Long = 2L
    Public Const g_lInclude As Long = 1L
    Public Const g_lExclude As Long = 0L
    Public Const g_lDontConsider As Long = 2L
    ''' <summary>
    ''' Error codes count up by one from each base (UsersBase, SiteBase, UsrAuthBase). New codes go
    ''' inside their group and must stay distinct from existing ones.
    ''' </summary>
    Public Const g_lUsersBaseError As Long = -2147220992L
    Public Const g_lGetSettingError As Long = -2147220991L
    Public Const g_lGetADSettingError As Long = -2147220990L
    Public Const g_lADAuthenticationError As Long = -2147220989L
    Public Const g_lGetCMSUserError As Long = -2147220988L
    Public Const g_lCMSAuthenticationError As Long = -2147220987L
    Public Const g_lGetMappingError As Long = -2147220986L
    Public Const g_lGetADUserError As Long = -2147220985L
    Public Const g_lUpdateCMSUserError As Long = -2147220984L
    Public Const g_lGetADUserGroupError As Long = -2147220983L
    Public Const g_lGetCMSUserGroupError As Long = -2147220982L
    Public Const g_lGetCMSGroupError As Long = -2147220981L
    Public Const g_lGetCMSGroupAddError As Long = -2147220980L
    Public Const g_lGetCMSGroupDeleteError As Long = -2147220979L
    Public Const g_lAddCMSUserError As Long = -2147220978L
    Public Const g_lGroupCompareError As Long = -2147220977L
    Public Const g_lAddUserFromADError As Long = -2147220976L
    Public Const g_lAuthenticationError As Long = -2147220975L
    Public Const g_lPermissionError As Long = -2147220974L
    Public Const g_lAddUserError As Long = -2147220973L
    Public Const g_lADDomainError As Long = -2147220972L
    Public Const g_lADGroupError As Long = -2147220971L
    Public Const g_lAddGroupError As Long = -2147220970L
    Public Const g_lUpdateADUserGroupInfo As Long = -2147220969L
    Public Const g_lSiteBaseError As Long = -2147220892L
    Public Const g_lGeneralError As Long = -2147220891L
    Public Const g_lUpdateADMappingError As Long = -2147220890L
    Public Const g_lUsrAuthBaseError As Long = -2147220792L
    Public Const g_lBlankDomainOrUsername As Long = -2147220791L
    Public Const g_lUserGroupInfoError As Long = -2147220789L
    Public Const g_lInvalidMappingError As Long = -2147220788L
    Public Const g_lInvalidAttributeerror As Long = -2147220787L
    Public Const g_lInvalidFilterError As Long = -2147220786L
    Public Const g_lOracle As Long = 1L
    Public Const g_lOracle8 As Long = 2L
    ''' <summary>
    ''' The database kinds are distinct powers of two, so any of them OR-ed together stays
    ''' distinguishable.
    ''' </summary>
    Public Const g_lMsSql As Long = 4L
    Public Const g_lMySql As Long = 8L
    Public Const g_lAccess As Long = 16L
    Public Const g_lMs As Long = 32L
    Public Const g_AuthorType As Integer = 1000
    Public Const g_MemberShipType As Integer = 2000
    ''' <summary>
    ''' This equals g_AuthorType + g_MemberShipType (1000 + 2000).
    ''' </summary>
    Public Const g_BothGroupTypes As Integer = 3000
    ''' <summary>
    ''' These carry the same values as ALL_CONTENT_LANGUAGES and CONTENT_LANGUAGES_UNDEFINED below,
    ''' so change them together.
    ''' </summary>
    Public Const g_AllContentLanguages As Integer = -1
    Public Const g_UnDefinedContentLanguage As Integer = 0
    Public Const g_QStringApprovedList As String = "id,cmsmode,ekfrm,terms,searchtype,fragment,preview,eky,ekm,calendarid,langtype,calid"

    ' Summary:
    '       Indicates all locales that are enabled for the site.

    Public Const ALL_CONTENT_LANGUAGES As Integer = -1

    ' Summary:
    '       Acts as a placeholder for a content object that does not have language.  A site
    '       visitor can view all these types of content objects regardless of the locale they
    '       choose for viewing the site.

    Public Const CONTENT_LANGUAGES_UNDEFINED As Integer = 0
    Public Const EndDateActionType_archive_display As Integer = 2
    Public Const EndDateActionType_refresh As Integer = 3

    ' Summary:
    '       UserOpenMode - Public View

    Public Const g_UserOpModePublicView As Integer = 0

    ' Summary:
    '       UserOpenMode = Work Area

    Public Const g_UserOpModeWorkArea As Integer = 1

    ' Summary:
    '       ContentType = All Types

    Public Const CMSContentType_AllTypes As Integer = -1

    ' Summary:
    '       ContentType = eWorkHTMLForm

    Public Const CMSContentType_Content As Integer = 1

    ' Summary:
    '       ContentType = eWorkForm

    Public Const CMSContentType_Forms As Integer = 2

    ' Summary:
    '       ContentType = eArchiveWorkHTMLForm

    Public Const CMSContentType_Archive_Content As Integer = 3

    ' Summary:
    '       ContentType = eArchiveWorkForm

    Public Const CMSContentType_Archive_Forms As Integer = 4

    ' Summary:
    '       ContentType = eContentLibraryItem

    Public Const CMSContentType_Library As Integer = 7

    ' Summary:
    '       ContentType = eNonImageLibraryItem

    Public Const CMSContentType_NonImageLibrary As Integer = 9

    ' Summary:
    '       ContentType = ePDF

    Public Const CMSContentType_PDF As Integer = 10

    ' Summary:
    '       ContentType = eMediaItem

    Public Const CMSContentType_Media As Integer = 104

    ' Summary:
    '       ContentType = eDocumentItem

    Public Const CMSContentType_OfficeDoc As Integer = 101

    ' Summary:
    '       ContentType = eArchiveMediaItem

    Public Const CMSContentType_Archive_Media As Integer = 12

    ' Summary:
    '       ContentType = eCommentItem

    Public Const CMSContentType_BlogComments As Integer = 13

    ' Summary:
    '       ContentType = eXmlConfigItem

    Public Const CMSContentType_XmlConfig As Integer = 14

    ' Summary:
    '       ContentType = eNonLibraryForms

    Public Const CMSContentType_NonLibraryForms As Integer = 98

    ' Summary:
    '       ContentType = eNonLibraryContent

    Public Const CMSContentType_NonLibraryContent As Integer = 99

    ''' <summary>
    ''' This value lies inside the archive asset range (1100 to 2099), so IsArchiveAssetContentType
    ''' excludes it by name. Any other type numbered in that range is treated as an archived asset.
    ''' </summary>
    Public Const CMSContentType_DiscussionTopic As Integer = 1111

    ' Summary:
    '       ContentType = CMSContentType_CatalogEntry

    Public Const CMSContentType_CatalogEntry As Integer = 3333

    ''' <summary>
    ''' Regular managed assets occupy 100 through 1099 (100 + 999), which gives the 1000 slots of
    ''' MaxNumManagedAssetTypes.
    ''' </summary>
    Public Const ManagedAsset_Min As Integer = 100
    Public Const ManagedAsset_Max As Integer = ManagedAsset_Min + 999

    Public Const CMSContentType_Archive_OfficeDoc As Integer = 1101
    Public Const CMSContentType_Archive_ManagedFiles As Integer = 1102
    Public Const CMSContentType_Archive_MultiMedia As Integer = 1104
    Public Const CMSContentType_Archive_Images As Integer = 1106
    Public Const Archive_ManagedAsset_Min As Integer = 1100
    ''' <summary>
    ''' The archive asset range is the regular range shifted by 1000, the same offset the
    ''' Make...ContentType helpers add or subtract: 104 maps to 1104 and 106 to 1106. Changing one
    ''' range without the other breaks that round trip.
    ''' </summary>
    Public Const Archive_ManagedAsset_Max As Integer = 2099

    Public Const ContentTypeUrlParam As String = "ContType"

    ' For managed assets, the number of loadable assets we support.
    ' Type value are: Unknown_100 to Unknown_1099
    Public Const MaxNumManagedAssetTypes As Integer = 1000

    ' Summary:
    '       A list of tags used to strip out javaScript in html forms.

    Public Const g_FormElementTags As String = "ektdesignns_checklist|ektdesignns_choices|ektdesignns_calendar|textarea|input|select|ektend"

    Public Const CustomHtml As Integer = 9001
    Public Const CustomForms As Integer = 9002
    ''' <summary>
    ''' This and the two below are 9000 plus the regular type: 9101 for OfficeDoc 101, 9104 for
    ''' Media 104 and 9106 for ImageContent 106.
    ''' </summary>
    Public Const CustomDocuments As Integer = 9101
    Public Const CustomImages As Integer = 9106
    Public Const CustomMultiMedia As Integer = 9104

    ' Summary:
    '       Indicates the ImageContent type. 

    Public Const ImageContent As Integer = 106

    ' Summary:
    '       Represent CMSContentType_xml

    Public Const XmlContent As Integer = 2222
    ''' <summary>
    ''' 2223 is above Archive_ManagedAsset_Max, so none of the archive helpers below treat it as an
    ''' archive type.
    ''' </summary>
    Public Const Archive_XmlContent As Integer = 2223

    Public Const PCI_COMPLIANCE_PASSWORD_EXPIRATION_DAYS As Integer = 90
    Public Const PCI_COMPLIANCE_PASSWORD_GRACE_DAYS As Integer = 5

    Public Const XmlSearch_DisplayType_MultiSelect As Integer = 2

    ' Using the System.Drawing.Image.GetThumbnailImage
    '   you will get aliasing when the thumbnail dimensions
    '   differ greatly from the image dimensions.
    '   We will specify a min thumbnail whose aspect ratio
    '   will always be the same as the image being thumbnailed.
    Public Const DefaultThumbnailWidth As Integer = 125
    Public Const DefaultThumbnailHeight As Integer = 125

    Public Const cWhiteSpace As String = " " & vbCr & vbLf & vbTab
    ''' <summary>
    ''' This is built from cWhiteSpace, so a character added there also ends a tag name.
    ''' </summary>
    Public Const cTagNameTerminators As String = ">/" & cWhiteSpace

    ''' <summary>
    ''' This is the ANSI entry point. VB copies what the API writes into lpBuffer back into the
    ''' string, so nBufferLength must not exceed the string's length.
    ''' </summary>
    Public Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer

    ' Summary:
    '       Delimiter used for property, cascade and security setting field.

    Public Const c_strDelimiter As String = "|"

    ' Summary:
    '       Text property

    Public Const TEXT_PROP As String = "text"

    ' Summary:
    '       Date property

    Public Const DATE_PROP As String = "date"

    ' Summary:
    '       Selectm property

    Public Const SELECT_PROP As String = "select"

    ' Summary:
    '       Select1 property

    Public Const SELECT1_PROP As String = "select1"

    ' Summary:
    '       Boolean property

    Public Const BOOLEAN_PROP As String = "boolean"

    ' Summary:
    '       Number property

    Public Const NUMBER_PROP As String = "number"

    ' Summary:
    '       Byte property

    Public Const BYTE_PROP As String = "byte"

    ' Summary:
    '       Double property

    Public Const DOUBLE_PROP As String = "double"

    ' Summary:
    '       Float property

    Public Const FLOAT_PROP As String = "float"

    ' Summary:
    '       Integer property

    Public Const INTEGER_PROP As String = "integer"

    ' Summary:
    '       Long property

    Public Const LONG_PROP As String = "long"

    ' Summary:
    '       Short property

    Public Const SHORT_PROP As String = "short"

    ' Summary:
    '       XMLNameSpace Standard Prefix flag

    Public Const STANDARD_PROP As Integer = 0

    ' Summary:
    '       XMLNameSpace added for DMS supports flag

    Public Const DMS_PROP As Integer = 1

    ' Summary:
    '       XMLNameSpace added for property flag

    Public Const CUSTOM_PROP As Integer = 2

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_Html As Integer = 0

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_Meta As Integer = 1

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_Collection As Integer = 2

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_ListSummary As Integer = 3

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_Content As Integer = 4

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_Image As Integer = 5

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_HyperLink As Integer = 6

    ' Summary:
    '       Meta tag type flag

    Public Const MetaTagType_File As Integer = 7
    Public Const MetaTagType_Menu As Integer = 8
    Public Const MetaTagType_User As Integer = 9
    Public Const MetaTagType_SingleContent As Integer = 10
    Public Const MetaTagType_CallToAction As Integer = 11

    ' Summary:
    '       Meta tag searchable flag

    Public Const MetaTagType_Searchable As Integer = 100

    '/ Only the protocol
    '/ Only the DomainPath
    ' Summary:
    '       Removes the protocol fromthe DomainPath -- Will return onlt the DomainPath
    Public Shared Function GetDomainPath(ByVal ADsPath As String) As String
        Dim Loc As Integer
        Dim start_loc As Integer
        Dim found_it As Boolean
        Dim result As String

        result = ""
        start_loc = 1
        Do
            Loc = InStr(start_loc, ADsPath, "DC=")
            If IsDBNull(Loc) Or Loc = 0 Then
                found_it = True
            Else
                Loc = Loc + Len("DC=")
                start_loc = InStr(Loc, ADsPath, ",")
                ' The last component has no trailing comma, so it runs to the end. Putting
                ' start_loc past the end also makes the next InStr return 0, which ends the loop.
                If start_loc = 0 Then
                    start_loc = Len(ADsPath) + 1
                End If


                Dim strCut As String = Mid$(ADsPath, Loc, start_loc - Loc)
                If Len(result) = 0 Then
                    result = strCut
                Else
                    result = result & "." & strCut
                End If


                If start_loc = 0 Then
                    start_loc = Len(ADsPath) + 1
                Else

                    start_loc = start_loc + Len(",")
                End If
            End If
        Loop Until found_it = True

        Return result
    End Function

    '/ While Trusting the Domain we need
    '/ CN = Content for Trusting Domain
    ' Summary:
    '       Returns the "distinguished path to a specified distinguished name.

    Public Shared Function GetDomainPathTrust(ByVal ADsPath As String) As String
        Dim Loc As Long
        Dim cn_term As String
        Dim TempResult As String

        cn_term = "://CN="
        TempResult = ""

        'Remvoe the Protocol
        Loc = InStr(1, ADsPath, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            TempResult = Right$(ADsPath, CInt(Len(ADsPath) - (Len(cn_term) + Loc - 1)))
        Else
            TempResult = ADsPath
        End If

        'Remove the System
        cn_term = ",CN=System"
        Loc = InStr(1, TempResult, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            TempResult = Left$(TempResult, CInt(Loc - 1))
        End If

        Return TempResult
    End Function


    '/ Get Open Path After the domain Path
    ' Summary:
    '       Return the first part of the distinguished path, which begins with ",DC=".

    Public Shared Function GetOUPathfromDistinguishedName(ByVal DistinguishedName As String) As String
        Dim Loc As Long
        Dim TempResult As String

        ' Example: "CN=Bob,OU=Sales,DC=corp,DC=com" is cut before ",DC" to "CN=Bob,OU=Sales".
        ' Every "cn=" then becomes "ou=" regardless of case, and the part after the first ",ou"
        ' remains: "OU=Sales". With a single container, as in "CN=Users,DC=corp,DC=com", the
        ' result is "ou=Users".
        TempResult = ""

        'Take Lead Part and Leave Remaining Part
        Loc = DistinguishedName.ToLower.IndexOf(",dc")
        If Loc > -1 Then
            TempResult = DistinguishedName.Substring(0, CInt(Loc))
        Else
            TempResult = DistinguishedName
        End If

        'Replace the CN with OU
        TempResult = Replace(TempResult, "cn=", "ou=", 1, -1, CompareMethod.Text)

        'For Open Path
        Loc = TempResult.ToLower.IndexOf(",ou")
        If Loc > -1 Then
            TempResult = TempResult.Substring(CInt(Loc + 1))
        Else
            TempResult = TempResult
        End If

        Return TempResult
    End Function

    '/ Only the Domain Path
    ' Summary:
    '       Return only the ad path.  ("://")

    Public Shared Function RemoveProtocol(ByVal ADsPath As String) As String
        Dim Loc As Long

        Loc = InStr(1, ADsPath, "://", CompareMethod.Binary)
        If Loc > 0 Then
            Return Right$(ADsPath, CInt(Len(ADsPath) - (Len("://") + Loc - 1)))
        Else
            Return ADsPath
        End If
    End Function

    ' Summary:
    '       Removes LDAP and CN substrings.

    Public Shared Function RemoveProtocolTrust(ByVal ADsPath As String) As String
        Dim Loc As Long
        Dim cn_term As String
        Dim TempResult As String
        Dim DC_Value As String

        cn_term = "://CN="
        TempResult = ""
        DC_Value = ""

        'Remvoe the Protocol
        Loc = InStr(1, ADsPath, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            TempResult = Right$(ADsPath, CInt(Len(ADsPath) - (Len(cn_term) + Loc - 1)))
        Else
            TempResult = ADsPath
        End If

        'Take the part before the first full stop (.)
        cn_term = "."
        Loc = InStr(1, TempResult, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            DC_Value = Left$(TempResult, CInt(Loc - 1))
        Else
            DC_Value = TempResult
        End If


        'Replace The CN=System with DC
        cn_term = "CN=System,"
        Loc = InStr(1, TempResult, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            TempResult = "DC=" & DC_Value & "," & Right$(TempResult, CInt(Len(TempResult) - (Len(cn_term) + Loc - 1)))
        Else
            TempResult = TempResult
        End If

        Return TempResult
    End Function

    '     If trusting Domain then remove DC 
    ' Summary:
    '       Return the common name for the specified LDAP or AC path.

    Public Shared Function GetCommonNameTrust(ByVal ADsPath As String) As String
        Dim Loc As Long
        Dim cn_term As String
        Dim TempResult As String

        cn_term = "://CN="
        TempResult = ""

        Loc = InStr(1, ADsPath, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            TempResult = Right$(ADsPath, CInt(Len(ADsPath) - (Len(cn_term) + Loc - 1)))
        Else
            TempResult = ADsPath
        End If

        cn_term = "."
        Loc = InStr(1, TempResult, cn_term, CompareMethod.Binary)
        If Loc > 0 Then
            TempResult = Left$(TempResult, CInt(Loc - 1))
        End If


        Return TempResult
    End Function


    ' Summary:
    '       Reformats the old protocol with the new protocol in a given adPath.

    Public Shared Function SwapProtocol(ByVal ADsPath As String, _
                                                ByVal OldProtocol As String, _
                                                            ByVal NewProtocol As String) As String
        Dim Loc As Long

        Loc = InStr(1, ADsPath, OldProtocol, CompareMethod.Binary)

        If Loc > 0 Then
            Return NewProtocol & Right$(ADsPath, CInt(Len(ADsPath) - (Len(OldProtocol) + Loc - 1)))
        Else
            Return ""
        End If
    End Function


    ' Summary:
    '       Maps the dns to the ad dc notation.

    Public Shared Function CreateADsPathFromDomain(ByVal Domain As String) As String
        Dim DomainArray() As String
        Dim Count, Index As Integer
        Dim result As String

        result = ""
        ' "corp.example.com" gives "DC=corp,DC=example,DC=com"; no comma follows the last part.
        DomainArray = Split(Domain, ".")
        Count = UBound(DomainArray)

        For Index = LBound(DomainArray) To Count
            If Index = Count Then
                result = result & "DC=" & DomainArray(Index)
            Else
                result = result & "DC=" & DomainArray(Index) & ","
            End If
        Next

        CreateADsPathFromDomain = result
    End Function


    ' Summary:
    '       Create a "human readable" number based on a text string.  Rounds as required.

    Public Shared Function EncryptText(ByVal String1 As String, _
                                                ByVal Coefficients As String) As String
        ' Any conversion or overflow error is skipped and execution continues with the next
        ' statement, so bad coefficients never raise to the caller.
        On Error Resume Next

        Dim I As Long
        Dim Mod2 As Long
        Dim Temp As Object
        Dim Polynomials As Long
        Dim CoefficientArray() As String

        CoefficientArray = Split(Coefficients, " ")
        Polynomials = StringArrayCount(CoefficientArray)

        If Polynomials >= 3 Then
            Dim Temp1, Temp2 As Double
            Dim Coefficient1 As Double
            Dim Coefficient2 As Long
            Dim Coefficient3 As Double

            Coefficient1 = 0
            Coefficient2 = 0
            Coefficient3 = 2
            ' A coefficient that fails to convert leaves the preset value above (seed 0, offset 0,
            ' multiplier 2) in place before clamping.
            Coefficient1 = CDbl(CoefficientArray(0))
            If Coefficient1 < 0 Then Coefficient1 = 0
            If Coefficient1 > 99 Then Coefficient1 = 99

            Coefficient2 = CLng(CoefficientArray(1))
            If Coefficient2 < 0 Then Coefficient2 = 0
            If Coefficient2 > 99 Then Coefficient2 = 99

            ' The third coefficient is read as hundredths added to 1.5, then clamped to 1.5..2.5.
            ' For coefficients "10 32 50" the seed is 10, each character code has 32 subtracted,
            ' and the multiplier is 2.0.
            Coefficient3 = 1.5 + (CDbl(CoefficientArray(2)) / 100)
            If Coefficient3 < 1.5 Then Coefficient3 = 1.5
            If Coefficient3 > 2.5 Then Coefficient3 = 2.5

            Temp1 = Coefficient1
            For I = 1 To Len(String1)
                Mod2 = Asc(Mid$(String1, CInt(I), 1)) - Coefficient2
                Temp1 = Temp1 * Coefficient3 + (Mod2 * Mod2)
            Next

            ' The text is folded twice, forward and then backward, and the two digit strings are
            ' joined. Reversing the input therefore swaps the two halves.
            EncryptText = Mantissa(Temp1)

            Temp2 = Coefficient1
            For I = Len(String1) To 1 Step -1
                Mod2 = Asc(Mid$(String1, CInt(I), 1)) - Coefficient2
                Temp2 = Temp2 * Coefficient3 + (Mod2 * Mod2)
            Next

            EncryptText = EncryptText & Mantissa(Temp2)

        Else ' Old method

            ' With fewer than three coefficients, the first one, if non-empty, is the seed, and
            ' each character adds the square of its code to three times the running value. For
            ' "AB" with an empty seed: 0*3+4225 = 4225, then 4225*3+4356, giving "17031".
            If Len(CoefficientArray(0)) > 0 Then
                Temp = CDec(CoefficientArray(0))
            Else
                Temp = 0.0
            End If
            For I = 1 To Len(String1)
                Mod2 = Asc(Mid$(String1, CInt(I), 1))
                Temp = Temp * 3 + (Mod2 * Mod2)
            Next

            ' A negative seed can make the sum negative; only the magnitude is kept.
            If Temp < 0 Then Temp = -Temp
            EncryptText = CStr(Temp)

        End If

    End Function

    ' Summary:
    '       Change the mantissa to only the digits in the number.

    Private Shared Function Mantissa(N As Double) As String
        Dim TempX As String
        Dim Loc As Long

        ' Str$ always writes "." as the decimal separator, whatever the culture, plus a leading
        ' space for non-negative values, which Trim removes. Dropping the point turns "12345.678"
        ' into "12345678".
        TempX = Trim(Str$(N))
        Loc = InStr(TempX, ".")
        If Loc > 0 Then
            TempX = Left$(TempX, CInt(Loc - 1)) & Right$(TempX, CInt(Len(TempX) - Loc))
            Loc = InStr(TempX, "E+")
            If Loc > 0 Then
                ' In exponent form, the text from one character before "E+" onward is dropped, so
                ' no exponent digits reach the result.
                TempX = Left$(TempX, CInt(Loc - 2))
            End If
        End If


        Return TempX
    End Function


    ' Summary:
    '       Scan a string.

    Public Function ScanStr(Start As Integer, String1 As String, _
                                                            String2 As String) As Long

        Dim L As Long

        ' Returns the position just past the match, or 0 when it is absent: ScanStr(1, "abcdef",
        ' "cd") gives 5. Start must be at least 1, as InStr requires.
        L = InStr(Start, String1, String2, CompareMethod.Binary)
        If L > 0 Then
            L = L + Len(String2)
        End If

        Return L

    End Function


    ' Summary:
    '       Make a string from a repeating string.

    Public Function StringRepeat(ByVal Number As Long, _
                                        ByVal String1 As String) As String

        Dim X As Long

        StringRepeat = ""
        ' A Number of 0 or less gives "".
        For X = 1 To Number
            StringRepeat = StringRepeat & String1
        Next

    End Function


    ' Summary:
    '       Remove a string from a string.
    Public Sub StringRemove(ByRef strText As String, _
                                ByVal strRemove As String, _
                                        Optional ByVal strRemoveEnd As String = "", _
                                        Optional ByVal FirstOnly As Boolean = False, _
                                        Optional ByRef NumRemoved As Long = 0, _
                                        Optional ByVal CompareMethod As _
                                            Microsoft.VisualBasic.CompareMethod = _
                                                Microsoft.VisualBasic.CompareMethod.Text)

        Dim Start, StartEnd, NumRemove As Long

        NumRemove = 0
        If Len(strRemoveEnd) > 0 Then
            Start = 1
            StartEnd = 0
            Do
                ' Each match runs from strRemove through the end of the next strRemoveEnd, and
                ' both markers are removed: "a<!--x-->b" with "<!--" and "-->" gives "ab". The
                ' search restarts at the same position because the text has shifted. Matching is
                ' case-insensitive by default.
                Start = InStr(CInt(Start), strText, strRemove, CompareMethod)
                If Start > 0 Then
                    StartEnd = InStr(CInt(Start), strText, strRemoveEnd, CompareMethod)
                    If StartEnd > 0 Then
                        strText = Left$(strText, CInt(Start - 1)) & _
                            Right$(strText, CInt(Len(strText) - _
                                (StartEnd + Len(strRemoveEnd)) + 1))
                        NumRemove = NumRemove + 1
                    End If
                End If

            Loop Until Start = 0 Or StartEnd = 0 Or FirstOnly
        Else
            Start = 1
            Do
                Start = InStr(CInt(Start), strText, strRemove, CompareMethod)
                If Start > 0 Then
                    strText = Left$(strText, CInt(Start - 1)) & _
                        Right$(strText, CInt(Len(strText) - _
                            (Start + Len(strRemove)) + 1))
                    NumRemove = NumRemove + 1
                End If

            Loop Until Start = 0 Or FirstOnly
        End If

        NumRemoved = NumRemove

    End Sub


    ' Summary:
    '       Remove cRLF from a string.

    Public Sub StringRemoveCrLf(ByRef strText As String)

        Dim location As Long

        ' Only CR LF pairs are removed; a lone CR or LF stays. The right part keeps Len - location
        ' - 1 characters, which skips the two-character pair, and the search resumes at the same
        ' position.
        location = InStr(1, strText, vbCrLf)
        While location > 0
            strText = Left$(strText, CInt(location - 1)) & _
                Right$(strText, CInt(Len(strText) - location - 1))
            location = InStr(CInt(location), strText, vbCrLf)
        End While

    End Sub


    ' Summary:
    '       Compare strings (without removing the crlfs).

    Public Function StringCompWithoutCrLf(ByVal String1 As String, _
                                                ByVal String2 As String, _
                                                        Optional ByVal Compare As _
                                                            Microsoft.VisualBasic.CompareMethod = _
                                                                Microsoft.VisualBasic.CompareMethod.Binary) As Object

        ' The arguments are ByVal copies, so only the local strings lose their CR LF pairs: "a" &
        ' vbCrLf & "b" compares equal to "ab". The result is StrComp's -1, 0 or 1.
        StringRemoveCrLf(String1)
        StringRemoveCrLf(String2)
        Return StrComp(String1, String2, Compare)


    End Function


    ' Summary:
    '       Replace a string with another string.

    Public Sub StringReplace(ByRef strSearch As String, _
                                        ByVal strReplace As String, _
                                        ByVal strReplaceWith As String, _
                                        Optional ByVal FirstOnly As Boolean = False, _
                                        Optional ByRef NumReplaced As Long = 0, _
                                        Optional ByVal CompareMethod As _
                                            Microsoft.VisualBasic.CompareMethod = _
                                                Microsoft.VisualBasic.CompareMethod.Text, _
                                        Optional ByVal AvoidDuplication As Boolean = False)

        Dim Start As Long
        Dim NumReplace As Long
        Dim X As Long
        Dim Y As Long
        Dim CanReplace As Boolean
        Dim UseAvoidDuplication As Boolean

        ' If replacing nothing, just exit 
        If Len(strReplace) = 0 Then
            ' An empty search string would be found at every position, and the loop below would
            ' never end.
            NumReplaced = 0
            Exit Sub
        End If

        NumReplace = 0

        ' Duplicate avoidance only matters when the replacement contains the search text, for
        ' example "&" replaced by "&amp;". Otherwise every match is replaced.
        If (AvoidDuplication And Len(strReplaceWith) > 0) Then
            X = InStr(1, strReplaceWith, strReplace, CompareMethod)
            UseAvoidDuplication = (X > 0)
        Else
            UseAvoidDuplication = False
        End If

        Start = 1
        Do
            Start = InStr(CInt(Start), strSearch, strReplace, CompareMethod)
            If Start > 0 Then
                CanReplace = True
                ' Maybe we already replaced it?
                If UseAvoidDuplication Then
                    ' Lets look until after the last attempted replacement
                    Y = Start - Len(strReplaceWith) + 1
                    If Y < 1 Then
                        Y = 1
                    End If
                    X = InStr(CInt(Y), strSearch, strReplaceWith, CompareMethod)
                    ' A match is skipped when a copy of the replacement starts between Y and the
                    ' match. With "&" to "&amp;", "a&b" becomes "a&amp;b", while "a&amp;b" stays
                    ' as it is: Y is clamped to 1, X is 2, and 1 <= 2 <= 2.
                    If Y <= X And X <= Start Then
                        CanReplace = False
                    End If
                End If
                If CanReplace Then
                    strSearch = Left$(strSearch, CInt(Start - 1)) & _
                        strReplaceWith & Right$(strSearch, _
                            CInt(Len(strSearch) - (Start + Len(strReplace)) + 1))
                    NumReplace = NumReplace + 1
                End If
                ' The scan resumes Len(strReplaceWith) characters after the match, whether or not
                ' it was replaced, so inserted text is not scanned again. With an empty
                ' replacement it resumes at the same spot, where the removed match no longer is.
                Start = Start + Len(strReplaceWith)
            End If
        Loop Until Start = 0 Or FirstOnly

        NumReplaced = NumReplace

    End Sub


    ' Summary:
    '       Replace a string with another string at a given location.

    Public Sub StringSplice(ByRef strText As String, _
                                ByVal Start As Long, _
                                ByVal Length As Long, _
                                ByVal strNewText As String)
        On Error Resume Next
        ' This replaces Length characters at 1-based Start: ("abcdef", 3, 2, "XY") gives "abXYef".
        ' When Left$ or Right$ gets a negative count, the error is skipped and strText keeps its
        ' old value.
        strText = Left$(strText, CInt(Start - 1)) & strNewText & _
                    Right$(strText, CInt(Len(strText) - Start - Length + 1))

    End Sub


    ' Summary:
    '       Split a given string into an array of strings using a delimiter.

    Public Shared Sub SplitNonEmpty(ByVal strExpression As String, _
                                             ByVal strDelimiter As String, _
                                             ByRef arySubstrings() As String)

        Dim Count As Integer
        Dim Start As Long
        Dim Length As Long
        Dim Loc As Integer
        Dim Substring As String

        If Len(strExpression) = 0 Then
            Exit Sub
        End If

        Count = 0
        Start = 1
        Do
            ' Find start of next substring
            Loc = CInt(Start)
            Start = InStr(Loc, strExpression, strDelimiter, CompareMethod.Binary)
            If Start = 0 Then
                ' No more delimiters
                Length = Len(strExpression) - Loc + 1
            Else
                ' Another delimiter is present
                Length = Start - Loc
                ' Next substring will be after the delimiter string
                Start = Start + Len(strDelimiter)
            End If
            If Length > 0 Then
                ' Found a substring
                Substring = Mid$(strExpression, Loc, CInt(Length))
                Substring = Trim$(Substring)
                If Len(Substring) > 0 Then
                    ' The array is only resized when a non-blank piece is found. For empty input,
                    ' or input of only blanks and delimiters, the caller's array comes back
                    ' exactly as passed in, not cleared. Example: "a, ,b,," split on "," gives
                    ' {"a", "b"}.
                    ReDim Preserve arySubstrings(Count)
                    arySubstrings(Count) = Substring
                    Count = Count + 1
                End If
            End If
        Loop Until Start = 0
    End Sub

    ' Summary:
    '       Returns the number of items in a string array.

    Public Shared Function StringArrayCount(ByVal thisArray() As String) As Long
        ' Is the array empty?
        On Error Resume Next
        Dim Count As Long = 0
        ' UBound raises for Nothing; the error is skipped and the count stays 0. An array with no
        ' elements gives -1 - 0 + 1 = 0.
        Count = UBound(thisArray) - LBound(thisArray) + 1

        Return Count
    End Function

    ' Summary:
    '       See if a string array is empty.
    ' thisArray: See StringArrayCount

    Public Shared Function IsStringArrayEmpty(ByVal thisArray() As String) As Boolean

        Return (StringArrayCount(thisArray) = 0)

    End Function


    ' Summary:
    '       Formats a byte count into a "nice" character string.

    Public Function FormatByteCount(ByVal ByteCount As Long) As String
        ' Negative counts get a fixed label. Below 2048 the count has no unit. From 2048 it is
        ' shown in KB, so 3072 gives "3.0 KB", and 1572864 gives "1.5 MB".
        If ByteCount < 0 Then
            Return "> 2.0 GB"
        ElseIf ByteCount < 2048 Then
            Return Format(ByteCount, "###0")
        ElseIf ByteCount < 1024 * 1024 Then
            Return Format(ByteCount / 1024, "##0.0 KB")
        ElseIf ByteCount < 1024 * 1024 * 1024 Then
            Return Format(ByteCount / (1024 * 1024), "##0.0# MB")
        Else
            Return Format(ByteCount / (1024 * 1024 * 1024), "0.0# GB")
        End If
    End Function

    ' Summary:
    '       URL encodes a string. URL encoding replaces any spaces with plus (+)
    '       characters and replaces non-alphanumeric characters with the hexadecimal
    '       equivalent, in percent format (%hh), where hh is the hexadecimal equivalent.

    Public Shared Function UrlEncode(ByVal strText As String) As String

        Dim s, ss As String
        Dim L, I As Long

        s = ""

        L = Len(strText)

        ' We will URL encode non alphanumberic characters per 1738. (Table 1 in rfc4648
        ' http://www.ietf.org/rfc/rfc1738.txt, section 2.2.) as well as
        ' non reserved characters ('$', '-', '_', '.', '+', '!', '*', ''', '(', ')').

        For I = 1 To L

            ss = Mid$(strText, CInt(I), 1)
            Select Case ss
                Case "A" To "Z", "a" To "z", "0" To "9", "$", "-", "_", ".", "+", "!", "*", "'", "(", ")"
                    s = s & ss
                Case Else
                    ' Any character outside the kept set, space included, becomes "%" plus two
                    ' upper-case hex digits of its Asc code: " " gives "%20" and "/" gives "%2F".
                    ' Codes above FF keep only their last two digits, and "+" passes through
                    ' unchanged.
                    ss = Hex(Asc(ss))
                    If Len(ss) < 2 Then
                        ss = "0" & ss
                    ElseIf Len(ss) > 2 Then
                        ss = Right$(ss, 2)
                    End If

                    s = s & "%" & ss
            End Select
        Next

        UrlEncode = s
    End Function

    ' Summary:
    '       URL decodes an encoded URL string. URL decoding replaces any pluses with
    '       spaces and removes any percent sign (%) and hexadecimal digit pairs, replacing
    '       them with the corresponding characters in the URL.

    Public Shared Function UrlDecode(ByVal strText As String) As String

        Dim s, ss As String
        Dim L, I As Long

        s = ""

        L = Len(strText)

        For I = 1 To L

            ss = Mid$(strText, CInt(I), 1)
            ' Only "%hh" sequences are decoded, and "+" is copied as is. A "%" with fewer than two
            ' characters after it is kept literally. Example: "a%20b" gives "a b".
            If ss = "%" Then
                ss = Mid$(strText, CInt(I + 1), 2)
                If Len(ss) = 2 Then
                    ss = "&H" & ss
                    ss = Chr(CInt(Val(ss)))
                    s = s & ss
                    I = I + 2
                End If
            Else
                s = s & ss
            End If
        Next

        UrlDecode = s

    End Function

    ' Summary:
    '       Makes a string safe for use as a HTML element Id.

    Public Function FixId(ByVal strText As String) As String

        Dim I As Long
        Dim ss As String

        For I = 1 To Len(strText)
            ss = Mid$(strText, CInt(I), 1)
            Select Case ss
                Case "A" To "Z", "a" To "z", "0" To "9"
                Case Else
                    ' Every character other than A-Z, a-z and 0-9 becomes "_", and the length is
                    ' kept: "my-id 1" gives "my_id_1".
                    Mid(strText, CInt(I), 1) = "_"
            End Select
        Next

        Return strText
    End Function


    ' Summary:
    '       Is this a quote character?

    Public Function IsQuote(ByVal strChar As String) As Boolean

        If (strChar = """" Or strChar = "'") Then
            Return True
        Else
            Return False
        End If
    End Function


    ' Summary:
    '       Remove quotes from the start and end of a string.

    Public Shared Function RemoveQuotedValue(ByVal szValue As String) As String

        Dim ss As String

        ss = Left$(szValue, 1)
        ' Quotes are stripped only when the first and last characters are the same quote: "'abc'"
        ' gives "abc", while "'abc" is returned unchanged.
        If (ss = """" Or ss = "'") AndAlso Len(szValue) >= 2 AndAlso (ss = Right$(szValue, 1)) Then
            Return Mid$(szValue, 2, Len(szValue) - 2)
        Else
            Return szValue
        End If
    End Function


    ' Summary:
    '       Is this a whitespace character?

    Public Function IsWhiteSpace(ByVal strChar As String) As Boolean

        Dim whiteSpace As String

        ' This check is needed because InStr finds an empty string at position 1, which would
        ' report True.
        If Len(strChar) = 0 Then
            Return False
        End If
        ' Character &H200B ("&#8203;") is being considered as white space
        ' without comparing ascii value. Please refer bug#14490
        On Error Resume Next
        ' strChar is searched as a substring of this set. Besides single characters, a run such as
        ' vbCr & vbLf therefore also counts as whitespace.
        whiteSpace = " " & vbCr & vbLf & vbTab & vbFormFeed & ChrW(&H200B)

        IsWhiteSpace = (InStr(whiteSpace, strChar, CompareMethod.Binary) > 0)

    End Function


    ' Summary:
    '       Find the beginning of the next word in a string.

    Public Function FindDelimiter(ByVal Start As Long, _
                                       ByVal strText As String, _
                                       ByVal strDelimiters As String) As Long

        Dim I As Long
        Dim l As Long

        ' A single delimiter is a plain search. Several delimiters act as a set of single
        ' characters, and the first one at or after Start wins: FindDelimiter(1, "ab c>d", " >")
        ' gives 3. A result of 0 means none was found.
        If Len(strDelimiters) = 1 Then
            Return InStr(CInt(Start), strText, strDelimiters, CompareMethod.Binary)
        Else
            l = 0
            For I = Start To Len(strText)
                If InStr(strDelimiters, Mid$(strText, CInt(I), 1), CompareMethod.Binary) > 0 Then
                    l = I
                    Exit For
                End If
            Next I
            Return l
        End If
    End Function

    ' Summary:
    '       Remove sections in a string that are delimited by tags.

    Public Sub TagPairRemove(ByVal strString As String, _
                                        ByVal strTagStart As String, _
                                        ByVal strTagEnd As String)

        Dim intLocation As Integer
        Dim intLength As Integer

        intLocation = InStr(1, strString, strTagStart)
        While intLocation > 0
            intLocation = InStr(1, strString, strTagStart, CompareMethod.Binary)
            If intLocation > 0 Then
                intLength = Len(strTagStart)
                strString = Mid$(strString, 1, intLocation - 1) & _
                    Mid$(strString, intLocation + intLength)
                intLocation = InStr(1, strString, strTagEnd, CompareMethod.Binary)
                If intLocation > 0 Then
                    intLength = Len(strTagEnd)
                    strString = Mid$(strString, 1, intLocation - 1) & _
                        Mid$(strString, intLocation + intLength)
                End If
            End If
        End While
    End Sub


    ' Summary:
    '       See if given xml_id is a default Xml configuration.

    Public Shared Function IsDefaultXmlConfig(ByVal xml_id As Integer, ByVal active_list() As XmlConfigData) As Boolean

        Dim xml_obj As XmlConfigData

        For Each xml_obj In active_list
            ' The first entry with a matching Id decides, so later entries with the same Id are
            ' never looked at. No match gives False.
            If xml_obj.Id = xml_id Then
                If xml_obj.IsDefault Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return False

    End Function

    ' Summary:
    '       See if the No DTD Xml option is enabled.

    Public Shared Function IsNonFormattedContentAllowed(ByVal active_list() As XmlConfigData) As Boolean

        Dim xml_obj As XmlConfigData
        Dim result As Boolean

        result = False
        ' No list, or an empty list, allows non-formatted content. Otherwise an entry with Id 0
        ' must be present.
        If active_list Is Nothing OrElse active_list.Length = 0 Then
            result = True
        Else
            For Each xml_obj In active_list
                If xml_obj.Id = 0 Then
                    result = True
                End If
            Next
        End If
        Return result
    End Function


    ' Summary:
    '       Returns the path of the temporary files folder. 

    Public Function GetTempFolderPath() As String

        Dim RetBuff As String
        ' 260 is the Windows MAX_PATH length. The API writes the path into this NUL-filled buffer.
        RetBuff = New String(ControlChars.NullChar, 260)
        If (GetTempPath(260, RetBuff) = 0) Then
            RetBuff = "c:\" & vbNullChar
        End If

        ' Only the text before the first NUL is kept.
        RetBuff = Left$(RetBuff, InStr(RetBuff, vbNullChar) - 1)
        Return RetBuff
    End Function


    ' Summary:
    '       See if the given file exists.

    Public Function FileExists(ByVal Filename As String) As Boolean
        Try
            Dim s As Long

            ' FileLen raises when the path cannot be read as a file, and that is reported as
            ' False.
            s = FileLen(Filename)
            Return (s >= 0)
        Catch ex As Exception
            Return (False)
        End Try
    End Function


    ' Summary:
    '       Show the attributes of the given file.

    Public Function ShowFileInfo(ByVal filespec As String) As FileAttribute

        Dim attr As FileAttribute

        attr = GetAttr(filespec)
        Return attr
    End Function


    ' Summary:
    '       Set file to Normal.

    Public Sub SetFileInfo(ByVal filespec As String)

        ' vbNormal clears the other attributes, such as read-only and hidden.
        SetAttr(filespec, vbNormal)
    End Sub

#Region "Content Types"
    ' Summary:
    '       Determine if a content type is one that represents an archive asset.

    Public Shared Function IsArchiveAssetContentType(ByVal ContentType As Long) As Boolean

        ' All four tests must hold. For example, 1104 gives True, 1111 gives False and 104 gives
        ' False.
        Return (ContentType <> CMSContentType_CatalogEntry AndAlso ContentType <> CMSContentType_DiscussionTopic AndAlso Archive_ManagedAsset_Min <= ContentType And ContentType <= Archive_ManagedAsset_Max)

    End Function

    ' Summary:
    '       Determine if a content type is one that represents a regular or archive asset.

    Public Shared Function IsAssetContentType(ByVal ContentType As Long, Optional ByVal CombineArchive As Boolean = True) As Boolean

        Dim result As Boolean

        ' And binds tighter than Or, so this reads (100 <= type <= 1099) Or type = 8. Type 8
        ' counts as a regular asset although it lies outside the managed range.
        result = ManagedAsset_Min <= ContentType And ContentType <= ManagedAsset_Max Or ContentType = 8
        If (CombineArchive) Then
            result = result Or IsArchiveAssetContentType(ContentType)
        End If
        Return result

    End Function

    ' Summary:
    '       Determine if a content type is one that represents an archive type.

    Public Shared Function IsArchiveContentType(ByVal ContentType As Long) As Boolean

        Return (CMSContentType_Archive_Content = ContentType Or CMSContentType_Archive_Forms = ContentType Or IsArchiveAssetContentType(ContentType))

    End Function

    ' Summary:
    '       Determine if a content type is one that represents a CMS "primary" type.

    Public Shared Function IsCmsContentType(ByVal ContentType As Long, Optional ByVal CombineArchive As Boolean = True) As Boolean

        Dim result As Boolean


        result = CMSContentType_Content = ContentType Or CMSContentType_Forms = ContentType
        If CombineArchive Then
            result = result Or IsCmsArchiveContentType(ContentType)
        End If
        Return result

    End Function

    ' Summary:
    '       Determine if a content type is one that represents a CMS "Archive" type.

    Public Shared Function IsCmsArchiveContentType(ByVal ContentType As Long) As Boolean

        Return (CMSContentType_Archive_Content = ContentType Or CMSContentType_Archive_Forms = ContentType)

    End Function

    ' Summary:
    '       Given a non-archive content type, return its archive counterpart, if any.

    Public Shared Function MakeArchiveContentType(ByVal ContentType As Long) As Long

        ' If it is already an archive type, just return the original content type
        If CMSContentType_Content = ContentType Or CMSContentType_Forms = ContentType Then
            ' Content 1 and Forms 2 map to Archive_Content 3 and Archive_Forms 4 by adding 2.
            Return ContentType + 2
        ElseIf IsAssetContentType(ContentType, False) Then
            ' Regular assets shift by 1000, so 104 becomes 1104. Types that are already archived,
            ' and all other types, come back unchanged.
            Return ContentType + 1000
        ElseIf IsArchiveContentType(ContentType) Then
            Return ContentType
        Else
            Return ContentType
        End If
    End Function

    Public Shared Function MakeNonArchiveContentType(ByVal ContentType As Long) As Long

        ' If it is already a non-archive type, just return the original content type
        If CMSContentType_Archive_Content = ContentType Or CMSContentType_Archive_Forms = ContentType Then
            ' This reverses the +2 mapping: 3 becomes 1 and 4 becomes 2.
            Return ContentType - 2

        ElseIf (IsArchiveAssetContentType(ContentType)) Then
            ' 1104 goes back to 104. DiscussionTopic 1111 is not an archive asset, so it falls
            ' through unchanged.
            Return ContentType - 1000
        ElseIf (CMSContentType_Content = ContentType Or CMSContentType_Forms = ContentType Or IsAssetContentType(ContentType, False)) Then
            Return ContentType
        Else
            Return ContentType
        End If
    End Function

    Public Shared Function MakeNonArchiveAssetContentType(ByVal ContentType As Long) As Integer
        If IsArchiveAssetContentType(ContentType) Then
            ' Only archive assets shift; 3 and 4 are returned unchanged. Convert.ToInt32 raises
            ' OverflowException for a value outside the Integer range.
            Return Convert.ToInt32(ContentType - 1000)
        Else
            Return Convert.ToInt32(ContentType)
        End If
    End Function

    Public Shared Function MakeArchiveAssetContentType(ByVal ContentType As Long) As Integer
        ' This is the same shift as MakeArchiveContentType, except that Content 1 and Forms 2 are
        ' returned unchanged.
        If (IsAssetContentType(ContentType, False)) Then
            Return Convert.ToInt32(ContentType + 1000)
        Else
            Return Convert.ToInt32(ContentType)
        End If
    End Function

#End Region
    ''' <summary>
    ''' The object types of a blog post's metadata rows; the numbers are EkEnumeration.MetaDataType's.
    ''' </summary>
    Public Enum MetadataObjectType
        Tags = EkEnumeration.MetaDataType.Tags
        Categories = EkEnumeration.MetaDataType.Categories
        TrackBackURL = EkEnumeration.MetaDataType.Trackback
        Pingback = EkEnumeration.MetaDataType.Ping
    End Enum
End Class
End Namespace
