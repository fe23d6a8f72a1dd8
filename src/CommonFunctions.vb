' Shared helpers and settings for the rest of the program: Windows API declarations for timing,
' sleeping, locale lookup and HTML Help, constants for a 10-bit ADC, and display format strings.
' The functions convert between reflection in dB, SWR and impedance, handle the culture's decimal
' separator, merge images, convert between strings and UTF-8 byte buffers, and show a standard
' exception box. Each function works only on its arguments and on constants, never on the public
' fields, so the functions can be called in any order.
Imports System.Math
Imports System.Collections.ObjectModel

Module CommonFunctions

    Public CommandLineArgs As ReadOnlyCollection(Of String)

    Public Enum onLineStatus
        offLine = 0
        inProgress = 1
        onLine = 2 ' connected to micro
        onLineLogging = 3
        onHold = 4
        wait = 5
    End Enum

    Public Const RETRY_MAX As Integer = 3

    Public Const DATA_COLLECT = 500  ' ms, data collection timeout 

    ''' <summary>
    ''' Locale identifier and LCTYPE codes that ThousandSeparator passes to GetLocaleInfo.
    ''' </summary>
    Const LOCALE_USER_DEFAULT As Integer = &H400    '=1024
    Const LOCALE_SDECIMAL As Integer = &HE          '=14
    Const LOCALE_STHOUSAND As Integer = &HF         '=15

    Public Declare Function GetTickCount Lib "kernel32.dll" () As Integer
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMiliseconds As Integer)

    Public Declare Function QueryPerformanceCounter Lib "kernel32" (ByRef X As Long) As Boolean
    Public Declare Function QueryPerformanceFrequency Lib "kernel32" (ByRef X As Long) As Boolean

    ''' <summary>
    ''' ANSI entry point. The ByVal String is marshalled as a fixed-size buffer that the API
    ''' overwrites in place, and cchData gives that buffer's size in characters.
    ''' </summary>
    Private Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" _
    (ByVal Locale As Integer, ByVal LCType As Integer, _
    ByVal lpLCData As String, ByVal cchData As Integer) As Integer

    Public Declare Function HtmlHelp Lib "hhctrl.ocx" _
                                 Alias "HtmlHelpA" _
              (ByVal hwnd As Integer, _
               ByVal lpHelpFile As String, _
               ByVal wCommand As Integer, _
               ByVal dwData As String) _
                                   As Integer

    Public Declare Function ReleaseCapture Lib "user32" Alias "ReleaseCapture" () As Integer
    ''' <summary>
    ''' Command codes for the wCommand argument of HtmlHelp.
    ''' </summary>
    Public Const HH_DISPLAY_TOPIC = &H0, _
        HH_DISPLAY_TOC = &H1, _
        HH_DISPLAY_INDEX = &H2, _
        HH_DISPLAY_SEARCH = &H3, _
        HH_HELP_CONTEXT = &HF, _
        HH_CLOSE_ALL = &H12

    Public flagAliveMsg As Boolean = False ' abilita ASTERISCO nelle label di stato durante KEEP ALIVE
    Public TX_TIME As Integer = 0 ' in Osc ear txt file
    Public fondoScalaVolt As Single = 2.5 'PIC TTL level
    Public vRef As Double = 2.5 ' volt
    ''' <summary>
    ''' This literal equals vRef divided by maxCampioniVolt (2.5 / 1023 ≈ 0.00244379), so changing
    ''' vRef does not update it.
    ''' </summary>
    Public ADCstep As Double = 0.00244379 'vRef/1024, PIC TTL level
    ''' <summary>
    ''' Largest raw reading of a 10-bit converter, 2^10 - 1.
    ''' </summary>
    Public maxCampioniVolt As Short = 1023 '10bit

    Public Const SEPARATOR As String = ";"
    Public Const maxRetry As Short = 3

    Public Const format_dB As String = "#0.0"
    Public Const format_dB2 As String = "#0.00"
    Public Const format_V As String = "#0.00"
    Public Const format_mV3 As String = "#0.000"
    Public Const format_mV2 As String = "#0.00"
    Public Const format_mV4 As String = "#0.0000"
    Public Const format_mV6 As String = "#0.000000"
    Public Const format_freq As String = "###,###,##0"
    Public Const format_freq2 As String = "###,###,#0 "
    Public Const format_freq3 As String = "###,###,#  "
    Public Const format_Swr As String = "#0.00"
    Public Const format_time As String = "#0.0"

    Public Const RTX_DEFAULT_TIMEOUT As Integer = 1500
    Public Const RTX_BACKGROUND_TIMEOUT As Integer = 5000
    Public Const RX_BACKGROUND_TIMEOUT As Integer = 5000

    ''' <summary>
    ''' Takes a negative dB value, turns it into a linear ratio, and returns the SWR as (1+r)/(1-r).
    ''' For example, -20 dB gives r = 0.1 and 1.1/0.9, shown as "1.22". Zero or positive dB would
    ''' make r at least 1, with a zero or negative denominator, so "Inf" is returned instead.
    ''' </summary>
    Function dBtoSwr(ByVal dB As Single) As String
        Dim Pr_Pinc As Double
        If dB >= 0 Then
            Return "Inf"
        Else
            Pr_Pinc = 10 ^ (dB / 20)
            Return Format((1 + Pr_Pinc) / (1 - Pr_Pinc), format_Swr)
        End If
    End Function
    'rho dB = 20 * LOG10 ( ABS( Zl - 50 ) / ( Zl + 50 ) )
    'Zl=(50*(1+r))/(1-r)
    Function SwrToDb(ByVal swr As Single) As String
        Dim COEFF_RE As Single
        COEFF_RE = (1 - swr) / (1 + swr)
        Return Format(20 * Math.Log10(Math.Abs(COEFF_RE)), format_dB)
    End Function

    ''' <summary>
    ''' Multiplies SWR by the 50-ohm reference and formats the result with one decimal, so 1.5 gives
    ''' "75.0".
    ''' </summary>
    Function SwrToZ(ByVal swr As Single) As String
        SwrToZ = Format(50 * swr, format_dB)
    End Function

    ''' <summary>
    ''' Returns a program subfolder under the all-users application data folder and creates it if it
    ''' is missing. If the check or the creation throws, the function returns the bare drive path
    ''' instead.
    ''' </summary>
    Public Function getdataDir() As String
        Dim dFolder As String
        dFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\BrareVik"
        Dim di As New IO.DirectoryInfo(dFolder)
        Try
            If di.Exists Then
                Return dFolder
            End If
            di.Create()
        Catch
            ' ul utente non ha i permessi x creare la cartella su C:\ allora uso la adDir dell'App 
            dFolder = "C:" '<installdir>
        End Try

        Return dFolder
    End Function

    ''' <summary>
    ''' Rounds up to the next multiple of 10. For example, 23 gives 2.3, Int 2, then 3, so the
    ''' result is 30, while 40 is returned unchanged. Int floors, so -23 gives -20.
    ''' </summary>
    Public Function Arrotonda10(ByVal Valore As Double) As Double
        Dim A10 As Double
        Dim D10 As Double
        D10 = Valore / 10
        If Int(D10) = D10 Then        ' Il numero arrotondato è multiplo di 10
            Arrotonda10 = Valore
        Else                             ' viene arrotondato
            A10 = Int(D10)
            D10 = A10 + 1
            Arrotonda10 = D10 * 10
        End If
    End Function

    ' adattamento file eeprom
    Public Function Dec2BCD(ByRef N10 As Integer)
        ' Packs tens into the high nibble and units into the low one, then returns that code as a
        ' character. For example, 47 gives 4*16+7 = 71. The result fits one byte only for 0 to 99.
        Dec2BCD = Chr(((N10 - N10 Mod 10) / 10) * 16 + N10 Mod 10)
    End Function

    Public Function ThousandSeparator() As String
        Dim Lin As String
        Dim L As Integer
        ' Preallocated 10-character buffer that GetLocaleInfo fills. Its length must match the
        ' cchData argument of 10.
        Lin = New String("a", 10)
        L = GetLocaleInfo(LOCALE_USER_DEFAULT, _
                          LOCALE_STHOUSAND, Lin, 10)
        ' The length the API reports counts the terminating null, which Left drops. A failed call
        ' returns 0, which gives an empty string.
        ThousandSeparator = Left(Lin, Max(L - 1, 0))
    End Function

    Public Function decimalSeparator() As String
        ' Converting 0.5 to text uses the current culture, giving "0.5" or "0,5", so the second
        ' character is the culture's decimal separator.
        decimalSeparator = Mid(0.5, 2, 1)
    End Function

    Public Function aggiornaSepDecimale(ByRef record) As String
        ' Brings a text record to the current culture's separator. Under a "." culture, commas
        ' become dots. Otherwise dots become the culture's separator. Every occurrence is
        ' replaced, not only decimal points.
        If Mid(0.5, 2, 1) = "." Then
            Return Replace(record, ",", decimalSeparator)
        Else
            Return Replace(record, ".", decimalSeparator)
        End If
    End Function

    ''' <summary>
    ''' The canvas is the summed width and the larger height, and pic2 starts at x = pic1.Width. For
    ''' example, 100x50 and 80x70 give 180x70. Only the Graphics is disposed here, so the caller
    ''' owns the returned bitmap.
    ''' </summary>
    Public Function mergeImgSideBySide(ByVal pic1 As Image, ByVal pic2 As Image) As Image 'side by side
        Dim maxWidth As Integer = pic1.Width + pic2.Width
        Dim maxHeigth As Integer

        If pic1.Height >= pic2.Height Then maxHeigth = pic1.Height Else maxHeigth = pic2.Height

        Dim bitmap As Bitmap = New Bitmap(maxWidth, maxHeigth)
        Dim g As Graphics = Graphics.FromImage(bitmap)
        g.DrawImage(pic1, 0, 0)
        g.DrawImage(pic2, pic1.Width, 0)

        mergeImgSideBySide = bitmap
        g.Dispose()
    End Function

    ''' <summary>
    ''' Same as mergeImgSideBySide with the axes swapped: the larger width, the summed height, and
    ''' pic2 drawn at y = pic1.Height.
    ''' </summary>
    Public Function mergeImgUpDown(ByVal pic1 As Image, ByVal pic2 As Image) As Image 'UpDown
        Dim maxWidth As Integer

        If pic1.Width >= pic2.Width Then maxWidth = pic1.Width Else maxWidth = pic2.Width

        Dim maxHeigth As Integer = pic1.Height + pic2.Height

        Dim bitmap As Bitmap = New Bitmap(maxWidth, maxHeigth)
        Dim g As Graphics = Graphics.FromImage(bitmap)
        g.DrawImage(pic1, 0, 0)
        g.DrawImage(pic2, 0, pic1.Height)

        mergeImgUpDown = bitmap
        g.Dispose()
    End Function

    Public Function StrToByteArray(ByVal str As String) As Byte()
        Dim encoding As New System.Text.UTF8Encoding()
        Return encoding.GetBytes(str)
    End Function

    ''' <summary>
    ''' Expects one leading byte at index 0 and a carriage return after the text. For example, {0,
    ''' 79, 75, 13} stops at i = 3 and copies bytes 1 to 2, giving "OK". A CR at index 1 gives an
    ''' empty string.
    ''' </summary>
    Public Function BufferToMsg(ByVal buffer As Byte()) As String
        Dim encoding As System.Text.UTF8Encoding
        Dim msg As Byte() = {&H0} ' characters
        Dim i As Int16 = 1 ' index. Start from 1 to skip the zero added

        Do Until buffer(i) = 13 ' 0d, carriage return
            i += 1
        Loop
        Array.Resize(msg, i - 1) ' -1 to skip the zero added at the beginning
        System.Buffer.BlockCopy(buffer, 1, msg, 0, i - 1) 'skip the 0 at the beginning and the cr at the end
        encoding = New System.Text.UTF8Encoding()
        Return encoding.GetString(msg)
    End Function

    Public Sub DisplayException(ByVal moduleName As String, ByVal methodName As String, ByVal e As Exception)
        ' Puts the module and method names supplied by the caller beside the exception text, so
        ' the message box shows where the failure was caught.
        Dim sMessage As String = "Exception: " + e.Message + vbCrLf + "Module: " + moduleName + vbCrLf + "Method: " + methodName
        Dim sCaption As String = "Unexpected Exception"

        MessageBox.Show(sMessage, sCaption, MessageBoxButtons.OK)
    End Sub
End Module
