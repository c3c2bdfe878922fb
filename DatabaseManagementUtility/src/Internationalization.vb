Option Strict Off
Option Explicit On

Imports INTERNATIONALIZATIONLib
Imports CM3000UTILITYCOMPONENTSLib
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module Internationalization

	' This module contains the translation engine for Compass.

	'error status codes
	Private Const NONE As Short = 0
	''' <summary>
	''' Despite the heading above, these values are the nDataType codes that Sprintf passes to
	''' BuildFormat.
	''' </summary>
	Private Const STRINGTYPE As Short = 1
	Private Const INTEGERTYPE As Short = 2
	Private Const LONGTYPE As Short = 3
	Private Const FLOATTYPE As Short = 4
    Private Const CHARPERCENT As Short = 5 ' for that particular case that to print a '%' sign you use "%%".
    Private Const HEXTYPE As Short = 6 ' for hexadecimal numbers.

    ''' <summary>
    ''' i18N_INI_Get treats a GetLanguage() result equal to this value as the default language.
    ''' </summary>
    Public Const DEFAULT_LANGUAGE As Integer = 9

    ''' <summary>
    ''' Passing "_R" as the English description makes I18N look the ID up with the "R" prefix
    ''' instead of "I18N_".
    ''' </summary>
    Public Const I18N_RERSOURCE_STRING As String = "_R"
    Public Const I18N_RERSOURCE_PREFIX As String = "R"

	'***************************************************************************************************************************
	'                  Var Name |                           Type                          |                   Init
	'
	Public m_objLocalizer As ILocalizer
    Private m_objCmnData As CommonData
    ''' <summary>
    ''' The module and section are handed to the Localizer on every lookup. i18N_INI_Get swaps them
    ''' to "INI"/"Common" for the length of its call.
    ''' </summary>
    Private m_strSpecificSection As String
    Private m_strModuleName As String
    Private m_objCompassUtil As CompassUtil.Common
	''' <summary>
	''' This flag is set only after InitLocalData has stored a section in the local bag.
	''' </summary>
	Private m_bLocalDataInitialized As Boolean
	'****************************************************************************************************************************

    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

	'========================== FUNCTIONS ====================================

	Public Function ParseTag(ByRef strTag As Object, ByRef strCtrlId As Object) As Short
		
		' This function parses the ID from the tag in the common resource strings.
		' If the ID is not the standard one then the ID will be returned in the variable strCtrlId
		'
		' True is returned if SUCCESSFUL
		' 0 is returned if FAIL.
		
		On Error GoTo ErrorHandler
		
		' declare local variables
		
		Dim i2pt As Integer
		Dim pt2 As Integer
		Dim retval As Short
		
		retval = 0
		' Extracts the text between the first two '#' signs, e.g. "btn#42#Save" sets strCtrlId to
		' "42". Without a second '#', strCtrlId is left unchanged.
		i2pt = InStr(CStr(strTag), "#")
		If i2pt > 0 Then
			' The search starts after the first '#', so any hit is greater than i2pt.
			pt2 = InStr(i2pt + 1, CStr(strTag), "#")
			If pt2 > i2pt Then
                Dim strID As String
                ' The length excludes both '#' signs. For "x#ab#", i2pt = 2 and pt2 = 5 give
                ' Mid(..., 3, 2) = "ab". Adjacent "##" gives an empty ID.
                strID = Mid(CStr(strTag), i2pt + 1, pt2 - 1 - i2pt)
				strCtrlId = strID
			End If
		End If
		
		' True stored in a Short is -1, so callers should test for nonzero, not for 1.
		ParseTag = True
		Exit Function
		
ExitHandler: 
		' Reached only through the error handler, returning 0.
		ParseTag = retval
		Exit Function
		
ErrorHandler: 
		GoTo ExitHandler
		
	End Function

    ''' <summary>
    ''' This function is used for setting the default locale information
    ''' when running this COM object in a stand alone application. These
    ''' data are used up to now only if the Localizer object is not set.
    ''' </summary>
    ''' <param name="strModule">
    '''   This parameter contains the default module which contains all
    '''   the necessary resources used by the client.
    '''   It could be NULL if the client wants to read the global module
    '''   when running the expression I18N.
    ''' </param>
    ''' <param name="strSection">
    '''   This parameter acts as a specifier inside the specific module. It lets the
    '''   client to distribute the resources into different groups inside on the same
    '''   module. If the client reads the global module, this parameter is NULL.
    ''' </param>
    ''' <returns>This function always returns NULL.</returns>
    ''' <remarks>This function should NOT be called.</remarks>
    Public Function SetI8NModule(ByRef strModule As String, ByRef strSection As String) As Object
        ' Both values stay in effect for every later I18N and InitLocalData call until they are
        ' set again.
        m_strSpecificSection = strSection
        m_strModuleName = strModule
    End Function

	Public Function I18N(ByVal strId As String, ByVal strEnglishDescr As String) As String
		
		' This function translates a string ID into the current language.
		' The string is looked up in the local bag first, then through the
		' Localizer. If no translation exists, the English description is
		' returned (or the resource string when the description is "_R").
		
		On Error GoTo ErrorHandler
        Dim m_FilterValues As Boolean

        ' Example: strId "Save" becomes "RSave" when the description is "_R", otherwise
        ' "I18N_Save". Because of Trim, " _R " also selects the resource form.
        If Trim(strEnglishDescr) = I18N_RERSOURCE_STRING Then
            strId = I18N_RERSOURCE_PREFIX & strId
        Else
            strId = "I18N_" & strId
        End If

        ' Results from the bag keep this True, so they are filtered like Localizer results.
        m_FilterValues = True

        Dim strRet As String
		strRet = vbNullString
		' This returns empty while no bag is loaded, so lookups then always fall through to the
		' Localizer.
		strRet = GetLocalBagData(strId)
		If strRet = vbNullString Then
			
			' the local bag has no data for this ID: ask the Localizer
            If m_objLocalizer Is Nothing Then
                m_objLocalizer = New Localizer
                If m_objLocalizer Is Nothing Then GoTo ExitHandler
            End If
            strRet = m_objLocalizer.GetLocalString(strId, m_strModuleName, m_strSpecificSection)
            If strRet = vbNullString Then
                If Trim(strEnglishDescr) <> I18N_RERSOURCE_STRING Then
                    strRet = strEnglishDescr
                Else
                    ' Mid(..., 2) removes the "R" added above, so GetResourceStr receives the
                    ' caller's ID.
                    strRet = GetResourceStr(Mid(strId, 2))
                End If
                ' The fallback text carries no header or quote, so it is returned unfiltered.
                m_FilterValues = False
            Else
                m_FilterValues = True
            End If
        End If
ExitHandler:
        ' Also reached after an error, since Resume Next carries on in sequence.
        If m_FilterValues Then
            ' strip off header of string Note: The MSGHEADER tag was
            ' put into the 3P resource file in case of future need. Only
            ' the message portion of the string is returned.
            If strRet <> vbNullString Then
                ' Keeps what follows the first '>'. With no '>', InStr gives 0 and the whole
                ' string is kept.
                strRet = Mid(strRet, InStr(strRet, ">") + 1)
                ' remove quote from end
                If Mid(strRet, Len(strRet), 1) = Chr(34) Then
                    strRet = Mid(strRet, 1, Len(strRet) - 1)
                End If
            End If
        End If

        ' Returning here keeps execution from falling into the error handler.
        Return strRet

ErrorHandler:
        ' Execution resumes at the statement after the failing one, so a failed lookup still
        ' reaches the filtering and the return.
        Resume Next

	End Function
	
	Private Function GetResourceStr(ByRef strId As String) As String
		
		' This function provides the ID-description translations
		' inside the Compass folder, that is, connects the resources
		' (*.res) and both the ID and the description
		
		On Error GoTo ErrorHandler
		
ExitHandler: 
		Exit Function
		
ErrorHandler: 
		GoTo ExitHandler
		
	End Function
	
	Private Function InitLocalData(ByRef bForceInit As Boolean) As Short
		
		' Load Internationalization data in local storage
		' This function receives a flag indicating if we want
		' to load the data even if the local data storage has
		' already been initialized
		
		Dim retval As Short
		Dim strSection As String
		
		retval = 0
		' check if we need to reload the captions.
		If m_bLocalDataInitialized And Not bForceInit Then
			
			' no need to reinitialize data
			retval = True
			GoTo ExitHandler
		End If
		
		' initialize common data object
        If m_objCmnData Is Nothing Then
            m_objCmnData = New CommonData
            If m_objCmnData Is Nothing Then GoTo ExitHandler
        End If
		
		' Get Specific section according to default codepage for this module
		strSection = m_objLocalizer.GetLocalSection(m_strSpecificSection, m_strModuleName)
		' An empty section returns 0 and leaves the flag clear, so the next call tries again.
		If strSection = vbNullString Then GoTo ExitHandler
		
		' Load data into local bag
        m_objCmnData.Store(strSection)

        ' The flag is set only after Store, so an earlier failure leaves the bag marked unloaded.
        m_bLocalDataInitialized = True
		retval = True
		
ExitHandler: 
		InitLocalData = retval
		Exit Function
		
	End Function
	
	Public Function InitLocalizer() As Short
		
		' FUNCTION NAME: InitLocalizer
		'
		' D E S C R I P T I O N
		'
		' Creates the Localizer m_objLocalizer.
		'
		' I N P U T
		'
		' None
		'
		' R E T U R N
		'
		' True if the Localizer could be created. False otherwise.
		
        m_objLocalizer = New Localizer
        ' Always returns True, and each call replaces any existing Localizer. An error from New
        ' reaches the caller.
        InitLocalizer = True

	End Function

    '''<summary>Releases the Localizer object.</summary>
    '''<remarks>It should be called once when the .exe application releases.</remarks>
    Public Function ReleaseLocalizer() As Object
        ' After release, the next I18N, GetLanguageString or GetDBFieldName call creates a fresh
        ' Localizer.
        m_objLocalizer = Nothing
        m_objCmnData = Nothing
        m_objCompassUtil = Nothing
    End Function
	
	Private Function GetLocalBagData(ByRef strId As String) As String
		
		' This function returns the string stored under the given ID
		' in the local bag.
		
		On Error GoTo ErrorHandler
		
        GetLocalBagData = vbNullString

		' make sure we have the data loaded
        If m_objCmnData Is Nothing Or strId = vbNullString Then GoTo ExitHandler

        Return m_objCmnData.GetData(strId)
		
ExitHandler: 
		Exit Function
		
ErrorHandler: 
		GoTo ExitHandler
		
	End Function
	
	Public Function GetBagData(ByRef strId As String, ByVal bagData As CommonData) As String
		
		' This function returns the string stored under the given ID
		' in the given bag.
		
		On Error GoTo ErrorHandler
		
        GetBagData = vbNullString

		' make sure we have the data loaded
        If bagData Is Nothing Or strId = vbNullString Then GoTo ExitHandler
		
        Return bagData.GetData(strId)
		
ExitHandler: 
		Exit Function
		
ErrorHandler: 
		GoTo ExitHandler
		
	End Function
	
	Public Function i18N_INI_Get(ByRef strSection As String, ByRef strKey As String, ByRef strDefault As String) As String
		
		' Get the Info from the ini files in Compass. The value is translated
		' through I18N using the INI module and the Common section.
		
        On Error GoTo ErrorHandler
        Dim strOldSectionTagName As String
        Dim strOldModuleTagName As String
		Dim retval As String
        Dim iLanguage As Integer, sH As String
		
        ' Saved so the caller's module and section are put back after the INI lookup.
        strOldModuleTagName = m_strModuleName
        strOldSectionTagName = m_strSpecificSection

		m_strModuleName = "INI"
		m_strSpecificSection = "Common"
		' Returned as is when the helper objects cannot be created or an error occurs.
		retval = strDefault

        If m_objCompassUtil Is Nothing Then
            m_objCompassUtil = New CompassUtil.Common
            If m_objCompassUtil Is Nothing Then GoTo ExitHandler
        End If

        If m_objLocalizer Is Nothing Then
            If InitLocalizer() = False Then GoTo ExitHandler
        End If
		
        iLanguage = m_objLocalizer.GetLanguage()

        If iLanguage = DEFAULT_LANGUAGE Then
            sH = strSection
        Else
            sH = strSection & "_I18N_" & iLanguage
        End If
		
        ' I18N adds the "I18N_" prefix to strKey unless strDefault is "_R". It falls back to
        ' strDefault when no translation is found.
        retval = Internationalization.I18N(strKey, strDefault)

ExitHandler: 
        ' The caller's module and section are put back on every path, errors included.
        m_strModuleName = strOldModuleTagName
		m_strSpecificSection = strOldSectionTagName
        i18N_INI_Get = retval
        Exit Function

ErrorHandler:
        GoTo ExitHandler
	End Function
	
	Public Function GetDBFieldName(ByVal strTableName As String, ByVal strFieldName As String) As String
		
		' Gets Field name based in the information in the localized data base
		' that comes inside the DBSetup.dll object
		
        Dim l_FieldName As String
		
        On Error GoTo ErrorHandler
		' default return value
        l_FieldName = strFieldName

        ' The given field name is returned unchanged on empty input, on any error, and when no
        ' localized name exists.
        If strTableName = vbNullString Or strFieldName = vbNullString Then GoTo ExitHandler
		
		' if a localizer is available, use it to get the localized field
        If m_objLocalizer Is Nothing Then
            If InitLocalizer() = False Then GoTo ExitHandler
        End If

        l_FieldName = m_objLocalizer.GetLocalizedFieldName(strTableName, strFieldName)
        If l_FieldName = vbNullString Then l_FieldName = strFieldName

ExitHandler:
        Return l_FieldName

ErrorHandler:
        GoTo ExitHandler
	End Function
	
	Public Function GetLanguageString() As String

        On Error GoTo ErrorHandler

		' If a localizer is available, use it to get the language
        If m_objLocalizer Is Nothing Then
            m_objLocalizer = New Localizer
            If m_objLocalizer Is Nothing Then GoTo ExitHandler
        End If

        Dim lBufferSize As Integer, lLanguage As Integer
        Dim iLanguage As Short
        ' 255 NUL characters give the Win32 call a writable buffer; its length goes in as nSize.
        Dim sLanguage As String = New String(Chr(0), 255)

        lBufferSize = Len(sLanguage)
        lLanguage = m_objLocalizer.GetLanguage()

        ' Str() puts a leading space before non-negative numbers, so 9 becomes the key " 9".
        ' "English" is copied when the key or file is missing.
        iLanguage = GetPrivateProfileString("LanguageNames", _
        Str(lLanguage), "English", sLanguage, lBufferSize, "C:\compass\LanguageFiles\General.txt")

        ' The call returns the count of characters copied, excluding the terminator, so Left drops
        ' the NUL padding.
        GetLanguageString = Left(sLanguage, iLanguage)
ExitHandler: 
		Exit Function

ErrorHandler:
        GoTo ExitHandler
	End Function
	
    ''' <summary>
    ''' Any error, including an argument-count mismatch or a bad pattern, exits through the handler
    ''' and leaves sFillString as passed in.
    ''' </summary>
    Public Sub Sprintf(ByRef sFillString As String, ByRef sFormats As String, ByVal ParamArray aArguments() As Object)

        ' This function behaves like C language Sprintf function.
        ' It reads sFormats searching for '%' signs. Every '%' is
        ' substituted by the formatted value of each one of the
        ' arguments of the array aArguments that comes in the
        ' same order as the % in sFormats.
        ' The default format character is 's' for string format
        ' 'l' before the 'd' character indicates long data type
        ' '-' or '+' after the '%' sign indicates align left or
        ' align right respectively of the inserted string.
        ' Right align is the default.
        ' After the '-' '+' sign or at the very beginning
        ' a number indicates the field size
        ' A number after the '.' indicates the precision for the field.

        On Error GoTo ErrorHandler

        ' declare local variables
        Dim bUpperCase As Boolean
        Dim nOldPosition As Short
        Dim nNewPosition As Short
        Dim nScanPosition As Short
        Dim nCurrentArg As Short
        Dim bFormatOK As Boolean
        Dim sTempReturn As String
        Dim sCurrentFormat As String
        Dim nDataType As Short
        Dim nFmtLength As Short
        Dim nNumberFArgs As Short
        Dim nStartPosition As Short
        Dim sFillFormated As String

        ' if the arguments come as a single array, use that array
        If UBound(aArguments) >= LBound(aArguments) Then
            If IsArray(aArguments(0)) Then
                aArguments = aArguments(0)
            End If
        End If

        ' initialize variables
        nNumberFArgs = UBound(aArguments) + 1
        nFmtLength = Len(sFormats)

        ' nNewPosition and nOldPosition are pointers
        ' moving along the Format string
        nNewPosition = 1
        ' nStartPosition and nCurrentArg are counters
        ' of the position inside the string and # of arguments passed, respectivelly
        nStartPosition = 0
        nCurrentArg = 0

        ' check # of % signs against # of arguments to fill
        ' read the Format string looking for the ocurrence of % signs
        nOldPosition = InStr(nNewPosition, sFormats, "%")
        ' Counts placeholders and skips "%%" as a literal, so "100%% of %d" expects one argument.
        While nOldPosition > 0
            ' skip the % sign when followed by another % sign
            ' that is the correct way to write a % sign
            If Mid(sFormats, nOldPosition + 1, 1) <> "%" Then
                nCurrentArg = nCurrentArg + 1
                nNewPosition = nOldPosition + 1
            Else
                ' increase pointer to next position
                nNewPosition = nOldPosition + 2
            End If

            ' increase old pointer
            nOldPosition = InStr(nNewPosition, sFormats, "%")
        End While

        If nCurrentArg <> nNumberFArgs Then
            Err.Raise(450, , _
              "Mismatch of parameters for string " & sFormats & _
              ".  Expected " & nCurrentArg & " but received " & _
              nNumberFArgs & ".")
        End If

        ' Loop until we find a % sign.  If the find is unsuccessful, avoid
        ' decoding the format string, and concatenate the remainder of the
        ' string to the return string
        ' set Pointers to first character
        nNewPosition = 1
        nStartPosition = 0
        nCurrentArg = 0

        sFillFormated = ""
        nOldPosition = InStr(nNewPosition, sFormats, "%")

        ' read all the % signs
        While nOldPosition > 0
            ' set/reset flags
            bFormatOK = False
            nDataType = 0
            ' start right after the % sign
            nScanPosition = nOldPosition + 1

            ' look for datatype
            While Not bFormatOK And (nScanPosition <= nFmtLength)
                ' scan for formatting characters
                If Not bFormatOK Then
                    sCurrentFormat = Mid(sFormats, nScanPosition, 1)
                    Select Case Mid(sFormats, nScanPosition, 1)
                        Case "%" ' Means the '%' sign is inside the string
                            ' Not a format character, but terminator of format string
                            nDataType = CHARPERCENT
                            bUpperCase = False
                            bFormatOK = True
                            ' Moving nOldPosition onto the second '%' makes the copy below include
                            ' the first one. Example: "a%%b" copies "a%", then resumes at "b".
                            nOldPosition = nOldPosition + 1
                            ' Put only one % sign in the string
                            nStartPosition = nScanPosition + 2
                        Case "s" ' %s name to insert in string is a String
                            nDataType = STRINGTYPE
                            bUpperCase = False
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                        Case "S" '%S name to insert in string is an Uppercase String
                            nDataType = STRINGTYPE
                            bUpperCase = True
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                        Case "d", "i", "u" ' %d or %i  or %u name to insert in string is a Integer
                            nDataType = INTEGERTYPE
                            bUpperCase = False
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                        ' Only "ld" is accepted; an "l" followed by anything else raises error 93.
                        Case "l" 'Check out if it is a Long type
                            ' look ahead to see if it's a long
                            If Mid(sFormats, nScanPosition + 1, 1) = "d" Then
                                nDataType = LONGTYPE
                                bUpperCase = False
                                bFormatOK = True
                                nStartPosition = nScanPosition + 2
                            Else
                                Err.Raise(93, , "Unrecognized pattern " & Mid(sFormats, nScanPosition - 1, 3) & " in " & sFormats)
                            End If
                        Case "f", "e", "g" ' %f %g %e name to insert in string is a float
                            nDataType = FLOATTYPE
                            bUpperCase = False
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                        Case "E", "G" ' %G %E name to insert in string is a float
                            nDataType = FLOATTYPE
                            bUpperCase = False
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                        Case "x" 'Check if it is an hexadecimal
                            nDataType = HEXTYPE
                            bUpperCase = False
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                        Case "X" 'Check if it is an hexadecimal Uppercase
                            nDataType = HEXTYPE
                            bUpperCase = True
                            bFormatOK = True
                            nStartPosition = nScanPosition + 1
                    End Select
                End If ' end of If Not bFormatOK
                ' The scan advances only while no type character has been found.
                If Not bFormatOK Then nScanPosition = nScanPosition + 1
            End While

            If Not bFormatOK Then
                ' if we got to the end of the format string without finding a type
                Err.Raise(93, , "Invalid % format in <" & sFormats & ">")
            End If

            ' extract current format
            sCurrentFormat = Mid(sFormats, nOldPosition, nStartPosition - nOldPosition)

            ' process format string and get string to process
            ' if we have to skip this argument
            If nDataType = CHARPERCENT Then
                ' Copy up to the '%' sign into the output string
                sFillFormated = sFillFormated & Mid(sFormats, nNewPosition, nOldPosition - nNewPosition)
                ' Resume right after the second '%' of the pair.
                nStartPosition = nStartPosition - 1
            Else
                ' Arguments are consumed strictly in placeholder order; "%%" does not use one.
                sTempReturn = BuildFormat(sCurrentFormat, nDataType, bUpperCase, aArguments(nCurrentArg))
                ' copy the chars from end of str to beginning plus
                sFillFormated = sFillFormated & _
                                Mid(sFormats, nNewPosition, nOldPosition - nNewPosition) & _
                                sTempReturn
                nCurrentArg = nCurrentArg + 1
            End If

            ' reset pointers: set new old position to end of current argument
            nNewPosition = nStartPosition
            ' start looking for next % sign
            nOldPosition = InStr(nNewPosition, sFormats, "%")
        End While

        ' everything is OK, copy the remaining piece of the original string
        sFillFormated = sFillFormated & Mid(sFormats, nNewPosition)
        ' treat backslashes
        sFillString = TreatBackSlash(sFillFormated)

ExitHandler:
        Exit Sub

ErrorHandler:
        GoTo ExitHandler

    End Sub
	
    ''' <summary>
    ''' sFormat is ByRef and is rewritten below; Sprintf recomputes it for each placeholder.
    ''' </summary>
    Public Function BuildFormat(ByRef sFormat As String, ByRef nDataType As Short, ByRef bUpperCase As Boolean, ByRef vCurrentValue As Object) As String

        ' This function processes current format.  It is called
        ' once for every format required
        '
        ' Format definitions are:
        '  [-/+][n][filler][.m]
        '     options in brackets are optional
        '     '-' indicates left alignment, default it right alignment
        '     '0' indicates that spaces should be filled with '0'
        '     'n' indicates how many spaces (or fillers) to use for this field.
        '     'm' is the number of decimals.

        On Error GoTo ErrorHandler

        Dim FillString As New VB6.FixedLengthString(1)
        Dim pt As Short
        Dim nDecPos As Short
        Dim bLeftAlign As Boolean
        Dim bNoLead0, bFillLeft As Boolean
        Dim bAllHash As Boolean
        Dim sFillSpaces As String
        Dim sFill, sTempFormat As String
        Dim nLenDec As Short
        Dim nLenValue As Integer
        Dim vTempValue As Object
        Dim sTempString As String

        ' Initialize variables
        If Len(sFormat) < 2 Then
            BuildFormat = ""
            GoTo ExitHandler
        End If

        ' set default flags (flags to negate default)
        sTempString = ""
        bLeftAlign = False
        bNoLead0 = False
        ' "@" is the VB6 Format placeholder for one character.
        FillString.Value = "@"
        bFillLeft = False
        bAllHash = False

        ' Get formatting flags
        Select Case Mid$(sFormat, 2, 1)
            Case "-"
                ' Do we have a left alignment?
                bLeftAlign = True
                ' skip this character in Format string
                sFormat = Mid(sFormat, 3)
            Case "+"
                ' Do we skip leading 0's?
                bNoLead0 = True
                ' skip this character in Format string
                sFormat = Mid(sFormat, 3)
            Case "0"
                ' fill with zeros
                FillString.Value = "0"
                ' skip this character in Format string
                sFormat = Mid(sFormat, 3)
            Case " "
                bFillLeft = True
                sFormat = Mid(sFormat, 3)
            Case "#"
                bAllHash = True
                sFormat = Mid(sFormat, 3)
            Case Else
                sFormat = Mid(sFormat, 2)
        End Select

        ' Get fill length
        If nDataType = LONGTYPE Then
            sTempFormat = Mid$(sFormat, 1, Len(sFormat) - 2)
        Else
            sTempFormat = Mid$(sFormat, 1, Len(sFormat) - 1)
        End If

        ' get the first value before decimal point
        sFillSpaces = ""
        pt = 1
        sFill = Mid$(sTempFormat, pt, 1)

        ' numeric values used as length of string.
        While IsNumeric(sFill)
            sFillSpaces = sFillSpaces & sFill
            pt = pt + 1
            sFill = Mid$(sTempFormat, pt, 1)
        End While

        ' if no length, set it as 0
        If Trim(sFillSpaces) = "" Then sFillSpaces = "0"

        ' set required length
        ' This determines how wide in spaces the variable should be
        nLenValue = CInt(sFillSpaces)

        ' Search for decimal point
        nDecPos = InStr(sTempFormat, ".")
        If nDecPos = 0 Then
            ' See if we are supposed to left align
            ' This means we need a fill char (assume space) following variable
            If Not bLeftAlign Then
                ' Then Fill with supplied character
                sFormat = New String(CChar(FillString.Value), nLenValue)
            Else
                ' Widening to the value's length means left-aligned fields are never replaced by
                ' '#'.
                If Len(CStr(vCurrentValue)) > nLenValue Then
                    nLenValue = Len(CStr(vCurrentValue))
                End If
                ' One fill character per value character is followed by spaces up to the width.
                ' For example, width 6 and "abc" give "@@@" plus three spaces.
                sFormat = New String(CChar(FillString.Value), Len(CStr(vCurrentValue))) & _
                          New String(" "c, nLenValue - Len(CStr(vCurrentValue)))
            End If
        Else
            ' Get quantity following decimal point
            sFill = "0"
            pt = nDecPos + 1
            While IsNumeric(Mid$(sTempFormat, pt, 1))
                sFill = sFill & Mid$(sTempFormat, pt, 1)
                pt = pt + 1
            End While
            nLenDec = CInt(sFill)
            If nLenValue < nLenDec Then nLenValue = nLenDec

            Select Case nDataType
                Case INTEGERTYPE, LONGTYPE, HEXTYPE
                    sFormat = Right(VB6.Format(" ", New String(CChar(FillString.Value), nLenValue - nLenDec)) & New String("0"c, nLenDec), nLenValue)
                Case FLOATTYPE
                    ' Example: "%8.2f" gives "####0.00", exactly 8 characters. A width below
                    ' precision + 2 makes the count negative and raises an error, and the field
                    ' comes back empty.
                    sFormat = New String("#"c, nLenValue - nLenDec - 2) & "0." & New String("0"c, nLenDec)
            End Select
        End If

        If nDataType = HEXTYPE Then
            ' Example: "%04x" with 255 gives the picture "0000" and Hex "FF". These are padded to
            ' "00FF" and lowercased to "00ff" below.
            vTempValue = Hex(vCurrentValue)
            If Len(sFormat) < Len(vTempValue) Then
                ' A picture narrower than the hex digits is dropped, and the bare hex digits are
                ' returned.
                sFormat = vbNullString
            ElseIf nDecPos <> 0 Or FillString.Value = "0" Then
                vTempValue = Left(sFormat, Len(sFormat) - Len(vTempValue)) & vTempValue
                sFormat = vbNullString
            End If
        Else
            vTempValue = vCurrentValue
        End If

        ' Set output string
        ' See if Upper Case required
        ' Strings change case only for %S; other types are uppercased or lowercased.
        If Not nDataType = STRINGTYPE Or bUpperCase Then
            If bUpperCase Then
                vTempValue = UCase(vTempValue)
            Else
                vTempValue = LCase(vTempValue)
            End If
        End If

        ' put the formatted string in the buffer
        ' if not return unformatted value converted to string
        If sFormat = vbNullString Then
            BuildFormat = CStr(vTempValue)
            Exit Function
        End If

        sTempString = VB6.Format(vTempValue, sFormat)
        ' Example: "%3d" with 12345 formats to 5 characters, so the field becomes "###".
        If nLenValue - Len(sTempString) < 0 Then
            ' The length of the value is longer than length
            ' given.  Signal with '#'
            BuildFormat = New String("#"c, nLenValue)
        Else
            ' Narrower results are padded on the left with spaces up to the width.
            BuildFormat = New String(" "c, nLenValue - Len(sTempString)) & sTempString
        End If
ExitHandler:
        Exit Function

ErrorHandler:
        GoTo ExitHandler
    End Function

    ''' <summary>
    ''' sLine is ByRef and is rewritten in place, so the caller's variable changes too.
    ''' </summary>
    Public Function TreatBackSlash(ByRef sLine As String) As String

        ' this function searches for backslashes in passed string, and
        ' converts the backslash special characters into their values

        On Error GoTo ErrorHandler

        ' declare local variables
        Dim FillString As New VB6.FixedLengthString(1)
        Dim i As Short
        Dim pt As Short

        ' initialize variables
        i = 1

        ' search for backslash in string
        ' get position of next backslash
        pt = InStr(i, sLine, "\")
        While pt > 0
            FillString.Value = Mid(sLine, pt + 1, 1)

            ' set format in string
            Select Case FillString.Value
                Case "n" ' newline
                    ' "\n" becomes CR LF, so "a\nb" grows by one character.
                    sLine = Left(sLine, pt - 1) & vbCrLf & _
                      Right(sLine, Len(sLine) - pt - 1)
                    ' Stepping past the inserted text stops a "\\" that became "\" from being read
                    ' again as an escape.
                    pt = pt + 1
                Case "r" ' carriage return
                    sLine = Left(sLine, pt - 1) & vbCr & _
                      Right(sLine, Len(sLine) - pt - 1)
                    pt = pt + 1
                Case "t" ' tab
                    sLine = Left(sLine, pt - 1) & vbTab & _
                      Right(sLine, Len(sLine) - pt - 1)
                    pt = pt + 1
                Case "\" ' backslash
                    sLine = Left(sLine, pt - 1) & "\" & _
                      Right(sLine, Len(sLine) - pt - 1)
                    ' Example: "C:\\dir" becomes "C:\dir", and the resulting backslash is skipped.
                    pt = pt + 1
                Case Else ' drop the backslash only
                    ' An unknown escape drops only the backslash: "\q" becomes "q".
                    sLine = Left(sLine, pt - 1) & _
                      Right(sLine, Len(sLine) - pt)
                    pt = pt + 1
            End Select

            ' get next backslash
            pt = InStr(pt, sLine, "\")
        End While

        TreatBackSlash = sLine

ExitHandler:
        Exit Function

ErrorHandler:
        GoTo ExitHandler
    End Function

End Module
