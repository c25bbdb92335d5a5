Imports System.Text

Module Utility

#Region "API declarations"
    ''' <summary>
    ''' Auto marshals strings as Unicode on Windows, which matches the W entry points named in
    ''' Alias.
    ''' </summary>
    Public Declare Auto Function WritePrivateProfileString _
            Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String,
            ByVal lpKeyName As String,
            ByVal lpString As String,
            ByVal lpFileName As String) _
            As Integer

    Public Declare Auto Function GetPrivateProfileString _
            Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String,
            ByVal lpKeyName As String,
            ByVal lpDefault As String,
            ByVal lpReturnedString As String, ByVal nSize As Integer,
            ByVal lpFileName As String) _
            As Integer
#End Region

    Public TotalButtons As UShort = 0
    'used to initialize the number of buttons
    Public NullChar As Char = Convert.ToChar(0)
    'constant used to initialize the name of a button
    Private LogPath As String
    Public LoggingOn As Boolean
    Public AllowDetect888 As Boolean
    Public AllowDetect1616 As Boolean
    Public AllowDetect004 As Boolean
    Public AllowDetectServo As Boolean
    Public AllowDetect_LED64 As Boolean
    Public AllowDetectServoAdvanced8 As Boolean
    ''' <summary>
    ''' Indexes 0 to 31 hold one mask per bit of an Integer. They stay zero until Init_Power2 runs.
    ''' </summary>
    Public Power2(31) As Integer

    Public Enum dcShiftDirection
        ''' <summary>
        ''' LeftShift must stay nonzero and RightShift zero, because Shift tests the direction as a
        ''' Boolean and any nonzero value shifts left.
        ''' </summary>
        LeftShift = -1
        RightShift = 0
    End Enum

    '------------------------------------------------------
    'Specially developed routine to compare the difference
    'between 2 single variables. An average computer system
    'has rounding errors caused by the binary mathematics.
    '------------------------------------------------------
    Public Function CompareDoubles(curValue As Double, prevValue As Double) As Boolean
        Dim delta As Double

        '5 decimals after the period sign is enough
        delta = Math.Abs(curValue * 0.00001)

        ' A change counts only when it exceeds 0.001% of curValue. For example, curValue 100 gives
        ' a delta of 0.001, so prevValue 100.0005 returns False. When curValue is 0 the delta is
        ' 0, so any other prevValue returns True.
        If Math.Abs(curValue - prevValue) <= delta Then
            Return False
        Else
            Return True
        End If
    End Function

    ' Above this value does not fit into an Integer.
    Private Const OFFSET_4 As Double = 65536 * CDbl(65536)
    ' Maximum value for an Integer.
    Private Const MAXINT_4 As Double = 2147483647
    ' Above this value does not fit into an Short Integer.
    Private Const OFFSET_2 As Integer = 65536
    ' Maximum value for a Short Integer.
    Private Const MAXINT_2 As Short = 32767

    '===============================================================================
    '' Convert a double-precision value into an unsigned Integer
    '( the value is sign and magnitude ).
    '===============================================================================
    Public Function UnsignedToLong(ByRef Value As Double) As Integer

        ' Check for out of bounds.
        If Value < 0 Or Value >= OFFSET_4 Then Error 6

        ' Values in [2^31, 2^32) wrap to negative, so 4294967295 becomes -1 and 2147483648 becomes
        ' -2147483648. Values below 0 or from 2^32 up raise error 6 (Overflow).
        If Value <= MAXINT_4 Then
            ' Positive value or value less than 2^31-1.
            ' ( Bit 31 not set. ).
            Return Value

        Else
            ' Negative value or value greater than 2^31-1.
            ' ( Bit 31 is set. We want two's complement,
            ' so subtract to make the number negative. ).
            Return Value - OFFSET_4

        End If
    End Function

    '===============================================================================
    ' Convert an Integer to double-precision ( treating the Integer as an
    ' unsigned value ).
    '===============================================================================
    Public Function LongToUnsigned(ByRef Value As Integer) As Double
        ' Inverse of UnsignedToLong: -1 becomes 4294967295.
        If Value < 0 Then
            ' Value is negative, so make it a big positive number. 
            ' ( We do this by making positive and adding OFFSET).
            Return Value + OFFSET_4
        Else
            ' Value is positive.
            Return Value
        End If
    End Function

    '===============================================================================
    '' Convert a double-precision value into an unsigned Integer
    '([some_double_value] should lie within the limits of positive unsigned
    'Integer). the calculated Integer will be in the limits of [-32768..32767]
    '===============================================================================
    Public Function UnsignedToInteger(ByRef Value As Integer) As Short

        ' Check for out of bounds.
        If Value < 0 Or Value >= OFFSET_2 Then Error 6

        ' Values in [32768, 65535] wrap to negative, so 65535 becomes -1. Input outside [0, 65535]
        ' raises error 6.
        If Value <= MAXINT_2 Then
            ' Positive value or value less than 2^15-1.
            ' ( Bit 15 not set. ).
            Return Value

        Else
            ' Negative value or value greater than 2^15-1.
            ' ( Bit 15 is set. We want two's complement,
            ' so subtract to make the number negative. ).
            Return Value - OFFSET_2

        End If
    End Function

    '===============================================================================
    ' Convert an Integer to Long (treating the Integer as an
    ' unsigned value).
    '===============================================================================
    Public Function IntegerToUnsigned(ByRef Value As Short) As Integer
        ' Inverse of UnsignedToInteger: -1 becomes 65535.
        If Value < 0 Then
            ' Value is negative, so make it a big positive number. 
            ' ( We do this by making positive and adding OFFSET).
            Return Value + OFFSET_2
        Else
            ' Value is positive.
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Keeps only the low 16 bits, with bit 15 as the sign, and drops higher bits without error.
    ''' For example, 40000 (&amp;H9C40) gives 7232 - 32768 = -25536.
    ''' </summary>
    Public Function LongToSignedInt(num As Integer) As Short
        Return CShort((num And &H7FFF) - (num And &H8000))
    End Function

    ''' <summary>
    ''' Accepts an optional leading minus and an optional &amp;H prefix, so "1A" gives 26 and
    ''' "-&amp;HFF" gives -255.
    ''' </summary>
    Public Function Hex2Decimal(num As String) As Integer
        Dim tmp As String
        Dim rtnVal As Integer

        tmp = Left(num, 1)

        If tmp = "-" Then
            If Mid(num, 2, 2) = "&H" Then
                rtnVal = -CInt(Mid(num, 2))
            Else
                rtnVal = -CInt("&H" & Mid(num, 2))
            End If
        Else
            If Left(num, 2) = "&H" Then
                rtnVal = CInt(num)
            Else
                rtnVal = CInt("&H" & num)
            End If
        End If
        Return rtnVal
    End Function

    ' Shifts the bits in a value.
    ' Use this function as the << or >> operators, which are not available
    ' in VB 4 or VB 5.
    Public Function Shift(ByVal lValue As Integer, ByVal lNumberOfBitsToShift As Integer, ByVal lDirectionToShift As dcShiftDirection) As Integer

        On Error GoTo HandleErrors

        'if left shift
        If lDirectionToShift Then
            ' The product is computed as a Double, so a result outside the Integer range raises an
            ' overflow when it is assigned. For example, Shift(5, 2, LeftShift) gives 20.
            Shift = lValue * (2 ^ lNumberOfBitsToShift)

            'if right shift
        Else
            ' Integer division truncates toward zero, so negative values differ from an arithmetic
            ' shift: Shift(-3, 1, RightShift) gives -1, not -2.
            Shift = lValue \ (2 ^ lNumberOfBitsToShift)

        End If

ExitFunction:
        Exit Function

HandleErrors:
        ' Re-raises the error with "Shift" as its source, keeping the original number and
        ' description.
        Err.Raise(Err.Number, "Shift", Err.Description, Err.HelpFile, Err.HelpContext)
        Resume ExitFunction

    End Function

    Public Sub Init_Power2()
        Power2(0) = 1
        Power2(1) = 2
        Power2(2) = 4
        Power2(3) = 8
        Power2(4) = 16
        Power2(5) = 32
        Power2(6) = 64
        Power2(7) = 128
        Power2(8) = 256
        Power2(9) = 512
        Power2(10) = 1024
        Power2(11) = 2048
        Power2(12) = 4096
        Power2(13) = 8192
        Power2(14) = 16384
        Power2(15) = 32768
        Power2(16) = 65536
        Power2(17) = 131072
        Power2(18) = 262144
        Power2(19) = 524288
        Power2(20) = 1048576
        Power2(21) = 2097152
        Power2(22) = 4194304
        Power2(23) = 8388608
        Power2(24) = 16777216
        Power2(25) = 33554432
        Power2(26) = 67108864
        Power2(27) = 134217728
        Power2(28) = 268435456
        Power2(29) = 536870912
        Power2(30) = 1073741824
        ' Bit 31 is the Integer sign bit, so its mask is negative.
        Power2(31) = -2147483648
    End Sub

    '=============================================================================
    ' Reads from the INI file.
    ' If there is no entry, write the default into the INI file and define the
    ' entry.
    '
    ' INI file entries:
    ' 1 - definition exists  --> read value from INI file
    ' 2 - no entry           --> write default value to INI file
    '
    ' INPUT  (1) -  path and filename of INI file
    '        (2) -  section name of entry to read
    '        (3) -  key name of entry to read
    '        (4) -  default value, in case the entry is missing
    ' OUTPUT (1) -  value from INI file or default value
    '=============================================================================
    Public Function sGetINInew(ByRef INIFile As String, ByVal sSection As String, ByVal sKey As String, ByRef sDefault As String) As String
        Dim sTemp As String
        ' The API writes into this preallocated buffer. With nSize 255 at most 254 characters come
        ' back, and longer values are cut.
        sTemp = New String(" ", 256)
        Dim nLength As Short
        Dim sText As String

        Dim sDefault2 As String = ""
        ' An empty default makes a missing key return length 0, which the check below catches.
        nLength = GetPrivateProfileString(sSection, sKey, sDefault2, sTemp, 255, INIFile)
        sText = Microsoft.VisualBasic.Left(sTemp, nLength)

        ' An entry that exists but is empty is treated as missing and is overwritten with the
        ' default.
        If sText = "" Then
            writeINI(INIFile, sSection, sKey, sDefault)
            sText = sDefault
        End If

        sGetINInew = sText

    End Function

    '=============================================================================
    ' Checks for forbidden characters and replaces them with ' '
    '
    ' INPUT  (1) - path and filename of INI file
    '        (2) - section name of entry to write
    '        (3) - key name of entry to write
    '        (4) - value of entry to write
    '=============================================================================
    Public Sub writeINI(ByRef INIFile As String, ByRef sSection As String, ByRef sKey As String, ByRef sValue As String)
        Dim nPos As Short
        Dim sString As String
        Dim nRetVal As Short

        For nPos = 1 To Len(sValue)

            ' INI values are single-line, so CR and LF become spaces. Because sValue is ByRef, the
            ' caller's variable is changed as well.
            If Mid(sValue, nPos, 1) = vbCr Or Mid(sValue, nPos, 1) = vbLf Then
                Mid(sValue, nPos) = " "
            End If
        Next nPos
        sString = sValue

        nRetVal = WritePrivateProfileString(sSection, sKey, sString, INIFile)


    End Sub

    Public Function SetBit(ByVal number As UInt16, ByVal bit As Byte) As UInt16
        ' The bit argument must be 0 to 15, since 2^16 does not fit a UInt16 and the conversion
        ' raises an overflow. For example, SetBit(1, 3) returns 9.
        Dim bitv As UInt16 = Math.Pow(2, bit)
        If bitv > 65535 Then
            Return CUShort(0 + number) Or bitv
        Else
            Return number Or bitv
        End If
    End Function

    ''' <summary>
    ''' Converts specified binary string to ascii string.
    ''' </summary>
    Public Function BinaryToString(ByVal Binary As String) As String
        ' Every character other than 0 and 1 is dropped before grouping, so spaces or separators
        ' between bytes are allowed.
        Dim AllBinaryCharacters As String = Text.RegularExpressions.Regex.Replace(Binary, "[^01]", "")
        ' Makes one byte per 8 bits, so the input should hold a multiple of 8 bits. An empty input
        ' gives a zero-length array and an empty string.
        Dim SplitVector(CInt((AllBinaryCharacters.Length / 8) - 1)) As Byte

        For Index As Integer = 0 To SplitVector.Length - 1
            SplitVector(Index) = Convert.ToByte(AllBinaryCharacters.Substring(Index * 8, 8), 2)
        Next
        ' Bytes above 127 decode as '?' under ASCII.
        Return System.Text.Encoding.ASCII.GetString(SplitVector)
    End Function

End Module
